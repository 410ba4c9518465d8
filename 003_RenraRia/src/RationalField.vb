' Edits one EXIF or GPS fraction tag of a Picture.Tiff. The user control shows either numerator
' and denominator fields or a single decimal field, switched by btnUmschalten. Binding a tiff
' through ExifInfo and a tag through ExifTag or GPSTag makes SetExifValue read the tag, or one
' element of an array tag chosen by ArrayIndex, into Value; that sets the number ranges and
' remembers the start value. User edits bold the fields and set _Dirty, and Enter or leaving the
' control runs CommitValue, which writes the value back into the tag and raises ValueChanged.
' Escape restores the start value and raises AbortEdit, while _Intern is raised around
' programmatic field changes so handlers do not count them as edits.
Imports RenraRia

Public Class RationalField
    Inherits UserControl

    ''' <summary>
    ''' Selects which fraction kind the fields edit: unsigned RATIONAL, signed SRATIONAL, or Empty
    ''' when no value is shown.
    ''' </summary>
    Public Enum FractionType
        [Empty]
        RATIONAL
        SRATIONAL
    End Enum

    ''' <summary>
    ''' Records whether _TiffTag holds an EXIF tag, a GPS tag, or nothing; ExifTag and GPSTag each
    ''' refuse changes while the other kind is bound.
    ''' </summary>
    Public Enum TagType
        [Empty]
        Exif
        GPS
    End Enum

    ''' <summary>
    ''' Raised from CommitValue's Finally block each time a dirty value is committed, including when
    ''' no tiff is bound or the write stops early.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object)
    Public Event AbortEdit(ByVal sender As Object)

    ''' <summary>
    ''' Last value set from outside the control; Escape puts it back.
    ''' </summary>
    Private _InitValue As Types.Bruch = Nothing
    Private _Type As FractionType = FractionType.Empty
    ''' <summary>
    ''' True while the control itself changes field values, so the change handlers skip dirty
    ''' marking and the Value setter keeps _InitValue and the dirty state.
    ''' </summary>
    Private _Intern As Boolean = False
    Private _ReadOnly As Boolean = False


#Region "TiffTags bearbeiten"
    Private _Tiff As Picture.Tiff = Nothing
    ''' <summary>
    ''' VersionID is the placeholder when no tag is bound; GPS tags are kept here cast to ExifTag,
    ''' so _TiffTagType tells which enum the number belongs to.
    ''' </summary>
    Private _TiffTag As Picture.ExifTag = Picture.ExifTag.VersionID
    ''' <summary>
    ''' The ExifTag setter overwrites this with the tag's parent IFD and the GPSTag setter with
    ''' GPSIFD; SetExifValue and CommitValue read it to find the IFD.
    ''' </summary>
    Public Property IFDPos As Picture.IFDPos = Picture.IFDPos.Unknown
    ''' <summary>
    ''' Set by InternDirty on a user edit and cleared by SetExifValue and by the Value setter when
    ''' called from outside; CommitValue writes only while it is True.
    ''' </summary>
    Protected _Dirty As Boolean = False
