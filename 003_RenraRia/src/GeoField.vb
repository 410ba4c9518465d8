' A WinForms user control that shows and edits one GPS coordinate (degrees, minutes, seconds and a
' hemisphere button) held in a Tiff's GPS IFD. Setting ExifInfo or GPSTag runs GPSTagChanged,
' which reads the coordinate tag and its reference tag and loads them through Value. Edits in the
' up-down controls carry over between seconds, minutes, degrees and hemisphere, and bold the
' changed control to mark the field dirty. Leaving the control or pressing Enter runs UpdateTiff,
' which writes or deletes the tags and raises ValueChanged. _Intern suppresses dirty marking while
' the code itself changes the controls, and localized strings come from one shared array.
Imports RenraRia.Localization
Imports RenraRia.Types
Imports RenraRia.Picture
Imports System.ComponentModel

Partial Public Class GeoField
    Implements ILocalizationResource

    ''' <summary>
    ''' The numeric value of each name indexes _Resources, and the names are the keys read from a
    ''' resource section, so the order must match the string order returned by GetLocalResources.
    ''' </summary>
    Public Enum ResourceIndex
        GPSTagNotSupported
        PartCopy
        Copy
        East
    End Enum

    ''' <summary>
    ''' Section key under which this control's strings are looked up in the language resource data.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "GEOF"

    ''' <summary>
    ''' Filled once by the shared initializer before the class is first used; SetCultureData and
    ''' SetCurrentCultureName later replace the whole array.
    ''' </summary>
    Private Shared _Resources() As String = LoadResources()

