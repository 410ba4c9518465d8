Namespace RenraRia.Picture

    <DebuggerDisplay("IFDTag({Tag}): Type={ValueType}, Length={Length}, OffsetType={IsOffset}")>
    Partial Public Class IFDTag
        Implements ICloneable

        ''' <summary>
        ''' The type of the Tag.
        ''' </summary>
        Public Tag As ExifTag = ExifTag.VersionID
        ''' <summary>
        ''' The field type of the tag
        ''' </summary>
        Public ValueType As TIFF_IFDType = TIFF_IFDType.Unknown
        ''' <summary>
        ''' The parent object which this tag belongs to.
        ''' </summary>
        Public Parent As Object = Nothing
        ''' <summary>
        ''' Parent container of the parent IFD for the possibility to read SubIFDs from the file.
        ''' </summary>
        Public Root As TiffContainer = Nothing
        ''' <summary>
        ''' The original offset in the file
        ''' </summary>
        Public ValueOffset As UInt32
        ''' <summary>
        ''' Defines if only an offset should be stored as Tag value and the value not further processed
        ''' </summary>
        Public DirtyTag As Boolean = False
        ''' <summary>
        ''' The value to be displayed, stored into TIFF, etc...
        ''' </summary>
        Protected mv_Value As Object
        ''' <summary>
        ''' Defines if the Tag shall be processed by a Handler
        ''' </summary>
        Protected DirtyHandler As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(TagNr As ExifTag, Optional NewValue As Object = Nothing, Optional Container As TiffContainer = Nothing, Optional ParentIFD As IFD = Nothing, Optional TagType As TIFF_IFDType = TIFF_IFDType.Unknown)
            Tag = TagNr
            Root = Container : Parent = ParentIFD
            Dim c = TryCast(NewValue, IFD)
            If c IsNot Nothing Then
                Dim a As IFD = NewValue
                If TypeOf Container Is TiffContainer Then a.Root = Container
                a.Parent = Me : a = Nothing
            End If

            If TagType > 0 And TagType < 14 Then
                ValueType = TagType
            ElseIf TypeOf ParentIFD Is IFD Then
                ' The GPS IFD is the one a GPSInfo tag points to (IFDs have no names that tell them apart).
                Select Case If(IsGPSIFD(ParentIFD), "", ParentIFD.Name & "-")
                    Case "" : ValueType = GPSValueType(TagNr)
                        If ValueType = TIFF_IFDType.Unknown Then
                            If Root IsNot Nothing Then Root.Error.Raise(-2147221484, IFD.ResourceString(IFD.ResourceIndex.TagNoNotKnown), 0, "Tag object: " & Tag.ToString())
                        End If
                    Case Else : ValueType = TiffValueType(TagNr)
                        If ValueType = TIFF_IFDType.Unknown Then
                            If Root IsNot Nothing Then Me.Root.Error.Raise(-2147221484, IFD.ResourceString(IFD.ResourceIndex.TagNoNotKnown), 0, "Tag object: " & Tag.ToString())
                        End If
                End Select
            Else
                ValueType = TiffValueType(TagNr)
                If ValueType = TIFF_IFDType.Unknown Then
                    If Root IsNot Nothing Then Root.Error.Raise(-2147221484, IFD.ResourceString(IFD.ResourceIndex.TagNoNotKnown), 0, "Tag object: " & Tag.ToString())
                End If
            End If

            mv_Value = ConvertValue(NewValue)
        End Sub

    End Class
End Namespace
