Namespace RenraRia.Picture.XMP

  ''' <summary>
  ''' Provides a common base for converting to metadata.
  ''' </summary>
  Public MustInherit Class ConvertTo

    ''' <summary>
    ''' Provides a base class for imported ExifTool data so it can be used with metadata classes.
    ''' </summary>
    Public Class ImportIFDTag : Inherits IFDTag

      ''' <summary>
      ''' Constructs a new <see cref="ImportIFDTag">ImportIFDTag</see> object.
      ''' </summary>
      Public Sub New()

        MyBase.New()

      End Sub

      ''' <summary>
      ''' Constructs a new <see cref="ImportIFDTag">ImportIFDTag</see> object.
      ''' </summary>
      ''' <param name="Tag">The EXIF tag in tag-tree form.</param>
      ''' <param name="Value">The value to set. See <seealso cref="Value">Value</seealso> for conditions on this value.</param>
      ''' <param name="Root">The root TIFF container containing the overall data.</param>
      ''' <param name="Parent"><i>Optional.</i> The parent <see cref="IFD">IFD</see> container holding this object.</param>
      ''' <param name="Type"><i>Optional.</i> The type of IFD this object will reside in. If this is <see cref="TIFF_IFDType">Unknown</see>, the default, it will be assigned the type from <paramref name="Parent">Parent</paramref>.</param>
      Public Sub New(ByVal Tag As ExifTag, Optional ByVal Value As Object = Nothing, Optional ByVal Root As Tiff = Nothing, Optional ByVal Parent As IFD = Nothing, Optional ByVal Type As TIFF_IFDType = TIFF_IFDType.Unknown)

        MyBase.New(Tag, Value, Root, Parent, Type)

      End Sub

      ''' <summary>
      ''' Constructs a new <see cref="ImportIFDTag">ImportIFDTag</see> object.
      ''' </summary>
      ''' <param name="Tag">The GPS tag in tag-tree form.</param>
      ''' <param name="Value">The value to set. See <seealso cref="Value">Value</seealso> for conditions on this value.</param>
      ''' <param name="Root">The root TIFF container containing the overall data.</param>
      ''' <param name="Parent"><i>Optional.</i> The parent <see cref="IFD">IFD</see> container holding this object.</param>
      ''' <param name="Type"><i>Optional.</i> The type of IFD this object will reside in. If this is <see cref="TIFF_IFDType">Unknown</see>, the default, it will be assigned the type from <paramref name="Parent">Parent</paramref>.</param>
      Public Sub New(ByVal Tag As GPSTag, Optional ByVal Value As Object = Nothing, Optional ByVal Root As Tiff = Nothing, Optional ByVal Parent As IFD = Nothing, Optional ByVal Type As TIFF_IFDType = TIFF_IFDType.Unknown)

        MyBase.New(Tag, Value, Root, Parent, Type)

      End Sub

      ''' <summary>
      ''' Constructs a new <see cref="ImportIFDTag">ImportIFDTag</see> object from an <see cref="IFDTag">IFDTag</see> object.
      ''' </summary>
      ''' <param name="Copy">An <see cref="IFDTag">IFDTag</see> object to copy from.</param>
      Public Sub New(ByVal Copy As IFDTag)

        MyBase.New(Copy.Tag, Copy.Value, Copy.Root, Copy.Parent, Copy.ValueType)

      End Sub

      ''' <summary>
      ''' Creates an identical clone of this IFDTag
      ''' </summary>
      ''' <returns>A clone of the ImportIFDTag</returns>
      Public Overrides Function Clone() As Object

        Dim ret As New ImportIFDTag
        ret.Tag = Tag
        ret.ValueType = ValueType
        ret.InternValue = InternValue

        Return ret

      End Function

    End Class

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Removes duplicate terms from an array.
    ''' </summary>
    ''' <param name="VarArray">An array of terms.</param>
    ''' <param name="CaseSensitive">Set to <c>false</c> to treat terms that differ only by case as duplicates.</param>
    ''' <returns>An array of unique terms.</returns>
    Protected Function Sort(ByVal VarArray() As String, Optional ByVal CaseSensitive As Boolean = True) As String()

      If (VarArray Is Nothing) Then Return {}
      Dim ArrayList As New List(Of String)

      If (CaseSensitive) Then

        For p As Integer = 0 To VarArray.GetUpperBound(0)

          If (ArrayList.Contains(VarArray(p))) Then Continue For 'Skip duplicates

          ArrayList.Add(VarArray(p))

        Next

      Else

        For q As Integer = 0 To VarArray.GetUpperBound(0)

          Dim Item As String = VarArray(q)
          If (ArrayList.FindIndex(Function(Entry As String) Item.Equals(Entry, StringComparison.OrdinalIgnoreCase)) > -1) Then Continue For 'Skip duplicates

          ArrayList.Add(VarArray(q))

        Next

      End If

      Return ArrayList.ToArray

    End Function

  End Class

End Namespace