#End Region

    ''' <summary>
    ''' Which element of a multi-value tag is edited; a negative index makes CommitValue write the
    ''' edited value as the whole tag.
    ''' </summary>
    Private _ArrayIndex As Integer = 0
    Private _TiffTagType As TagType = TagType.Empty


    ''' <summary>
    ''' Inner text boxes of the three NumericUpDown fields, found in the constructor so their Enter,
    ''' Escape and Leave events reach this control's handlers.
    ''' </summary>
    Private WithEvents _txtNumerator As TextBox
    Private WithEvents _txtDenominator As TextBox
    Private WithEvents _txtDouble As TextBox

    ''' <summary>
    ''' Last accepted denominator, used to tell whether a step onto zero came from above or below.
    ''' </summary>
    Private _OldDominator As Decimal = 0D
    ''' <summary>
    ''' Set when the denominator receives a paste shortcut or a zero key, so a zero entered that way
    ''' becomes 1 instead of being stepped over to the negative side.
    ''' </summary>
    Private _KeyAction As Boolean = False

    ''' <summary>
    ''' Returns the first direct child of sender that is a TextBox, or Nothing; for a NumericUpDown
    ''' that is its editing box.
    ''' </summary>
    Private Function GetTextBox(ByVal sender As Control) As TextBox

        For Each DCtrl As Control In sender.Controls
            Dim lR = TryCast(DCtrl, TextBox)
            If lR Is Nothing Then Continue For
            Return DCtrl
        Next

        Return Nothing
    End Function

    Public Sub New()

        ' Wird vom Windows Form-Designer benötigt.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Type = _Type

        ' Type = _Type above has set the Empty ranges, 0 to 0, on all three fields; the control
        ' starts in the fraction view with the decimal panel collapsed.
        Split.Panel2Collapsed = True
        _txtNumerator = GetTextBox(Numerator)
        _txtDenominator = GetTextBox(Denominator)
        _txtDouble = GetTextBox(DoubleValue)

        ' AcceptsReturn is turned on for each inner box; Enter and Escape typed there are handled
        ' by Denominator_KeyDown.
        _txtNumerator.AcceptsReturn = True
        _txtDenominator.AcceptsReturn = True
        _txtDouble.AcceptsReturn = True
    End Sub

    Public Property ArrayIndex As Integer
        Get
            Return _ArrayIndex
        End Get
        Set(value As Integer)
            _ArrayIndex = value
        End Set
    End Property

    Public Property TiffTagType As TagType
        Get
            Return _TiffTagType
        End Get
        Set(value As TagType)
            _TiffTagType = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the type adjusts the ranges of all three fields, so it must come before field values
    ''' are assigned, because a NumericUpDown rejects a value outside Minimum and Maximum with an
    ''' exception.
    ''' </summary>
    Public Property Type As FractionType
        Get
            Return _Type
        End Get
        Set(ByVal value As FractionType)

            Select Case value
                Case FractionType.RATIONAL
                    Numerator.Minimum = 0D
                    Numerator.Maximum = UInteger.MaxValue

                    ' An unsigned denominator starts at 1, so zero cannot be entered for RATIONAL
                    ' values.
                    Denominator.Minimum = 1
                    Denominator.Maximum = UInteger.MaxValue

                    DoubleValue.Minimum = 0D
                    DoubleValue.Maximum = UInteger.MaxValue

                Case FractionType.SRATIONAL
                    Numerator.Minimum = Integer.MinValue
                    Numerator.Maximum = Integer.MaxValue

                    ' The signed denominator range includes zero; Denominator_ValueChanged steps
                    ' over it instead.
                    Denominator.Minimum = Integer.MinValue
                    Denominator.Maximum = Integer.MaxValue

                    DoubleValue.Minimum = Integer.MinValue
                    DoubleValue.Maximum = Integer.MaxValue
                Case FractionType.[Empty]
                    Numerator.Minimum = 0D
                    Numerator.Maximum = 0D

                    Denominator.Minimum = 0D
                    Denominator.Maximum = 0D

                    DoubleValue.Minimum = 0D
                    DoubleValue.Maximum = 0D
            End Select
            _Type = value
        End Set
    End Property


    ''' <summary>
    ''' Reading returns a new Bruch_UINT or Bruch_INT built from the current fields, or Nothing when
    ''' the type is Empty; the ranges set by Type keep the fields within UInteger or Integer for the
    ''' conversions.
    ''' </summary>
    Public Property Value As Types.Bruch
        Get
            ' If the decimal view is active, the toggle button is clicked so its unchecked branch
            ' rebuilds numerator and denominator from the decimal before they are read.
            If btnUmschalten.Checked Then btnUmschalten.PerformClick()

            Select Case _Type
                Case FractionType.RATIONAL
                    Return New Types.Bruch_UINT(CUInt(Numerator.Value), CUInt(Denominator.Value))
                Case FractionType.SRATIONAL
                    Return New Types.Bruch_INT(CInt(Numerator.Value), CInt(Denominator.Value))
                Case Else
                    Return Nothing
            End Select

        End Get
        Set(value As Types.Bruch)

            ' Both statements after Then belong to the single-line If: only a value set from
            ' outside resets the dirty state and becomes the value Escape restores.
            If Not _Intern Then Dirty = False : _InitValue = value

            ' Held for the whole assignment so the change handlers do not mark the loaded value as
            ' an edit; Finally lowers it even when a field rejects a value.
            _Intern = True

            ' Loading returns to the fraction view, since only numerator and denominator are set
            ' below.
            If Split.Panel1Collapsed Then btnUmschalten.PerformClick()

            Try
                ' Nothing switches to Empty first so the 0 to 0 ranges accept the zero values,
                ' then disables all three fields.
                If value Is Nothing Then
                    Type = FractionType.Empty
                    _OldDominator = 0D
                    Numerator.Value = 0D
                    Denominator.Value = 0D

                    Numerator.Enabled = False
                    Denominator.Enabled = False
                    DoubleValue.Enabled = False
                ElseIf TypeOf value Is Types.Bruch_UINT Then
                    Type = FractionType.RATIONAL
                    If Not [ReadOnly] Then
                        Numerator.Enabled = True
                        Denominator.Enabled = True
                        DoubleValue.Enabled = True
                    End If
                    With CType(value, Types.Bruch_UINT)
                        Numerator.Value = .Numerator
                        Denominator.Value = .Denominator
                        ' Seeding _OldDominator lets the first step onto zero be judged by its
                        ' direction.
                        _OldDominator = .Denominator
                    End With

                ElseIf TypeOf value Is Types.Bruch_INT Then

                    Type = FractionType.SRATIONAL
                    If Not [ReadOnly] Then
                        Numerator.Enabled = True
                        Denominator.Enabled = True
                        DoubleValue.Enabled = True
                    End If

                    With CType(value, Types.Bruch_INT)
                        Numerator.Value = .Numerator
                        Denominator.Value = .Denominator

                        _OldDominator = .Denominator
                    End With

                End If
            Finally
                _Intern = False
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Read-only toggles only the numerator and denominator fields; the decimal field keeps the
    ''' state Value gave it.
    ''' </summary>
    Public Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            If value = _ReadOnly Then Exit Property
            _ReadOnly = value
            If value Then
                Numerator.Enabled = False
                Denominator.Enabled = False
            ElseIf _Type <> FractionType.[Empty] OrElse _TiffTag > 0 AndAlso _Tiff Is Nothing = False Then
                Numerator.Enabled = True
                Denominator.Enabled = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' Assigning a tiff reloads the field from the bound tag right away.
    ''' </summary>
    Public Property ExifInfo As Picture.Tiff
        Get
            Return _Tiff
        End Get
        Set(ByVal value As Picture.Tiff)
            _Tiff = value
            SetExifValue()
        End Set
    End Property

    Public Property ExifTag As Picture.ExifTag
        Get
            ' A GPS binding or no binding reads as 0 here.
            If _TiffTagType <> TagType.Exif Then Return CType(0, Picture.ExifTag)
            Return _TiffTag
        End Get
        Set(value As Picture.ExifTag)
            ' While a GPS tag is bound this setter is ignored; GPSTag must be set to 0 first.
            If _TiffTagType = TagType.GPS Then Exit Property

            ' Zero unbinds: tag, kind and IFD position go back to their defaults without
            ' reloading, so the displayed value stays.
            If value = 0 Then
                Me._TiffTag = Picture.ExifTag.VersionID
                Me._TiffTagType = TagType.Empty
                Me._IFDPos = Picture.IFDPos.Unknown
                Exit Property
            End If

            ' Only tags whose defined value type is RATIONAL or SRATIONAL can be bound; the IFD
            ' position comes from the tag's parent IFD.
            Select Case Picture.IFDTag.TiffValueType(value)
                Case Picture.TIFF_IFDType.RATIONAL, Picture.TIFF_IFDType.SRATIONAL
                    _TiffTag = value
                    _TiffTagType = TagType.Exif
                    _IFDPos = Picture.IFDTag.ParentIFD(_TiffTag)
                Case Else
                    Throw New ArgumentException("importing " & value.ToString() & " values currently not implemented")
            End Select
            SetExifValue()
        End Set
    End Property

    ''' <summary>
    ''' Mirrors ExifTag for GPS tags; the number is stored in _TiffTag cast to ExifTag and the IFD
    ''' position is always GPSIFD.
    ''' </summary>
    Public Property GPSTag As Picture.GPSTag
        Get
            If _TiffTagType <> TagType.GPS Then Return CType(0, Picture.GPSTag)
            Return _TiffTag
        End Get
        Set(value As Picture.GPSTag)
            ' An EXIF binding must be cleared with ExifTag = 0 before a GPS tag can be set.
            If _TiffTagType = TagType.Exif Then Exit Property

            If value = 0 Then
                Me._TiffTag = Picture.ExifTag.VersionID
                Me._TiffTagType = TagType.Empty
                Me._IFDPos = Picture.IFDPos.Unknown
                Exit Property
            End If

            Select Case Picture.IFDTag.GPSValueType(value)
                Case Picture.TIFF_IFDType.RATIONAL, Picture.TIFF_IFDType.SRATIONAL
                    _TiffTag = CType(value, Picture.ExifTag)
                    _TiffTagType = TagType.GPS
                    _IFDPos = Picture.IFDPos.GPSIFD
                Case Else
                    Throw New ArgumentException("importing " & value.ToString() & " values currently not implemented")
            End Select
            SetExifValue()
        End Set
    End Property

    ''' <summary>
    ''' Loads the bound tag's current value into Value after clearing the dirty state. ASCIIZ text
    ''' is parsed as a fraction, a single RATIONAL or SRATIONAL value is used as is, and from an
    ''' array the element at _ArrayIndex is taken. When the IFD or tag is missing, the text is empty
    ''' or unparseable, or the tag has no values, the fields are reset and a default fraction of the
    ''' tag's defined type is shown. Other stored value types leave the display unchanged.
    ''' </summary>
    Private Sub SetExifValue()
        Dim IFD As Picture.IFD
        Dim Tag As Picture.IFDTag
        Dim TagTyp As Picture.TIFF_IFDType

        Dim v As Types.Bruch

        Dirty = False
        ' Without a tiff, a tag or a tag kind the field is cleared to Empty and disabled through
        ' the Value setter.
        If _Tiff Is Nothing OrElse _TiffTag = 0 OrElse _TiffTagType = TagType.Empty Then Value = Nothing : Exit Sub

        Select Case _TiffTagType
            Case TagType.Exif
                ' An EXIF position of -255 clears the field, and -1 is replaced by Page0 before
                ' the lookup; the replacement stays in _IFDPos.
                If Me._IFDPos = -255 Then Value = Nothing : Exit Sub
                If Me._IFDPos = -1 Then Me._IFDPos = Picture.IFDPos.Page0
                IFD = _Tiff.GetIFDByDef(_IFDPos)
            Case TagType.GPS
                IFD = _Tiff.GetIFDByDef(Picture.IFDPos.GPSIFD)
            Case Else : Exit Sub
        End Select

        If IFD IsNot Nothing Then

            Tag = IFD.Tag(_TiffTag)

            If Tag IsNot Nothing Then

                With Tag
                    Select Case .ValueType
                        Case Picture.TIFF_IFDType.ASCIIZ
                            Dim va As String = CStr(.Value)
                            If String.IsNullOrEmpty(va) Then
                                'Ohne Abbruch
                            Else
                                v = Nothing
                                ' Text that fails to parse falls through to the default value
                                ' below instead of stopping.
                                If Types.Bruch.TryParse(va, v, Types.Bruch.FractionType.Empty) Then
                                    Value = v
                                    Exit Sub
                                Else
                                    'Ohne Abbruch
                                End If
                            End If
                        Case Picture.TIFF_IFDType.RATIONAL, Picture.TIFF_IFDType.SRATIONAL
                            Select Case .Length
                                Case 0
                                    'Ohne Abbruch
                                Case 1
                                    Value = .Value
                                    Exit Sub
                                Case Else

                                    Dim va As Types.Bruch()
                                    va = .Value

                                    ' Example: a tag holding three fractions with ArrayIndex 1
                                    ' shows the second one; ArrayIndex 3 or -1 shows Nothing,
                                    ' which also disables the fields.
                                    If _ArrayIndex >= 0 AndAlso _ArrayIndex < va.Length Then Value = va.GetValue(_ArrayIndex) Else Value = Nothing

                                    va = Nothing
                                    Exit Sub
                            End Select

                        Case Else : Exit Sub
                    End Select
                End With
            End If
        End If

        ' Resets the fields under _Intern so the reset is not marked as an edit.
        Try
            _Intern = True
            Numerator.Value = 0
            Denominator.Value = 1
        Finally
            _Intern = False
        End Try

        ' The default type comes from the tag's definition, since no stored value was usable here.
        Select Case _TiffTagType
            Case TagType.Exif
                TagTyp = Picture.IFDTag.TiffValueType(_TiffTag)
            Case TagType.GPS
                TagTyp = Picture.IFDTag.GPSValueType(_TiffTag)
        End Select

        ' The new fraction, with its constructor's defaults, becomes both the shown value and the
        ' value Escape returns to; any other defined type clears the field.
        Select Case TagTyp
            Case Picture.TIFF_IFDType.RATIONAL
                Value = New Types.Bruch_UINT
            Case Picture.TIFF_IFDType.SRATIONAL
                Value = New Types.Bruch_INT
            Case Else
                Value = Nothing
        End Select

    End Sub

    ''' <summary>
    ''' Clearing Dirty restores the default font on all three fields, undoing the bold from
    ''' InternDirty; setting it to True only raises the flag.
    ''' </summary>
    Public Overridable Property Dirty As Boolean
        Get
            Return _Dirty
        End Get

        Set(ByVal Value As Boolean)
            If Value = _Dirty Then Exit Property

            _Dirty = Value
            If Value = False Then
                Numerator.Font = DefaultFont
                Denominator.Font = DefaultFont
                DoubleValue.Font = DefaultFont
            End If
        End Set
    End Property

    ''' <summary>
    ''' Marks an edit: sets _Dirty directly, bypassing the Dirty setter, and turns the given field
    ''' bold once; derived classes may override how edits are shown.
    ''' </summary>
    Protected Overridable Sub InternDirty(ByVal c As Control)
        _Dirty = True
        If c.Font.Style = FontStyle.Regular Then c.Font = New Font(c.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Handles only the numerator; the decimal field is bolded too because its value follows from
    ''' the fraction.
    ''' </summary>
    Private Sub Field_ValueChanged(sender As Object, e As EventArgs) Handles Numerator.ValueChanged
        If _Intern Then Exit Sub

        InternDirty(sender)
        InternDirty(DoubleValue)
    End Sub

    ''' <summary>
    ''' Paste shortcuts and the zero keys on the denominator set _KeyAction, so
    ''' Denominator_ValueChanged turns a resulting zero into 1.
    ''' </summary>
    Private Sub Field_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Denominator.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.V
                _KeyAction = True

            Case Keys.Shift Or Keys.Insert
                _KeyAction = True

            Case Keys.D0, Keys.NumPad0
                _KeyAction = True

        End Select


    End Sub

    ''' <summary>
    ''' Page keys step the focused field by 10, by 100 with Shift or by 10000 with Control, and
    ''' Control+Home or Control+End jump to its maximum or minimum; each change reaches the field's
    ''' ValueChanged handler as an edit.
    ''' </summary>
    Private Sub Field_FractionKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Denominator.KeyDown, Numerator.KeyDown, DoubleValue.KeyDown
        Dim nud = DirectCast(sender, NumericUpDown)
        Select Case e.KeyData
            Case Keys.PageUp
                nud.Value += 10

            Case Keys.Shift Or Keys.PageUp
                nud.Value += 100

            Case Keys.Control Or Keys.PageUp
                nud.Value += 10000

            Case Keys.PageDown
                nud.Value -= 10

            Case Keys.Shift Or Keys.PageDown
                nud.Value -= 100

            Case Keys.Control Or Keys.PageDown
                nud.Value -= 10000

            Case Keys.Control Or Keys.Home
                nud.Value = nud.Maximum

            Case Keys.Control Or Keys.End
                nud.Value = nud.Minimum

        End Select
        nud = Nothing
    End Sub

    ''' <summary>
    ''' Leaving an emptied denominator box refills it and forces the value to 1.
    ''' </summary>
    Private Sub Denominator_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _txtDenominator.Leave
        Dim txt = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(txt.Text) AndAlso String.IsNullOrEmpty(txt.Text) Then
            _OldDominator = -1
            txt.Text = "0"
            Denominator.Value = 1
        End If
        txt = Nothing
    End Sub
    ''' <summary>
    ''' Shared by all fields, their inner text boxes and the toggle button: Enter commits, Escape
    ''' cancels, and both suppress the key so it goes no further.
    ''' </summary>
    Private Sub Denominator_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Denominator.KeyDown, Numerator.KeyDown, DoubleValue.KeyDown, btnUmschalten.KeyDown, _txtNumerator.KeyDown, _txtDenominator.KeyDown, _txtDouble.KeyDown
        Select Case e.KeyData
            Case Keys.Enter

                e.Handled = True
                e.SuppressKeyPress = True
                CommitValue()
            Case Keys.Escape
                ' Lowering _Intern makes the Value setter treat the restore as outside input, so
                ' the dirty state and the bold fonts are cleared.
                _Intern = False
                Value = _InitValue
                e.Handled = True
                e.SuppressKeyPress = True
                RaiseEvent AbortEdit(Me)
        End Select


    End Sub


    ''' <summary>
    ''' Leaving an emptied numerator box refills it; the value assignment counts as an edit through
    ''' Field_ValueChanged unless the value was already 0.
    ''' </summary>
    Private Sub Numerator_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _txtNumerator.Leave
        Dim txt = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(txt.Text) Then
            txt.Text = "1"
            Numerator.Value = 0
        End If

        txt = Nothing
    End Sub

    ''' <summary>
    ''' The decimal box gets the same refill when left empty.
    ''' </summary>
    Private Sub Field_DoubleValue_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _txtDouble.Leave
        Dim txt = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(txt.Text) Then
            txt.Text = "1"
            DoubleValue.Value = 0
        End If

        txt = Nothing
    End Sub

    ''' <summary>
    ''' Keeps the signed denominator off zero by stepping past it in the direction of travel.
    ''' Example: from 1 a step down gives 0, _OldDominator 1 is greater, so the value becomes -1;
    ''' from -1 a step up gives 0 and becomes 1; a typed or pasted 0 also becomes 1. The nested
    ''' assignment fires this handler again with the non-zero value, which records it and marks the
    ''' edit, so the outer call just exits. A zero reached from an old value of 0 is kept.
    ''' </summary>
    Private Sub Denominator_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Denominator.ValueChanged
        If _Intern = True Then Exit Sub
        Dim NewValue As Decimal = Denominator.Value
        Select Case NewValue
            Case 0
                Select Case True
                    Case _OldDominator < NewValue, _KeyAction
                        Denominator.Value += 1
                        Exit Sub
                    Case _OldDominator > NewValue
                        Denominator.Value -= 1
                        Exit Sub
                End Select
        End Select

        ' The value reaching here becomes the reference for the next step, and the key flag is
        ' cleared.
        _KeyAction = False
        _OldDominator = Denominator.Value
        InternDirty(DirectCast(sender, Control))
        InternDirty(DoubleValue)
    End Sub

    ''' <summary>
    ''' Checked shows the decimal view: the fraction is divided into DoubleValue, and any failure,
    ''' such as a zero denominator, leaves 0. Unchecked shows the fraction view: the decimal is
    ''' turned back into numerator and denominator by the Bruch_UINT or Bruch_INT constructor for
    ''' the current type. Both conversions run under _Intern, so switching views marks nothing
    ''' dirty, and Finally moves focus to the field now shown.
    ''' </summary>
    Private Sub btnUmschalten_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles btnUmschalten.CheckedChanged
        With CType(sender, ColorButton)
            Select Case CBool(.Checked)
                Case True
                    .Text = 0.0F.ToString("2⎊")
                    Split.Panel1Collapsed = True
                    Try
                        _Intern = True
                        ' Example: 3 / 4 gives 0.75.
                        DoubleValue.Value = Numerator.Value / Denominator.Value
                    Catch
                        DoubleValue.Value = 0
                    Finally
                        DoubleValue.Focus()
                        _Intern = False
                    End Try
                Case False
                    .Text = "2⎊"
                    Split.Panel2Collapsed = True
                    Try
                        _Intern = True

                        ' Empty writes 0 to both fields, which its 0 to 0 ranges accept.
                        Select Case _Type
                            Case FractionType.[Empty]
                                Numerator.Value = 0
                                Denominator.Value = 0
                            Case FractionType.RATIONAL
                                With New Types.Bruch_UINT(CDbl(DoubleValue.Value))
                                    Numerator.Value = .Numerator
                                    Denominator.Value = .Denominator
                                End With
                            Case FractionType.SRATIONAL
                                With New Types.Bruch_INT(CDbl(DoubleValue.Value))
                                    Numerator.Value = .Numerator
                                    Denominator.Value = .Denominator
                                End With
                        End Select
                    Finally
                        Numerator.Focus()
                        _Intern = False
                    End Try
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Only the first decimal edit bolds all three fields; once dirty, later changes are not marked
    ''' again.
    ''' </summary>
    Private Sub DoubleValue_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DoubleValue.ValueChanged
        If _Intern Then Exit Sub

        If _Dirty Then Exit Sub

        InternDirty(sender)
        InternDirty(Numerator)
        InternDirty(Denominator)
    End Sub

