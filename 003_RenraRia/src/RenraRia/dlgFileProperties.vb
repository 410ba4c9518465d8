' Backs a file-properties dialog: it checks a new name typed for the first selected entry and
' keeps a snapshot of each selected file or folder. It also holds value holders that merge one
' property across many items into a single display text. Each holder is fed with Add once per item
' and read through Display afterwards. As soon as two added values disagree, the holder shows the
' shared text _Resources(9) in place of a value. _ManagedProperties groups one holder per
' property, and _Stuff holds that group together with the form, the item list and the grid.
Imports RenraRia.Windows
Partial Public Class dlgFileProperties
  Inherits System.Windows.Forms.Form
  Implements RenraRia.Localization.ILocalizationResource


#Region " Identification of the item (name, type, (link to)path) "
  ''' <summary>
  ''' Runs when the name box loses focus. Setting e.Cancel keeps focus in the box, and each failed
  ''' check shows its message and leaves at once. A name fails when it is empty, blank after
  ''' trimming, holds a character not allowed in file names, points at another existing file, or
  ''' changes the extension without the user's consent.
  ''' </summary>
  Private Sub NameBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    Dim Box As WPTextBox = CType(sender, WPTextBox)
    If String.IsNullOrEmpty(Box.Text) Then
      RenraRia.MessageBox.Message.Show(_Resources(70), Text,
                              RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "") : e.Cancel = True : Exit Sub
    End If
    ' The trimmed text is written back into the box, so later checks and later readers see it. A
    ' name of only spaces passes the first check but fails the second.
    Box.Text = Box.Text.Trim
    If String.IsNullOrEmpty(Box.Text) Then
      RenraRia.MessageBox.Message.Show(_Resources(70), Text,
                              RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "") : e.Cancel = True : Exit Sub
    End If
    For Each c As Char In IO.Path.GetInvalidFileNameChars
      If Box.Text.Contains(c) Then
        ' The message text gets a line break, the rejected name and the offending character as its
        ' format arguments.
        RenraRia.MessageBox.Message.Show(String.Format(_Resources(71), System.Environment.NewLine, Box.Text, c.ToString),
                                Text, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "") : e.Cancel = True : Exit Sub
      End If
    Next
    ' Only the entry at index 0 is used, and its Info is cast to a file object, so this check
    ' assumes that entry is a file.
    Dim oFile As RenraRia.File.FileInfo = CType(_Items.Item(0).Info, RenraRia.File.FileInfo)
    ' The target path is the current folder plus the new name. np describes that path, so its
    ' existence and extension can be tested before anything is renamed.
    Dim Path As String = oFile.CombinePath(oFile.DirectoryName, Box.Text), np As RenraRia.File.FileInfo = oFile.Clone(Path)
    ' The comparison ignores case, so a change of case only, such as "a.txt" to "A.TXT", skips
    ' both the collision test and the extension prompt.
    If Not oFile.FullName.Equals(Path, StringComparison.OrdinalIgnoreCase) Then
      If np.Exists Then
        RenraRia.MessageBox.Message.Show(String.Format(_Resources(72), Path), Me.Text, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "") : e.Cancel = True : Exit Sub
      End If
      ' The extension comparison also ignores case: "photo.jpg" to "photo.JPG" asks nothing, but
      ' "photo.png" asks. Only No cancels, and Yes lets validation pass.
      If Not oFile.Extension.Equals(np.Extension, StringComparison.OrdinalIgnoreCase) Then
        Select Case RenraRia.MessageBox.Message.Show(_Resources(73) & System.Environment.NewLine & System.Environment.NewLine & _Resources(74), Me.Text,
                                            RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "")
          Case RenraRia.MessageBox.eButton.No : e.Cancel = True : Exit Sub
        End Select
      End If
    End If
    Box = Nothing
  End Sub