#Region " Eigenschaften "
    ''' <summary>
    ''' Raised by UpdateTiff once dirty edits are committed, whether tags were written, deleted, or
    ''' there was no Tiff to write to.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object)

    ''' <summary>
    ''' Raised after Escape has discarded the edits and restored the last externally set value.
    ''' </summary>
    Public Event AbortEdit(ByVal sender As Object)

    ''' <summary>
    ''' Two hemisphere labels; the code toggles between them by index Xor 1 (0 becomes 1, 1 becomes
    ''' 0), so the array must keep exactly two entries. It is replaced by value.Spheres on every
    ''' non-empty Value assignment.
    ''' </summary>
    Protected _Spheres() As String = {"N", "S"}
    ''' <summary>
    ''' Baseline captured only by external Value assignments; Escape restores it, and the ReadOnly
    ''' setter uses it to decide whether the inputs may be re-enabled.
    ''' </summary>
    Protected _InitValue As GeoCoordinate = Nothing
    Protected _Dirty As Boolean = False
    ''' <summary>
    ''' Runtime type of the last non-empty value; Paste accepts a parsed coordinate only if its type
    ''' equals this one.
    ''' </summary>
    Protected _Type As System.Type
    ''' <summary>
    ''' True while code, not the user, is changing the inputs, so the ValueChanged and Click
    ''' handlers skip InternDirty.
    ''' </summary>
    Protected _Intern As Boolean = False

    ''' <summary>
    ''' Returns Nothing when the hemisphere text is empty, which is the cleared state the setter
    ''' produces for Nothing. Degrees are read as an unsigned count, and the sign comes from the
    ''' hemisphere text.
    ''' </summary>
    Public Property Value As GeoCoordinate
        Get
            If String.IsNullOrEmpty(btnSphere.Text) Then Return Nothing
            With numDegrees
                Return GeoCoordinate.FromValues(System.Convert.ToInt32(.Value), System.Convert.ToInt32(numMinutes.Value), System.Convert.ToDouble(numSeconds.Value), btnSphere.Text)
            End With
        End Get
        Set(value As GeoCoordinate)
            ' The previous _Intern is saved and restored in Finally, so a nested assignment (from
            ' Paste or Escape) leaves the caller's flag in place. Only an outside assignment, with
            ' the flag false on entry, resets Dirty and takes the new baseline.
            Dim intern As Boolean = _Intern
            Try
                _Intern = True
                If value Is Nothing Then
                    numSeconds.Value = 0
                    numMinutes.Value = 0
                    numDegrees.Value = 0
                    numDegrees.Enabled = False
                    numMinutes.Enabled = False
                    numSeconds.Enabled = False
                    btnSphere.Text = ""
                    btnSphere.Enabled = False
                    _Type = Nothing
                Else
                    _Type = value.GetType()
                    ' The degree range is widened by one at both ends so the degrees ValueChanged
                    ' handler can see an overflow (MaxDegrees + 1) or an underflow (-1) and wrap
                    ' it. For example, with MaxDegrees 90 the control accepts -1 to 91.
                    numDegrees.Maximum = value.MaxDegrees + 1
                    numDegrees.Minimum = -1
                    ' Seconds, then minutes, then degrees: each assignment fires its own handler,
                    ' and setting degrees last lets its wrap test at Maximum - 1 see the new
                    ' minutes and seconds.
                    numSeconds.Value = value.SecondsEx
                    numMinutes.Value = value.Minutes
                    ' The magnitude alone goes into the up-down, because the hemisphere button
                    ' carries the sign.
                    numDegrees.Value = Math.Abs(value.Degrees)
                    _Spheres = value.Spheres
                    ' A "D" label is shown as the localized East text. The same replacement is
                    ' applied to the button text below, so Array.IndexOf lookups against _Spheres
                    ' still find the button's text.
                    Dim p As Integer = Array.IndexOf(_Spheres, "D")
                    If p > -1 Then
                        _Spheres(p) = _Resources(ResourceIndex.East)
                    End If
                    btnSphere.Text = value.Sphere.Replace("D", _Resources(ResourceIndex.East))
                    numDegrees.Enabled = True
                    numMinutes.Enabled = True
                    numSeconds.Enabled = True
                    btnSphere.Enabled = True
                    If Not intern Then
                        Dirty = False
                        _InitValue = value
                    End If
                End If
            Finally
                _Intern = intern
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Changes apply only when the value differs. Switching read-only off re-enables the inputs
    ''' only if there is a baseline value or a coordinate tag together with a Tiff; otherwise they
    ''' stay disabled.
    ''' </summary>
    Public Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            If value = _ReadOnly Then Return
            _ReadOnly = value
            Select Case _ReadOnly
                Case True
                    numDegrees.Enabled = False
                    numMinutes.Enabled = False
                    numSeconds.Enabled = False
                    btnSphere.Enabled = False
                Case False
                    If _InitValue IsNot Nothing OrElse (_GPSTag > GPSTag.VersionID AndAlso _Tiff IsNot Nothing) Then
                        numDegrees.Enabled = True
                        numMinutes.Enabled = True
                        numSeconds.Enabled = True
                        btnSphere.Enabled = True
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Backing field for ReadOnly. It starts False, so the first ReadOnly = True in GPSTagChanged
    ''' is a real change that disables the inputs.
    ''' </summary>
    Protected _ReadOnly As Boolean = False

    Private _Tiff As Tiff

    ''' <summary>
    ''' Assigning the Tiff immediately reloads the field from it, discarding any unsaved edit.
    ''' </summary>
    Public Property ExifInfo As Tiff
        Get
            Return _Tiff
        End Get
        Set(value As Tiff)
            _Tiff = value
            GPSTagChanged()
        End Set
    End Property

    ''' <summary>
    ''' Each supported coordinate tag is paired with its reference tag (hemisphere letter).
    ''' VersionID means "no coordinate", and any other tag throws an ArgumentException with the
    ''' localized message. A valid assignment reloads the field.
    ''' </summary>
    Public Property GPSTag As GPSTag
        Get
            Return _GPSTag
        End Get
        Set(value As GPSTag)
            Select Case value
                Case GPSTag.Latitude
                    _GPSTag = value
                    _GPSRefTag = GPSTag.LatitudeRef
                Case GPSTag.Longitude
                    _GPSTag = value
                    _GPSRefTag = GPSTag.LongitudeRef
                Case GPSTag.DestLatitude
                    _GPSTag = value
                    _GPSRefTag = GPSTag.DestLatitudeRef
                Case GPSTag.DestLongitude
                    _GPSTag = value
                    _GPSRefTag = GPSTag.DestLongitudeRef
                Case GPSTag.VersionID
                    _GPSTag = GPSTag.VersionID
                    _GPSRefTag = GPSTag.VersionID
                Case Else
                    Throw New ArgumentException(String.Format(_Resources(ResourceIndex.GPSTagNotSupported), value.ToString()))
            End Select
            GPSTagChanged()
        End Set
    End Property

    ''' <summary>
    ''' VersionID is the unbound state. GPSTagChanged, ReadOnly and UpdateTiff treat only tags
    ''' comparing greater than VersionID as coordinates.
    ''' </summary>
    Protected _GPSTag As GPSTag = GPSTag.VersionID
    Protected _GPSRefTag As GPSTag = GPSTag.VersionID

    ''' <summary>
    ''' Loads the field from the bound tag pair and clears Dirty first. Without a Tiff or with no
    ''' coordinate tag bound, it empties the field and makes it read-only.
    ''' </summary>
    Private Sub GPSTagChanged()
        Dirty = False
        If _Tiff Is Nothing OrElse _GPSTag = GPSTag.VersionID Then
            Value = Nothing
            [ReadOnly] = True
            Return
        End If
        Dim gps As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
        If gps IsNot Nothing Then
            Dim coordTag As IFDTag = gps.Tag(_GPSTag)
            If coordTag IsNot Nothing Then
                Dim tagref As IFDTag = gps.Tag(_GPSRefTag)
                ' The hemisphere defaults to "E" for tags whose name contains "Long" and to "N"
                ' otherwise. This covers a missing or empty reference tag and, in release builds,
                ' a reference value that cannot be read as a string; debug builds rethrow that
                ' error.
                Dim ref As String = ""
                Try
                    If tagref IsNot Nothing Then
                        ref = CStr(tagref.Value)
                    End If
                Catch
#If DEBUG Then
                    Throw
#End If
                End Try
                If String.IsNullOrEmpty(ref) Then
                    If _GPSTag.ToString().Contains("Long") Then
                        ref = "E"
                    Else
                        ref = "N"
                    End If
                Else
                    ' Only the first character is kept, so for example "S" followed by a NUL
                    ' terminator becomes "S".
                    ref = ref.Substring(0, 1)
                End If
                Select Case coordTag.ValueType
                    Case TIFF_IFDType.ASCIIZ
                        ' A text value has its trailing NULs and spaces trimmed and is split on
                        ' spaces into up to three fractions; for example "48/1 8/1 30/1" gives 48,
                        ' 8 and 30. A shorter list is padded with Nothing entries, and any entry
                        ' Bruch.TryParse rejects becomes a default Bruch_UINT.
                        Dim gpsvalue() As String = CStr(coordTag.Value).TrimEnd(vbNullChar, " "c).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                        Dim parts(2) As Bruch_UINT
                        If gpsvalue.Length < parts.Length Then
                            ReDim Preserve gpsvalue(parts.GetUpperBound(0))
                        End If
                        For i As Integer = 0 To parts.GetUpperBound(0)
                            If Not Bruch.TryParse(gpsvalue(i), parts(i)) Then parts(i) = New Bruch_UINT
                        Next
                        ' Editing is enabled here before loading. The check in the ReadOnly setter
                        ' passes because a Tiff and a coordinate tag are present.
                        [ReadOnly] = False
                        ' Degrees and minutes go through CInt, which rounds to the nearest integer
                        ' (ties to even); seconds keep their fraction.
                        Me.Value = GeoCoordinate.FromValues(CInt(parts(0).ToDouble), CInt(parts(1).ToDouble), parts(2).ToDouble, ref)
                    Case TIFF_IFDType.RATIONAL
                        Dim parts() As Bruch_UINT = coordTag.Value
                        If parts.Length < 3 Then
                            ReDim Preserve parts(2)
                        End If
                        For i As Integer = 0 To parts.GetUpperBound(0)
                            If parts(i) Is Nothing Then parts(i) = New Bruch_UINT
                        Next
                        Me.Value = GeoCoordinate.FromValues(CInt(parts(0).ToDouble), CInt(parts(1).ToDouble), parts(2).ToDouble, ref)
                    Case TIFF_IFDType.SRATIONAL
                        ' Same padding for signed rationals, using Bruch_INT.
                        Dim parts() As Bruch_INT = coordTag.Value
                        If parts.Length < 3 Then
                            ReDim Preserve parts(2)
                        End If
                        For i As Integer = 0 To parts.GetUpperBound(0)
                            If parts(i) Is Nothing Then parts(i) = New Bruch_INT
                        Next
                        Me.Value = GeoCoordinate.FromValues(CInt(parts(0).ToDouble), CInt(parts(1).ToDouble), parts(2).ToDouble, ref)
                End Select
                ' Returns once a coordinate tag exists, even when its value type matches none of
                ' the cases and Value is left unchanged.
                Return
            End If
        End If
        ' With no GPS IFD or no coordinate tag, an empty coordinate of the matching kind is
        ' loaded, so the user can enter a value that UpdateTiff will then write as a new tag.
        If _GPSTag.ToString().Contains("Long") Then
            Me.Value = New Longitude
        Else
            Me.Value = New Latitude
        End If
    End Sub

    ''' <summary>
    ''' Setting False restores the default fonts on all inputs. Setting True only sets the flag,
    ''' because bolding is done per control by InternDirty.
    ''' </summary>
    Public Overridable Property Dirty As Boolean
        Get
            Return _Dirty
        End Get
        Set(Value As Boolean)
            If Value = _Dirty Then Exit Property
            _Dirty = Value
            Select Case Value
                Case False
                    numDegrees.Font = DefaultFont
                    numMinutes.Font = DefaultFont
                    numSeconds.Font = DefaultFont
                    ' The button's font is rebuilt from the default family at the button's own
                    ' size, not taken as DefaultFont directly.
                    btnSphere.Font = New Font(DefaultFont.FontFamily, btnSphere.Font.Size, FontStyle.Regular)
            End Select
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sets the backing field directly, bypassing the Dirty setter, and bolds only the control that
    ''' changed.
    ''' </summary>
    Protected Overridable Sub InternDirty(ctrl As Control)
        _Dirty = True
        ctrl.Font = New Font(ctrl.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Does nothing unless dirty. An empty or Nothing value deletes the reference and coordinate
    ''' tags. Otherwise the GPS IFD is created if missing, the coordinate is written as RATIONAL and
    ''' the hemisphere as ASCIIZ. _Dirty is not cleared here, so each later Leave or Enter writes
    ''' and raises ValueChanged again.
    ''' </summary>
    Protected Sub UpdateTiff()
        Dim coord As GeoCoordinate
        If _Dirty Then
            If _Tiff IsNot Nothing Then
                Select Case _GPSTag
                    Case Is > GPSTag.VersionID
                        coord = Me.Value
                        If coord Is Nothing OrElse coord.IsEmpty Then
                            Dim gps As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                            If gps IsNot Nothing Then
                                gps.TagDelete(_GPSRefTag)
                                gps.TagDelete(_GPSTag)
                                ' Raises the event and exits here, so it is not raised a second
                                ' time below; if there is no GPS IFD, there is nothing to delete
                                ' and the common raise below runs.
                                RaiseEvent ValueChanged(Me)
                                Exit Sub
                            End If
                        Else
                            Dim gpsIfd As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                            If gpsIfd Is Nothing Then
                                _Tiff.GPSCreate()
                                gpsIfd = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                            End If
                            gpsIfd.TagAdd(_GPSTag, coord.toRational, TIFF_IFDType.RATIONAL)
                            gpsIfd.TagAdd(_GPSRefTag, coord.Sphere, TIFF_IFDType.ASCIIZ)
                        End If
                End Select
            End If
            RaiseEvent ValueChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' Losing focus commits pending edits to the Tiff.
    ''' </summary>
    Protected Sub GeoField_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        UpdateTiff()
    End Sub

#Region " Konstruktoren "
    Public Sub New()

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _txtDegrees = GetTextBox(numDegrees)
        ' The inner text boxes of the up-downs are kept in WithEvents fields so their Enter, mouse
        ' and capture events can be handled below.
        _txtMinutes = GetTextBox(numMinutes)
        _txtSeconds = GetTextBox(numSeconds)
        _txtDegrees.AcceptsReturn = True
        _txtMinutes.AcceptsReturn = True
        _txtSeconds.AcceptsReturn = True
    End Sub

    ''' <summary>
    ''' Returns the first TextBox child of the control, or Nothing if there is none.
    ''' </summary>
    Private Function GetTextBox(Ctrl As Control) As TextBox
        For Each ctl As Control In Ctrl.Controls
            Dim txt As TextBox = TryCast(ctl, TextBox)
            If txt IsNot Nothing Then
                Return ctl
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region " ILocalizationResource Support "
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>
    ''' Built-in strings, chosen by the first two letters of the culture name: "de" gives German and
    ''' Culture "de", and anything else gives English and Culture "". The array order must follow
    ''' ResourceIndex.
    ''' </summary>
    Public Shared Function GetLocalResources(CultureName As String, ByRef Culture As String) As String()
        Dim p As String = Microsoft.VisualBasic.Strings.Left(CultureName, 2)
        Select Case p
            Case "de"
                Culture = "de"
                Return {"Dieses Feld wird von XPProgressBar nicht unterstützt",
                        "Kopiere &Teil",
                        "&Kopieren",
                        "N"}
            Case Else
                Culture = ""
                Return {"This field isn't supported by XPProgressBar",
                        "Copy &Part",
                        "&Copy",
                        "E"}
        End Select
    End Function

    ''' <summary>
    ''' Tries the resource section for the application culture first, with the built-in strings as
    ''' the fallback for entries it lacks. Without a section, the built-in strings are used, and the
    ''' ByRef argument stores "de" or "" in _CurrentCultureName.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = cultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(section,
                                                         [Enum].GetNames(GetType(ResourceIndex)),
                                                         GetLocalResources(cultureName, Nothing))
            End If
        End If
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(GeoField.ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    Private Shared _CurrentCultureName As String

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Without a recorded culture, the answer is derived from the application culture's "de"
        ' prefix.
        Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith("de"), "de", ""))
    End Function

    Private Function GetCultureData(CultureName As String, ByRef Resources() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Resources = [Enum].GetNames(GetType(GeoField.ResourceIndex))
        ' Hands out a copy, so a caller editing the returned array does not change the strings in
        ' use.
        Values = If(_Resources Is Nothing, GetLocalResources(GetCurrentCultureName(), Nothing), CType(_Resources.Clone(), String()))
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in strings of the target culture and overrides those whose name parses
    ''' as a ResourceIndex; unknown names are skipped. For example, Resources {"Copy"} with Values
    ''' {"Kopie"} replaces index 2 only. Values must be at least as long as Resources.
    ''' </summary>
    Private Function SetCultureData(CultureName As String, Resources() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim names() As String = [Enum].GetNames(GetType(GeoField.ResourceIndex))
        Dim values2() As String = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Resources.GetUpperBound(0)
            Dim res As ResourceIndex
            If [Enum].TryParse(Resources(i), res) Then
                values2(res) = Values(i)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = values2
        Return True
    End Function

    ''' <summary>
    ''' Loads the named culture from the resource data if a section exists. Otherwise, or if loading
    ''' yields Nothing, it falls back to the built-in strings for that culture.
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
            If section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(section,
                                                                              [Enum].GetNames(GetType(ResourceIndex)),
                                                                              GetLocalResources(GetCurrentCultureName(), Nothing))

                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    ''' <summary>
    ''' Focus gained by keyboard selects all the text at once. With the left button down, selection
    ''' is deferred to MouseUp so the click does not undo it.
    ''' </summary>
    Private Sub NumericUpDown_GotFocus(sender As Object, e As EventArgs) _
        Handles _txtDegrees.Enter, _txtMinutes.Enter, _txtSeconds.Enter
        If MouseButtons = Windows.Forms.MouseButtons.Left Then
            _MouseEnterFlag = True
        Else
            CType(sender, TextBox).SelectAll()
        End If
    End Sub

    Private _MouseEnterFlag As Boolean = False
    Protected WithEvents _txtDegrees As TextBox
    ''' <summary>
    ''' After a mouse-driven focus, the whole text is selected only if the release point maps to
    ''' character index 0; the flag is cleared either way.
    ''' </summary>
    Private Sub TxxDegrees_MouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles numDegrees.MouseUp
        If _MouseEnterFlag Then
            Dim p As Integer = _txtDegrees.GetCharIndexFromPosition(e.Location)
            If p = 0 Then
                _txtDegrees.SelectAll()
            End If
            _MouseEnterFlag = False
        End If
    End Sub

    Protected WithEvents _txtMinutes As TextBox
    Private Sub TxxMinutes_MouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles numMinutes.MouseUp
        If _MouseEnterFlag Then
            Dim p As Integer = _txtMinutes.GetCharIndexFromPosition(e.Location)
            If p = 0 Then
                _txtMinutes.SelectAll()
            End If
            _MouseEnterFlag = False
        End If
    End Sub

    Protected WithEvents _txtSeconds As TextBox
    Private Sub TxxSeconds_MouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles numSeconds.MouseUp
        If _MouseEnterFlag Then
            Dim p As Integer = _txtSeconds.GetCharIndexFromPosition(e.Location)
            If p = 0 Then
                _txtSeconds.SelectAll()
            End If
            _MouseEnterFlag = False
        End If
    End Sub

    ''' <summary>
    ''' When an up-down is left with empty text, the text is set to "1" and numDegrees is stepped up
    ''' and then down once, which makes it take a value again through its ValueChanged handler.
    ''' </summary>
    Private Sub NumericUpDown_Leave(ByVal sender As Object, ByVal e As EventArgs) _
        Handles numDegrees.Leave, numMinutes.Leave, numSeconds.Leave
        Dim lNum As NumericUpDown = CType(sender, NumericUpDown)
        For Each ctl As Control In lNum.Controls
            If TypeOf ctl Is TextBox Then
                If String.IsNullOrEmpty(ctl.Text) Then
                    ctl.Text = "1"
                    numDegrees.UpButton()
                    numDegrees.DownButton()
                End If
                Exit For
            End If
        Next
        lNum = Nothing
    End Sub

    ''' <summary>
    ''' Wraps degrees through the hemisphere using the widened range set in Value. With MaxDegrees
    ''' 90 (Maximum 91): 90 with non-zero minutes or seconds becomes 0; 91 becomes 0; -1 becomes 89
    ''' if minutes or seconds are non-zero, otherwise 90. Each wrap also flips the hemisphere.
    ''' </summary>
    Private Sub numDegrees_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles numDegrees.ValueChanged
        Dim lNum As NumericUpDown = sender

        Select Case lNum.Value
            Case lNum.Maximum - 1
                If numMinutes.Value > 0 OrElse numSeconds.Value > 0 Then
                    lNum.Value = 0
                    Dim n As Integer = Array.IndexOf(_Spheres, btnSphere.Text)
                    ' Xor 1 selects the other of the two hemisphere labels.
                    btnSphere.Text = _Spheres(n Xor 1)
                End If
            Case Is >= lNum.Maximum
                lNum.Value = 0
                Dim n As Integer = Array.IndexOf(_Spheres, btnSphere.Text)
                btnSphere.Text = _Spheres(n Xor 1)
            Case Is <= lNum.Minimum
                If numMinutes.Value > 0 OrElse numSeconds.Value > 0 Then
                    lNum.Value = lNum.Maximum - 2
                Else
                    lNum.Value = lNum.Maximum - 1
                End If
                Dim n As Integer = Array.IndexOf(_Spheres, btnSphere.Text)
                btnSphere.Text = _Spheres(n Xor 1)
        End Select
        lNum = Nothing

        If Not _Intern Then
            InternDirty(sender)
        End If
    End Sub

    ''' <summary>
    ''' Carries minutes into degrees. Reaching Maximum resets minutes to 0 and adds a degree;
    ''' reaching Minimum sets 59 and removes a degree, which may in turn trigger the degree wrap.
    ''' </summary>
    Private Sub numMinutes_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles numMinutes.ValueChanged
        Dim lNum As NumericUpDown = sender

        Select Case lNum.Value
            Case Is >= lNum.Maximum
                lNum.Value = 0
                numDegrees.Value += 1
            Case Is <= lNum.Minimum
                lNum.Value = 59
                numDegrees.Value -= 1
        End Select
        lNum = Nothing

        If Not _Intern Then
            InternDirty(sender)
        End If
    End Sub

    ''' <summary>
    ''' Carries seconds into minutes while keeping the fraction; for example, 60.5 becomes 0.5 and
    ''' adds a minute. Any value below Minimum + 1 gains 60 and borrows a minute.
    ''' </summary>
    Private Sub numSeconds_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles numSeconds.ValueChanged
        Dim lNum As NumericUpDown = sender

        Select Case lNum.Value
            Case Is >= lNum.Maximum
                lNum.Value -= 60
                numMinutes.Value += 1
            Case Is < lNum.Minimum + 1
                lNum.Value += 60
                numMinutes.Value -= 1
        End Select
        lNum = Nothing

        If Not _Intern Then
            InternDirty(sender)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the hemisphere. Empty text (the cleared state) is ignored, and text not found in
    ''' _Spheres is treated as index 0, so it becomes _Spheres(1).
    ''' </summary>
    Protected Sub btnSphere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnSphere.Click
        With CType(sender, Button)
            If String.IsNullOrEmpty(.Text) Then Exit Sub
            Dim p As Integer = Array.IndexOf(_Spheres, btnSphere.Text)
            Select Case p
                Case -1
                    p = 0
            End Select
            btnSphere.Text = _Spheres(p Xor 1)
        End With
        If Not _Intern Then
            InternDirty(sender)
        End If
    End Sub

    ''' <summary>
    ''' Key events from the inner controls are re-raised as this control's own, so a handler on
    ''' GeoField sees them.
    ''' </summary>
    Protected Sub GeoField_KeyPress(sender As Object, e As KeyPressEventArgs) Handles btnSphere.KeyPress, numSeconds.KeyPress,
        numMinutes.KeyPress, numDegrees.KeyPress
        OnKeyPress(e)
    End Sub

    Protected Sub GeoField_KeyUp(sender As Object, e As KeyEventArgs) Handles btnSphere.KeyUp, numSeconds.KeyUp, numMinutes.KeyUp, numDegrees.KeyUp
        OnKeyUp(e)
    End Sub

    Protected Sub GeoField_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles btnSphere.PreviewKeyDown, numSeconds.PreviewKeyDown, numMinutes.PreviewKeyDown, numDegrees.PreviewKeyDown
        OnPreviewKeyDown(e)
    End Sub

    ''' <summary>
    ''' Mouse positions are converted from the child's coordinates to this control's client
    ''' coordinates before the event is re-raised.
    ''' </summary>
    Protected Sub GeoField_MouseDown(sender As Object, e As MouseEventArgs) Handles btnSphere.MouseDown, numSeconds.MouseDown, numMinutes.MouseDown, numDegrees.MouseDown, labDegrees.MouseDown, labMinute.MouseDown, labSecond.MouseDown
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    Protected Sub GeoField_MouseUp(sender As Object, e As MouseEventArgs) Handles btnSphere.MouseUp, numSeconds.MouseUp, numMinutes.MouseUp, numDegrees.MouseUp, labDegrees.MouseUp, labMinute.MouseUp, labSecond.MouseUp
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseUp(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    Protected Sub GeoField_MouseClick(sender As Object, e As MouseEventArgs) Handles btnSphere.MouseClick, numSeconds.MouseClick, numMinutes.MouseClick, numDegrees.MouseClick, labDegrees.MouseClick, labMinute.MouseClick, labSecond.MouseClick
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseClick(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    Protected Sub GeoField_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles numSeconds.MouseDoubleClick, numMinutes.MouseDoubleClick, numDegrees.MouseDoubleClick, labDegrees.MouseDoubleClick, labMinute.MouseDoubleClick, labSecond.MouseDoubleClick
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseDoubleClick(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    Protected Sub GeoField_MouseWheel(sender As Object, e As MouseEventArgs) Handles btnSphere.MouseWheel, numSeconds.MouseWheel, numMinutes.MouseWheel, numDegrees.MouseWheel, labDegrees.MouseWheel, labMinute.MouseWheel, labSecond.MouseWheel
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseWheel(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    ''' <summary>
    ''' MouseLeave is raised only when the pointer has left the whole control, not just one child.
    ''' _MouseIn makes enter and leave fire once per crossing.
    ''' </summary>
    Protected Sub GeoField_MouseCaptureChanged(sender As Object, e As EventArgs) Handles btnSphere.MouseCaptureChanged, numSeconds.MouseCaptureChanged, numMinutes.MouseCaptureChanged, numDegrees.MouseCaptureChanged, labDegrees.MouseCaptureChanged, labMinute.MouseCaptureChanged, labSecond.MouseCaptureChanged, _txtDegrees.MouseCaptureChanged, _txtMinutes.MouseCaptureChanged, _txtSeconds.MouseCaptureChanged
        If _MouseIn AndAlso Not ClientRectangle.Contains(PointToClient(MousePosition)) Then
            _MouseIn = False
            OnMouseLeave(e)
        End If
    End Sub

    Protected Sub GeoField_MouseMove(sender As Object, e As MouseEventArgs) Handles btnSphere.MouseMove, numSeconds.MouseMove, numMinutes.MouseMove, numDegrees.MouseMove, labDegrees.MouseMove, labMinute.MouseMove, labSecond.MouseMove, _txtDegrees.MouseMove, _txtMinutes.MouseMove, _txtSeconds.MouseMove
        Dim loc As Point = PointToClient(CType(sender, Control).PointToScreen(e.Location))
        OnMouseMove(New MouseEventArgs(e.Button, e.Clicks, loc.X, loc.Y, e.Delta))
    End Sub

    Protected Sub GeoField_MouseEnter(sender As Object, e As EventArgs) Handles btnSphere.MouseEnter, numSeconds.MouseEnter, numMinutes.MouseEnter, numDegrees.MouseEnter, labDegrees.MouseEnter, labMinute.MouseEnter, labSecond.MouseEnter, _txtDegrees.MouseEnter, _txtMinutes.MouseEnter, _txtSeconds.MouseEnter
        If Not _MouseIn Then
            _MouseIn = True
            OnMouseEnter(e)
        End If
    End Sub

    Protected Sub GeoField_MouseLeave(sender As Object, e As EventArgs) Handles btnSphere.MouseLeave, numSeconds.MouseLeave, numMinutes.MouseLeave, numDegrees.MouseLeave, labDegrees.MouseLeave, labMinute.MouseLeave, labSecond.MouseLeave, _txtDegrees.MouseLeave, _txtMinutes.MouseLeave, _txtSeconds.MouseLeave
        If _MouseIn AndAlso Not ClientRectangle.Contains(PointToClient(MousePosition)) Then
            _MouseIn = False
            OnMouseLeave(e)
        End If
    End Sub

    Protected Sub GeoField_MouseHover(sender As Object, e As EventArgs) Handles btnSphere.MouseHover, numSeconds.MouseHover, numMinutes.MouseHover, numDegrees.MouseHover, labDegrees.MouseHover, labMinute.MouseHover, labSecond.MouseHover, _txtDegrees.MouseHover, _txtMinutes.MouseHover, _txtSeconds.MouseHover
        OnMouseHover(e)
    End Sub

#Region "Eigenschaftsprovider"
    ''' <summary>
    ''' Exposes the hemisphere button so callers can style it.
    ''' </summary>
    Public ReadOnly Property Button As ColorButton
        Get
            Return btnSphere
        End Get
    End Property

    Protected _MouseIn As Boolean = False

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        MyBase.OnBackColorChanged(e)
        ' The layout panel is kept transparent so the control's own back color shows through.
        tlpMaster.BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.ResetClip()
        ' Draws a gray separator one pixel to the left of the hemisphere button; the clip is reset
        ' first.
        e.Graphics.DrawLine(Pens.Gray, btnSphere.Location.X - 1, 0, btnSphere.Location.X - 1, btnSphere.Bottom)
    End Sub

#End Region

#Region "Eigenschaftsmethoden"
    ''' <summary>
    ''' Enter commits. Escape clears Dirty, restores the baseline and raises AbortEdit. Ctrl+Delete
    ''' or Ctrl+D zeroes the value, marks it dirty and commits.
    ''' </summary>
    Protected Sub GeoField_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                e.Handled = True
                e.SuppressKeyPress = True
                UpdateTiff()
            Case Keys.Escape
                Me.Dirty = False
                Try
                    _Intern = True
                    ' With no baseline, the inputs are zeroed and the hemisphere text is emptied,
                    ' so Value reads back as Nothing.
                    If _InitValue Is Nothing Then
                        numDegrees.Value = 0
                        numMinutes.Value = 0
                        numSeconds.Value = 0
                        btnSphere.Text = ""
                    Else
                        Me.Value = _InitValue
                    End If
                Finally
                    _Intern = False
                End Try
                e.Handled = True
                RaiseEvent AbortEdit(Me)
            Case Keys.Control Or Keys.Delete, Keys.Control Or Keys.D
                Try
                    _Intern = True
                    numDegrees.Value = 0
                    numMinutes.Value = 0
                    numSeconds.Value = 0
                    ' The first hemisphere label is used, so the result is a zero coordinate
                    ' rather than Nothing.
                    btnSphere.Text = _Spheres(0)
                Finally
                    _Intern = False
                End Try
                InternDirty(Me)
                e.Handled = True
                UpdateTiff()
        End Select
    End Sub

    ''' <summary>
    ''' Clipboard shortcuts from the inner controls are handled here and not forwarded. Escape is
    ''' marked handled and then forwarded through OnKeyDown, which reaches GeoField_KeyDown via this
    ''' control's KeyDown event.
    ''' </summary>
    Protected Sub SubControl_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles btnSphere.KeyDown, numDegrees.KeyDown, numMinutes.KeyDown, numSeconds.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.Insert, Keys.Control Or Keys.C 'Control+Insert = Control+C
                Copy()
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            Case Keys.Shift Or Keys.Insert, Keys.Control Or Keys.V 'Shift+Insert = Control+V
                Paste(CType(sender, Control))
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            Case Keys.Shift Or Keys.Delete, Keys.Control Or Keys.X 'Shift+Delete = Control+X
                Cut(CType(sender, Control))
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            Case Keys.Escape
                e.Handled = True
        End Select
        OnKeyDown(e)
    End Sub

    Public Sub Paste()
        Paste(Me)
    End Sub

    ''' <summary>
    ''' Text that parses as a coordinate is accepted only if it is the same kind as the current one.
    ''' Otherwise numeric text has "-" replaced by "/", is read with Val and paired with the first
    ''' hemisphere label. The target control is bolded as dirty.
    ''' </summary>
    Private Sub Paste(ctrl As Control)
        Dim text As String = Clipboard.GetText()
        Dim coord As GeoCoordinate = Nothing
        If GeoCoordinate.TryParse(text, coord) Then
            If Equals(coord.GetType(), _Type) Then
                Try
                    _Intern = True
                    Me.Value = coord
                    InternDirty(ctrl)
                Finally
                    _Intern = False
                End Try
            End If
        ElseIf IsNumeric(text) Then
            Try
                _Intern = True
                Me.Value = GeoCoordinate.FromValues(Val(text.Replace("-", "/")), _Spheres(0))
                InternDirty(ctrl)
            Finally
                _Intern = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the value in its default text format; the private overload takes a ViewFormat.
    ''' </summary>
    Public Sub Copy()
        Clipboard.SetText(Value.ToString())
    End Sub

    Private Sub Copy(Type As GeoCoordinate.ViewFormat)
        Clipboard.SetText(Value.ToString(Type))
    End Sub

    Public Sub Cut()
        Cut(Me)
    End Sub

    ''' <summary>
    ''' Copies the value to the clipboard, then zeroes the inputs the same way Delete does.
    ''' </summary>
    Private Sub Cut(ctrl As Control)
        Clipboard.SetText(Value.ToString())
        Try
            _Intern = True
            numSeconds.Value = 0
            numMinutes.Value = 0
            numDegrees.Value = 0
            btnSphere.Text = _Spheres(0)
            InternDirty(ctrl)
        Finally
            _Intern = False
        End Try
    End Sub

    Public Sub Delete()
        Delete(Me)
    End Sub

    ''' <summary>
    ''' Zeroes all parts and selects the first hemisphere label, so the value becomes a zero
    ''' coordinate rather than Nothing, and marks the given control dirty.
    ''' </summary>
    Private Sub Delete(ctrl As Control)
        Try
            _Intern = True
            numSeconds.Value = 0
            numMinutes.Value = 0
            numDegrees.Value = 0
            btnSphere.Text = _Spheres(0)
            InternDirty(ctrl)
        Finally
            _Intern = False
        End Try
    End Sub
#End Region

#Region " Menüumsetzung "
    ''' <summary>
    ''' Builds the menu texts for the control the menu opened on. A label counts as its up-down, and
    ''' "copy part" shows the selection of the up-down's inner TextBox, taken as Controls(1).
    ''' </summary>
    Private Sub cmEdit_Opening(sender As Object, e As CancelEventArgs) Handles cmEdit.Opening
        Dim ct As ContextMenuStrip = CType(sender, ContextMenuStrip)
        Dim c As Control
        Select Case True
            Case ct.SourceControl Is numDegrees, ct.SourceControl Is labDegrees
                c = numDegrees
                tsmCopyPart.Enabled = True
                tsmCopyPart.Text = _Resources(ResourceIndex.PartCopy) & ": """ &
                                   CType(numDegrees.Controls(1), TextBox).SelectedText & "#"
            Case ct.SourceControl Is numMinutes, ct.SourceControl Is labMinute
                c = numMinutes
                tsmCopyPart.Enabled = True
                tsmCopyPart.Text = _Resources(ResourceIndex.PartCopy) & ": """ &
                                   CType(numMinutes.Controls(1), TextBox).SelectedText & "#"
            Case ct.SourceControl Is numSeconds, ct.SourceControl Is labSecond
                c = numSeconds
                tsmCopyPart.Enabled = True
                tsmCopyPart.Text = _Resources(ResourceIndex.PartCopy) & ": """ &
                                   CType(numSeconds.Controls(1), TextBox).SelectedText & "#"
            Case ct.SourceControl Is btnSphere
                c = btnSphere
                tsmCopyPart.Enabled = True
                tsmCopyPart.Text = _Resources(ResourceIndex.PartCopy) & ": """ &
                                   tsmCopy.Text & "#"
            Case Else
                c = Me
                tsmCopyPart.Enabled = False
                tsmCopyPart.Text = _Resources(ResourceIndex.PartCopy)
        End Select
        ' The copy entries show the whole value in the default format and in the Double format.
        tsmCopy.Text = _Resources(ResourceIndex.Copy) & ": """ & Value.ToString() & "("
        tsmCopyDouble.Text = _Resources(ResourceIndex.Copy) & ": """ & Value.ToString(GeoCoordinate.ViewFormat.Double) & "("
        ct = Nothing
    End Sub

    ''' <summary>
    ''' Maps the menu's source control as Opening does, then dispatches on the clicked item's name.
    ''' </summary>
    Private Sub cmEdit_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles cmEdit.ItemClicked
        Dim ct As ContextMenuStrip = CType(sender, ContextMenuStrip)
        Dim c As Control
        Select Case True
            Case ct.SourceControl Is numDegrees, ct.SourceControl Is labDegrees
                c = numDegrees
            Case ct.SourceControl Is numMinutes, ct.SourceControl Is labMinute
                c = numMinutes
            Case ct.SourceControl Is numSeconds, ct.SourceControl Is labSecond
                c = numSeconds
            Case ct.SourceControl Is btnSphere
                c = btnSphere
            Case Else
                c = Me
        End Select
        Select Case e.ClickedItem.Name
            Case "tsmCopy"
                Copy()
            Case "tsmCopyDouble"
                Copy(5)
            Case "tsmCopyPart"
                ' For an up-down, its inner TextBox copies its own selection; for the hemisphere
                ' button, its text is copied.
                If TypeOf c Is NumericUpDown Then
                    CType(CType(c, NumericUpDown).Controls(1), TextBox).Copy()
                ElseIf c Is Button Then
                    Clipboard.SetText(CType(c, System.Windows.Forms.Button).Text)
                End If
            Case "tsmPaste"
                Paste(c)
            Case "tsmCut"
                Cut(c)
            Case "tsmDelete"
                [Delete](c)
        End Select
        ct = Nothing
    End Sub
#End Region

End Class