#Region "Setter"
    Public Property DrawOffset As Size
#End Region

    ''' <summary>
    ''' The layout panel is kept transparent so the control's own back color shows through.
    ''' </summary>
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)

        tlpMaster.BackColor = Color.Transparent
    End Sub

    Public ReadOnly Property Button As ColorButton
        Get
            Return btnUmschalten
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' Draws a gray vertical separator one pixel left of the toggle button, from the top to the
        ' button's bottom, shifted by DrawOffset.
        e.Graphics.DrawLine(Pens.Gray, btnUmschalten.Left - 1 + _DrawOffset.Width, 0 + _DrawOffset.Height, btnUmschalten.Left - 1 + _DrawOffset.Width, btnUmschalten.Bottom + _DrawOffset.Height)
    End Sub

    ''' <summary>
    ''' Leaving the control commits any pending edit before the base Leave handling runs.
    ''' </summary>
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        CommitValue()
        MyBase.OnLeave(e)
    End Sub

    ''' <summary>
    ''' Writes the edited value into the bound tag, only while _Dirty is set. Without a tiff or tag
    ''' it only returns to the fraction view. A missing GPS IFD is always created, a missing EXIF
    ''' IFD only for position -2 through ExifCreate. A missing tag is added, padded with default
    ''' fractions when ArrayIndex is above 0; an existing RATIONAL or SRATIONAL tag has the element
    ''' at ArrayIndex replaced, growing the array when needed. ValueChanged fires in Finally on
    ''' every path, and _Dirty is not cleared here.
    ''' </summary>
    Protected Sub CommitValue()

        If _Dirty Then

            Try
                If _Tiff Is Nothing OrElse _TiffTag <= 0 Then GoTo showit

                Dim MyVal As Types.Bruch

                ' Reading Value also switches back to the fraction view; Nothing, from an Empty
                ' type, stops the commit.
                MyVal = Value
                If MyVal Is Nothing Then Exit Sub

                Dim IFD As Picture.IFD = Nothing

                Select Case _TiffTagType
                    Case TagType.Exif
                        IFD = _Tiff.GetIFDByDef(_IFDPos)
                        If IFD Is Nothing Then
                            Select Case _IFDPos
                                Case -2
                                    _Tiff.ExifCreate()
                                    IFD = _Tiff.GetIFDByDef(_IFDPos)
                                Case Else
                                    Exit Sub
                            End Select
                        End If
                    Case TagType.GPS
                        IFD = _Tiff.GetIFDByDef(Picture.IFDPos.GPSIFD)
                        If IFD Is Nothing Then
                            _Tiff.GPSCreate()
                            IFD = _Tiff.GetIFDByDef(Picture.IFDPos.GPSIFD)
                        End If
                    Case TagType.[Empty]
                        Exit Sub
                End Select

                Dim Tag As Picture.IFDTag
                Tag = IFD.Tag(_TiffTag)


                If Tag Is Nothing Then
                    ' Example with the tag missing and ArrayIndex 2: a three-element array is
                    ' built, elements 0 and 1 hold default fractions and element 2 the edited
                    ' value.
                    Select Case ArrayIndex
                        Case Is <= 0
                            IFD.TagAdd(_TiffTag, MyVal, CType(0, Picture.TIFF_IFDType))
                        Case Else
                            Select Case _Type
                                Case FractionType.RATIONAL
                                    Dim ary(ArrayIndex) As Types.Bruch_UINT
                                    For MyI As Integer = 0 To ary.Length - 2
                                        ary(MyI) = New Types.Bruch_UINT
                                    Next

                                    ary(ary.GetUpperBound(0)) = MyVal
                                    IFD.TagAdd(_TiffTag, ary, CType(0, Picture.TIFF_IFDType))
                                Case FractionType.SRATIONAL
                                    Dim ary(ArrayIndex) As Types.Bruch_INT
                                    For MyI As Integer = 0 To ary.Length - 2
                                        ary(MyI) = New Types.Bruch_INT
                                    Next

                                    ary(ary.GetUpperBound(0)) = MyVal
                                    IFD.TagAdd(_TiffTag, ary, CType(0, Picture.TIFF_IFDType))
                            End Select

                    End Select

                    Exit Sub

                Else
                    Select Case Tag.ValueType
                        Case Picture.TIFF_IFDType.RATIONAL
                            Dim t As Types.Bruch_UINT()

                            ' The stored value is brought into array form: no values give an empty
                            ' array, one value is wrapped.
                            Select Case Tag.Length
                                Case 0
                                    t = New Types.Bruch_UINT() {}
                                Case 1
                                    Dim t1(0) As Types.Bruch_UINT
                                    t1(0) = Tag.Value
                                    t = t1
                                Case Else
                                    t = Tag.Value
                            End Select

                            Select Case ArrayIndex
                                ' A negative index replaces the whole tag with the single edited
                                ' value, and t is not written back.
                                Case < 0

                                    Tag.Value = MyVal
                                ' Index 0 creates the first element when the tag was empty,
                                ' otherwise replaces it and keeps the rest.
                                Case = 0
                                    Select Case t.Length
                                        Case 0
                                            ReDim Preserve t(0)
                                    End Select
                                    t(0) = MyVal

                                Case Else
                                    ' Example: a tag with one value and ArrayIndex 2 grows to
                                    ' three elements; t(0) is kept, t(1) gets a default fraction
                                    ' and t(2) the edited value.
                                    Select Case t.GetUpperBound(0)
                                        Case < ArrayIndex
                                            ReDim Preserve t(ArrayIndex)
                                            For i As Integer = 0 To t.Length - 2
                                                If t(i) Is Nothing Then t(i) = New Types.Bruch_UINT
                                            Next
                                    End Select

                                    t(ArrayIndex) = MyVal

                            End Select

                            ' Array results are written back to the tag as a whole.
                            If ArrayIndex >= 0 Then Tag.Value = t

                        ' Signed fractions go through the same steps with Bruch_INT elements.
                        Case Picture.TIFF_IFDType.SRATIONAL
                            Dim t As Types.Bruch_INT()

                            Select Case Tag.Length
                                Case 0
                                    t = New Types.Bruch_INT() {}
                                Case 1
                                    Dim t1(0) As Types.Bruch_INT
                                    t1(0) = Tag.Value
                                    t = t1
                                Case Else
                                    t = Tag.Value
                            End Select

                            Select Case ArrayIndex
                                Case < 0

                                    Tag.Value = MyVal
                                Case = 0
                                    Select Case t.Length
                                        Case 0
                                            ReDim Preserve t(0)
                                    End Select
                                    t(0) = MyVal

                                Case Else
                                    Select Case t.GetUpperBound(0)
                                        Case < ArrayIndex
                                            ReDim Preserve t(ArrayIndex)
                                            For i As Integer = 0 To t.Length - 2
                                                If t(i) Is Nothing Then t(i) = New Types.Bruch_INT
                                            Next
                                    End Select

                                    t(ArrayIndex) = MyVal

                            End Select

                            If ArrayIndex >= 0 Then Tag.Value = t

                    End Select
                End If

                ' Marks the tiff root as changed; any exception raised here is ignored.
                Try
                    IFD.Root.Dirty = True
                Catch

                End Try

                Exit Sub
' Reached only when no tiff or tag is bound: nothing is stored, the view returns to fractions and
' ValueChanged still fires.
showit:
                If btnUmschalten.Checked Then btnUmschalten.PerformClick()

            Finally
                RaiseEvent ValueChanged(Me)
            End Try

        End If
    End Sub

End Class