#End Region

  ''' <summary>
  ''' Snapshot of one item, taken when it is built: attributes plus, for files, length, size on
  ''' drive and upper-case extension. The constructor throws ApplicationException unless the item is
  ''' an existing file or an existing directory.
  ''' </summary>
  Private Class _ItemInfo
    Public Sub New(ByVal vInfo As RenraRia.File.FileSystemInfo)
      _Info = vInfo
      If (TypeOf vInfo Is RenraRia.File.FileInfo) AndAlso (DirectCast(vInfo, RenraRia.File.FileInfo).Exists) Then
        Dim oFile As RenraRia.File.FileInfo = DirectCast(vInfo, RenraRia.File.FileInfo)
        _Attributes = oFile.Attributes
        _Size = oFile.Length
        Select Case oFile.AccessType
          Case RenraRia.File.AccessType.Local
            ' For local files, size on drive rounds the length up to whole clusters of the volume
            ' at the path root. Example: with 4096-byte clusters, 5000 bytes gives (5000 + 4095) \
            ' 4096 = 2 clusters, so 8192, and 0 bytes gives 0. Any other access type reports the
            ' plain length.
            _FullSize = ClusterSizeInBytes(System.IO.Path.GetPathRoot(oFile.FullName))
            _FullSize = ((_Size + _FullSize - 1) \ _FullSize) * _FullSize
          Case Else
            _FullSize = _Size
        End Select
        _Extension = oFile.Extension.ToUpper
        oFile = Nothing
      ElseIf (TypeOf vInfo Is RenraRia.File.DirectoryInfo) AndAlso (DirectCast(vInfo, RenraRia.File.DirectoryInfo).Exists) Then
        ' For directories only the attributes and the directory flag are set. Size, SizeOnDrive
        ' and Extension keep their defaults of 0, 0 and Nothing.
        _Attributes = DirectCast(vInfo, RenraRia.File.DirectoryInfo).Attributes
        _IsDirectory = True
      Else
        Throw New ApplicationException(_Resources(6))
      End If
    End Sub

    ''' <summary>
    ''' Clears the bits in Mask, then sets the bits in Value. Example: Mask = ReadOnly with Value =
    ''' 0 removes read-only and leaves the other flags. Bits in Value are set even when they lie
    ''' outside Mask. The result is written to the item only when it differs from the cached
    ''' attributes, and the cache is updated first.
    ''' </summary>
    Public Overloads Sub WriteAttributes(ByVal Mask As IO.FileAttributes, ByVal Value As IO.FileAttributes)
      Dim Att As IO.FileAttributes = (_Attributes And Not Mask) Or Value
      If Att.Equals(_Attributes) Then Exit Sub
      _Attributes = Att
      _Info.Attributes = _Attributes
    End Sub

    Public Property Info() As RenraRia.File.FileSystemInfo

    Public ReadOnly Property Extension() As String
      Get
        Return _Extension
      End Get
    End Property

    Public ReadOnly Property IsDirectory() As Boolean
      Get
        Return _IsDirectory
      End Get
    End Property

    Public ReadOnly Property Size() As Long
      Get
        Return _Size
      End Get
    End Property

    Public ReadOnly Property SizeOnDrive() As Long
      Get
        Return _FullSize
      End Get
    End Property

    Public ReadOnly Property Archive() As Boolean
      Get
        Return (_Attributes And IO.FileAttributes.Archive) <> 0
      End Get
    End Property

    Public ReadOnly Property [ReadOnly]() As Boolean
      Get
        Return (_Attributes And IO.FileAttributes.ReadOnly) <> 0
      End Get
    End Property

    Public ReadOnly Property Hidden() As Boolean
      Get
        Return (_Attributes And IO.FileAttributes.Hidden) <> 0
      End Get
    End Property

    Public ReadOnly Property Indexed() As Boolean
      Get
        ' This one is inverted: it is true when the NotContentIndexed flag is absent.
        Return (_Attributes And IO.FileAttributes.NotContentIndexed) = 0
      End Get
    End Property

    Public ReadOnly Property Compressed() As Boolean
      Get
        Return (_Attributes And IO.FileAttributes.Compressed) <> 0
      End Get
    End Property

    Public ReadOnly Property IsEncrypted() As Boolean
      Get
        Return (_Attributes And IO.FileAttributes.Encrypted) <> 0
      End Get
    End Property

    Private _Attributes As IO.FileAttributes = Nothing
    Private _IsDirectory As Boolean = False
    Private _Size As Long = Nothing
    Private _FullSize As Long = Nothing
    Private _Extension As String = Nothing
  End Class

  ''' <summary>
  ''' One merging holder per property shown in the dialog. The prefix and postfix strings passed to
  ''' a constructor wrap the shown number, and the digit count sets how floats are rounded. FileSize
  ''' is a plain Long that is not merged.
  ''' </summary>
  Private Class _ManagedProperties
    Public Title As New _StringValue()
    Public Theme As New _StringValue()
    Public Rating As New _IntValue("", "")
    Public KeyWords As New _KeyWordValue(True)
    Public Comment As New _StringValue()
    Public Author As New _StringValue()
    Public CreationDate As New _DateValue()
    Public Software As New _StringValue()
    Public Copyright As New _StringValue()
    Public ID As New _StringValue()

    Public Dimension As New _StringValue()
    Public Width As New _IntValue("", "")
    Public Heigth As New _IntValue("", "")
    Public XResolution As New _IntValue("", "$ŧɲͨ")
    Public YResolution As New _IntValue("", "$ŧɲͨ")
    Public Depth As New _IntValue("", "$Łɫ͵")
    Public Compression As New _StringValue()
    Public ResolutionUnit As New _StringValue()
    Public ColorSpace As New _KeyWordValue(True)
    Public Manufactor As New _KeyWordValue(True)
    Public Model As New _KeyWordValue(True)

    Public FNumber As New _FloatValue("dĮ", "", 1)
    Public ExposureTime As New _BruchValue("", "%ŗɦͩЯ")
    Public ISO As New _IntValue("", "")
    Public ISORange As New _StringValue()
    Public ExposureBiasValue As New _FloatValue("", "!" & _Resources(7), 2)
    Public FocalLength As New _FloatValue("", "#ůɬ", 1)
    Public MaxApertureValue As New _FloatValue(_Resources(8), "", 1)
    Public MeteringMode As New _StringValue()
    Public SubjectDistance As New _FloatValue("", """Ŭ", 2)
    Public FlashMode As New _StringValue()
    Public FlashEnergie As New _StringValue()
    Public FocalLengthAt35mmFilm As New _IntValue("", "#ůɬ")
    Public LensManufactor As New _StringValue()
    Public LensModel As New _StringValue()
    Public FlashManufactor As New _StringValue()
    Public FlashModel As New _StringValue()
    Public CameraSerialNumber As New _StringValue()
    Public Contrast As New _IntValue("", "")
    Public Light As New _IntValue("", "")
    Public LightSource As New _IntValue("", "")
    Public ExposureProgramm As New _IntValue("", "")
    Public Saturation As New _IntValue("", "")
    Public Sharpness As New _IntValue("", "")
    Public WhiteBalance As New _StringValue()
    Public DigitalZoom As New _FloatValue("", """Ź", 1)
    Public ExifVersion As New _StringValue()

    ''' <summary>
    ''' Holders built with False show one value or the shared text. Holders built with True list
    ''' every distinct value.
    ''' </summary>
    Public FileName As New _KeyWordValue(False)
    Public FileType As New _KeyWordValue(True)
    Public FilePath As New _KeyWordValue(False)
    Public FileCreationDate As New _DateValue()
    Public FileChangeDate As New _DateValue()
    Public FileAttributes As New _FlagValue()
    Public FileSize As Long
  End Class

  ''' <summary>
  ''' Common state of the holders. Count counts Add calls, except in the keyword holder, where it
  ''' counts distinct values. DifferentValues is set once two added values disagree, and no Add
  ''' clears it again.
  ''' </summary>
  Private MustInherit Class _BaseValue
    Public DifferentValues As Boolean = False
    Public Changed As Boolean = False
    Public Count As Integer = 0
    Public MustOverride ReadOnly Property Display() As String
  End Class
  Private Class _StringValue : Inherits _BaseValue
    Public Property Value() As String
      Get
        Return _Value
      End Get
      Set(ByVal Val As String)
        _Value = Val
      End Set
    End Property

    ''' <summary>
    ''' The first Add stores the value, and each later Add only compares against it. Two Nothing
    ''' values count as equal. Example: "a", "a", "b" ends with Count 3 and DifferentValues True, so
    ''' Display returns _Resources(9).
    ''' </summary>
    Public Sub Add(ByVal Val As String)
      Count += 1
      If DifferentValues Then Exit Sub
      Select Case Count
        Case 1 : _Value = Val : Exit Sub
      End Select
      If (_Value Is Nothing) AndAlso (Val Is Nothing) Then Exit Sub
      If (Not _Value Is Nothing) AndAlso (_Value.Equals(Val)) Then Exit Sub
      DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then Return _Resources(9)
        Return _Value
      End Get
    End Property

    Private _Value As String
  End Class
  Private Class _IntValue : Inherits _BaseValue
    Public Property Value() As Integer
      Get
        Return _Value
      End Get
      Set(ByVal Val As Integer)
        _Value = Val
      End Set
    End Property

    ''' <summary>
    ''' Same merging as the string holder. Integers cannot be Nothing, so the only test is equality.
    ''' </summary>
    Public Sub Add(ByVal Val As Integer)
      Count += 1
      If DifferentValues Then Exit Sub
      Select Case Count
        Case 1 : _Value = Val : Exit Sub
      End Select
      If _Value = Val Then Exit Sub
      DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then Return _Resources(9)
        Return _Prefix & _Value.ToString & _Postfix
      End Get
    End Property

    Public Sub New(ByVal Prefix As String, ByVal Postfix As String)
      _Prefix = Prefix
      _Postfix = Postfix
    End Sub
    Private _Value As Integer
    Private _Postfix, _Prefix As String
  End Class
  Private Class _FloatValue : Inherits _BaseValue
    Public Property Value() As Double
      Get
        Return _Value
      End Get
      Set(ByVal Val As Double)
        ' The setter rounds to _Digits, so the stored value is already rounded and Add compares
        ' rounded input with it. Example with 1 digit: 2.84 and 2.81 both give 2.8 and count as
        ' equal, while 2.84 and 2.74 give 2.8 and 2.7 and differ.
        _Value = Math.Round(Val, _Digits)
      End Set
    End Property

    Public Sub Add(ByVal Val As Double)
      Count += 1
      If DifferentValues Then Exit Sub
      Select Case Count
        Case 1 : Value = Val : Exit Sub
      End Select
      If Math.Round(Val, _Digits) = _Value Then Exit Sub
      DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then Return _Resources(9)
        Return _Prefix & Math.Round(_Value, _Digits).ToString & _Postfix
      End Get
    End Property

    Public Sub New(ByVal Prefix As String, ByVal Postfix As String, ByVal Digits As Integer)
      _Prefix = Prefix
      _Postfix = Postfix
      _Digits = Digits
    End Sub
    Private _Value As Double
    Private _Postfix, _Prefix As String
    Private _Digits As Integer
  End Class
  Private Class _BruchValue : Inherits _BaseValue
    Public Property Value() As RenraRia.Types.Bruch
      Get
        Return _Value
      End Get
      Set(ByVal Val As RenraRia.Types.Bruch)
        _Value = Val
      End Set
    End Property

    Public Sub Add(ByVal Val As RenraRia.Types.Bruch)
      Count += 1
      Select Case Count
        Case 1 : _Value = Val : Exit Sub
      End Select
      If DifferentValues Then Exit Sub
      If (Val Is Nothing) AndAlso (_Value Is Nothing) Then Exit Sub
      If (Val Is Nothing) OrElse (_Value Is Nothing) OrElse _
         (Not Val.ToDouble = _Value.ToDouble) Then DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then Return _Resources(9)
        ' A Nothing value throws NullReferenceException inside ToStringEx. That exception is
        ' caught here, so Display shows empty text.
        Try : Return _Prefix & _Value.ToStringEx(True) & _Postfix
        Catch ex As NullReferenceException : Return "" : End Try
      End Get
    End Property

    Public Sub New(ByVal Prefix As String, ByVal Postfix As String)
      _Prefix = Prefix
      _Postfix = Postfix
    End Sub
    Private _Value As RenraRia.Types.Bruch
    Private _Postfix, _Prefix As String
  End Class
  Private Class _DateValue : Inherits _BaseValue
    Public MinDate, MaxDate As Date

    Public Property Value() As Date
      Get
        Return _Value
      End Get
      Set(ByVal Val As Date)
        _Value = Val
      End Set
    End Property

    ''' <summary>
    ''' The first Add seeds the value, MinDate and MaxDate. Each later date that differs from the
    ''' first widens the range and marks the holder as differing. The range keeps growing even after
    ''' a difference has been found.
    ''' </summary>
    Public Sub Add(ByVal val As Date)
      Count += 1
      Select Case Count
        Case 1 : _Value = val : MinDate = val : MaxDate = val : Exit Sub
      End Select
      If val.Equals(_Value) Then Exit Sub
      If Date.Compare(val, MinDate) < 0 Then MinDate = val
      If Date.Compare(val, MaxDate) > 0 Then MaxDate = val
      DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then
          ' When the dates differ, the text shows the earliest date, then the given separator
          ' string, then the latest date.
          Return MinDate.ToString & "#įȡ" & MaxDate.ToString
        ElseIf Date.Compare(_Value, Nothing) = 0 Then
          Return ""
        Else : Return _Value.ToString : End If
      End Get
    End Property

    Private _Value As Date
  End Class
  Private Class _KeyWordValue : Inherits _BaseValue
    Public Value As New Generic.Dictionary(Of String, Integer)
    Public DisplayAllValues As Boolean = False

    ''' <summary>
    ''' Null, empty and all-blank values are ignored, and the rest are trimmed before counting. Keys
    ''' use the default string comparer, so "Canon" and "canon" stay separate. Count is set to the
    ''' number of distinct values, not to the number of calls.
    ''' </summary>
    Public Sub Add(ByVal val As String)
      If String.IsNullOrEmpty(val) Then Exit Sub
      val = val.Trim : If String.IsNullOrEmpty(val) Then Exit Sub
      If Value.ContainsKey(val) Then
        Value(val) = Value(val) + 1
      Else : Value.Add(val, 1) : End If
      Count = Value.Count
    End Sub

    Public Sub New(ByVal DisplayAll As Boolean)
      DisplayAllValues = DisplayAll
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        ' Example: "b", "a", "b" gives the keys a and b. They are copied once, sorted and joined
        ' with the separator string. With no keys, the array is empty and the join returns empty
        ' text.
        If DisplayAllValues Then
          Dim KeyArray(Value.Count - 1) As String
          Dim l As Integer = KeyArray.Length, i As Integer = 0
          With Value.Keys
            Do While l > i : .CopyTo(KeyArray, 0) : Exit Do : Loop
          End With
          Array.Sort(KeyArray)
          Return String.Join("9ġ", KeyArray)
        Else
          ' Without DisplayAllValues, no key gives empty text and one key gives that key. Two or
          ' more keys fall through to the shared text.
          Select Case Value.Count
            Case 0 : Return ""
            Case 1
              Dim temp(0) As String
              Value.Keys.CopyTo(temp, 0)
              Return temp(0)
          End Select
        End If
        Return _Resources(9)
      End Get
    End Property
  End Class
  Private Class _FlagValue : Inherits _BaseValue
    Public Property Value() As IO.FileAttributes

    ''' <summary>
    ''' Attribute sets are compared as a whole. Example: Archive on one item and Archive or ReadOnly
    ''' on another marks the holder as differing.
    ''' </summary>
    Public Overloads Sub Add(ByVal Val As IO.FileAttributes)
      Count += 1
      Select Case Count
        Case 1 : _Value = Val : Exit Sub
      End Select
      If DifferentValues Then Exit Sub
      If Val.Equals(_Value) Then Exit Sub
      DifferentValues = True
    End Sub

    Public Overrides ReadOnly Property Display() As String
      Get
        If DifferentValues Then Return _Resources(9)
        Dim Temp As New Text.StringBuilder
        If (_Value And IO.FileAttributes.Archive) <> 0 Then Temp.Append("@")
        If (_Value And IO.FileAttributes.ReadOnly) <> 0 Then Temp.Append("S")
        If (_Value And IO.FileAttributes.Hidden) <> 0 Then Temp.Append("I")
        If (_Value And IO.FileAttributes.System) <> 0 Then Temp.Append("R")
        If (_Value And IO.FileAttributes.NotContentIndexed) <> 0 Then Temp.Append("O")
        If (_Value And IO.FileAttributes.Compressed) <> 0 Then Temp.Append("B")
        If (_Value And IO.FileAttributes.Encrypted) <> 0 Then Temp.Append("D")
        If (_Value And IO.FileAttributes.Offline) <> 0 Then Temp.Append("N")
        If (_Value And IO.FileAttributes.Temporary) <> 0 Then Temp.Append("U")
        If (_Value And IO.FileAttributes.SparseFile) <> 0 Then Temp.Append("Q")

        Return Temp.ToString
      End Get
    End Property
  End Class
  Partial Private Class _Stuff
    ''' <summary>
    ''' Per-dialog state: the merged property set, the form whose events are handled, the snapshots
    ''' of the selected items, the grid and a stop flag.
    ''' </summary>
    Private _DetailProperties As _ManagedProperties
    Private WithEvents _Form As Form
    Private _Items As List(Of _ItemInfo)
    Private _Grid As WPSectionGrid
    Private _Stop As Boolean
  End Class

End Class
