' Each class wraps one Windows Forms control or tool-strip component and copies chosen properties
' between it and an INI Section. The constructor records the component's current values (or, for
' the two tool-strip combo boxes, a given index) as defaults. Load reads keys named from the
' component's Name plus a property suffix, passing those defaults to KeyExt as the fallback. Save
' writes current values under the same keys, and RestoreDefault reapplies the recorded defaults.
' Names must be unique within a section, since keys from different wrappers with the same Name and
' suffix would collide.
Imports INI

Namespace RenraRia.Initialization.ControlItems
    Public Class ControlItem_TextBox
        Inherits ControlItem
        ''' <summary>
        ''' Captures WordWrap and Text as they stand at construction; these become both the Load
        ''' fallbacks and the RestoreDefault values.
        ''' </summary>
        Sub New(ByVal _Control As TextBox)
            mv_oControl = _Control

            With _Control
                Me.mv_WordWrap = .WordWrap
                Me.mv_Text = .Text
            End With
        End Sub

        Private mv_WordWrap As Boolean = False
        Private mv_Text As String = ""
        Public Overrides Sub Load(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, TextBox)
                Try
                    ' WordWrap is stored as "-1" or "0" because Save writes CInt(True), which is
                    ' -1. CInt("-1") <> 0 gives True, and any nonzero number counts as True. A
                    ' non-numeric value throws here, so the catch also skips the Text step below.
                    If _Section.KeyExists(.Name & ".WordWrap") = True Then .WordWrap = CInt(DirectCast(_Section.Key(.Name & ".WordWrap"), Key).Value) <> 0
                    ' Text takes part only when the box held text at construction. A box that
                    ' starts empty never has its text loaded, saved or restored.
                    If String.IsNullOrEmpty(mv_Text) = False Then
                        .Text = _Section.KeyExt(.Name & ".Text", mv_Text)
                    End If
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, TextBox)
                Try
                    ' CInt of a Boolean gives -1 or 0, so the key holds "-1" or "0", which the
                    ' Load test for non-zero reads back.
                    _Section.Key(.Name & ".WordWrap") = CStr(CInt(.WordWrap))
                    If String.IsNullOrEmpty(mv_Text) = False Then
                        _Section.Key(.Name & ".Text") = .Text
                    End If
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With DirectCast(Me.mv_oControl, TextBox)
                    .WordWrap = mv_WordWrap
                    If String.IsNullOrEmpty(mv_Text) = False Then
                        .Text = mv_Text
                    End If
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_NumericUpDown
        Inherits ControlItem
        Sub New(ByVal _Control As NumericUpDown)
            mv_oControl = _Control

            With _Control
                Me._Value = .Value
                Me._Minimum = .Minimum
                Me._Maximum = .Maximum
                Me._DecimalPlaces = .DecimalPlaces
                Me._Increment = .Increment
            End With
        End Sub

        Private _Value As Decimal
        Private _Minimum As Decimal
        Private _Maximum As Decimal
        Private _DecimalPlaces As Integer
        Private _Increment As Decimal
        Public Overrides Sub Load(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, NumericUpDown)
                Try
                    ' The range properties are set before Value so that Value is applied against
                    ' the final Minimum and Maximum. If Value falls outside them, the control
                    ' throws, and the catch leaves the range settings already applied.
                    .Minimum = _Section.KeyExt(.Name & ".Minimum", _Minimum)
                    .Maximum = _Section.KeyExt(.Name & ".Maximum", _Maximum)
                    .DecimalPlaces = _Section.KeyExt(.Name & ".DecimalPlaces", _DecimalPlaces)
                    .Increment = _Section.KeyExt(.Name & ".Increment", _Increment)
                    .Value = _Section.KeyExt(.Name & ".Value", _Value)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, NumericUpDown)
                Try
                    ' Each key is written independently, so a section always receives all five
                    ' properties together.
                    _Section.Key(.Name & ".Minimum") = .Minimum
                    _Section.Key(.Name & ".Maximum") = .Maximum
                    _Section.Key(.Name & ".DecimalPlaces") = .DecimalPlaces
                    _Section.Key(.Name & ".Increment") = .Increment
                    _Section.Key(.Name & ".Value") = .Value
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With DirectCast(Me.mv_oControl, NumericUpDown)
                    ' Same order as Load: range first, Value last, so the recorded Value lies
                    ' within the recorded range it was captured with.
                    .Minimum = Me._Minimum
                    .Maximum = Me._Maximum
                    .DecimalPlaces = Me._DecimalPlaces
                    .Increment = Me._Increment
                    .Value = Me._Value
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_ComboBox
        Inherits ControlItem
        Sub New(ByVal _Control As ComboBox)
            mv_oControl = _Control

            With _Control
                Me._SelectedIndex = .SelectedIndex
                Me._Text = .Text
            End With
        End Sub

        ''' <summary>
        ''' -1 is the ComboBox value for no selection, matching an empty or unselected list at
        ''' construction.
        ''' </summary>
        Private _SelectedIndex As Integer = -1
        Private _Text As String = ""
        Public Overrides Sub Load(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, ComboBox)
                Try
                    Dim sIndex As String = _Section.KeyExt(.Name & ".ListIndex", Me._SelectedIndex.ToString)
                    ' SelectedIndex is passed ByRef as a property, so VB writes the result back
                    ' even when parsing fails. A stored "2" selects item 2, but a stored "abc"
                    ' writes 0 and selects the first item. An index beyond the list throws, and
                    ' the catch skips loading the text.
                    Integer.TryParse(sIndex, .SelectedIndex)
                    ' In DropDownList style the text follows the selected item, so only the
                    ' editable styles load stored text.
                    Select Case .DropDownStyle
                        Case ComboBoxStyle.DropDownList
                        Case ComboBoxStyle.DropDown
                            .Text = _Section.KeyExt(.Name & ".Text", _Text)
                        Case ComboBoxStyle.Simple
                            .Text = _Section.KeyExt(.Name & ".Text", _Text)
                    End Select
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, ComboBox)
                Try
                    _Section.Key(.Name & ".ListIndex") = .SelectedIndex.ToString
                    ' Text is saved for every style even though Load ignores it for DropDownList.
                    _Section.Key(.Name & ".Text") = .Text
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With DirectCast(Me.mv_oControl, ComboBox)
                    ' SelectedIndex is set before Text so that, in the editable styles, the
                    ' recorded text replaces the selected item's text.
                    .SelectedIndex = Me._SelectedIndex
                    .Text = Me._Text
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_CheckBox
        Inherits ControlItem
        Sub New(ByVal _Control As CheckBox)
            mv_oControl = _Control

            With _Control
                ' CheckState rather than Checked is kept so the Indeterminate state survives a
                ' round trip.
                Me._Checked = .CheckState
            End With
        End Sub

        Private _Checked As CheckState = CheckState.Unchecked
        Public Overrides Sub Load(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, CheckBox)
                Try
                    Dim _LoadedState As CheckState
                    ' The stored value is the enum name written by Save, such as "Indeterminate".
                    ' If parsing fails, the check state is left as it was instead of falling back
                    ' to the default.
                    If [Enum].TryParse(_Section.KeyExt(.Name & ".Checked", _Checked.ToString), _LoadedState) = True Then .CheckState = _LoadedState
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, CheckBox)
                Try
                    _Section.Key(.Name & ".Checked") = .CheckState.ToString
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With DirectCast(Me.mv_oControl, CheckBox)
                    .CheckState = Me._Checked
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_RadioButton
        Inherits ControlItem
        Sub New(ByVal _Control As RadioButton)
            mv_oControl = _Control

            With _Control
                Me._Checked = .Checked
            End With
        End Sub

        Private _Checked As Boolean = False
        Public Overrides Sub Load(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, RadioButton)
                Try
                    ' Setting Checked on a radio button with AutoCheck on also clears its siblings
                    ' in the same container. When several buttons are loaded in turn, the last one
                    ' loaded as True is the one that ends up checked.
                    .Checked = _Section.KeyExt(.Name & ".Checked", _Checked)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With DirectCast(Me.mv_oControl, RadioButton)
                Try
                    _Section.Key(.Name & ".Checked") = .Checked
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With DirectCast(Me.mv_oControl, RadioButton)
                    .Checked = Me._Checked
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_ToolTip
        Inherits ControlItem
        Sub New(ByVal _ToolTip As ToolTip)
            Me._ToolTip = _ToolTip

            ' The only default kept is AutoPopDelay, the number of milliseconds the tip stays
            ' visible.
            Me._AutoPopDelay = _ToolTip.AutoPopDelay
        End Sub

        Private _ToolTip As System.Windows.Forms.ToolTip
        Private _AutoPopDelay As Integer
        Public Overrides Sub Load(ByVal _Section As Section)
            With Me._ToolTip
                ' The key has no control-name prefix, so a section can hold the setting for only
                ' one ToolTip. The fallback is the current delay, not the constructor snapshot.
                ' None of these ToolTip methods catch exceptions.
                .AutoPopDelay = _Section.KeyExt("AutoPopDelay", .AutoPopDelay)
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With Me._ToolTip
                _Section.Key("AutoPopDelay") = .AutoPopDelay
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            With Me._ToolTip
                .AutoPopDelay = Me._AutoPopDelay
            End With
        End Sub
    End Class

    Public Class ControlItem_ToolStripMenuItem
        Inherits ControlItem
        Sub New(ByVal _ToolstripMenuItem As ToolStripMenuItem)
            Me._ToolstripMenuItem = _ToolstripMenuItem
            ' Unlike the wrappers above, this one keeps its own typed field and has no Try block,
            ' so exceptions from the section reach the caller.
            _DefaultChecked = _ToolstripMenuItem.Checked
        End Sub

        Private _ToolstripMenuItem As ToolStripMenuItem
        Private _DefaultChecked As Boolean = False
        Public Overrides Sub Load(ByVal _Section As Section)
            With Me._ToolstripMenuItem
                ' The fallback is the Checked state captured at construction, so a missing key
                ' resets the item to that state instead of leaving it as is.
                .Checked = _Section.KeyExt(.Name & ".Checked", _DefaultChecked)
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With Me._ToolstripMenuItem
                _Section.Key(.Name & ".Checked") = .Checked
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Me._ToolstripMenuItem.Checked = Me._DefaultChecked
        End Sub
    End Class


    Public Class ControlItem_ToolStripButton
        Inherits ControlItem
        Sub New(ByVal _ToolstripButton As ToolStripButton)
            Me._ToolstripButton = _ToolstripButton
            ' Same pattern as the menu item: the default is the Checked state at construction, and
            ' exceptions are not caught.
            _DefaultChecked = _ToolstripButton.Checked
        End Sub

        Private _ToolstripButton As ToolStripButton
        Private _DefaultChecked As Boolean = False
        Public Overrides Sub Load(ByVal _Section As Section)
            With Me._ToolstripButton
                .Checked = _Section.KeyExt(.Name & ".Checked", _DefaultChecked)
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With Me._ToolstripButton
                _Section.Key(.Name & ".Checked") = .Checked
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Me._ToolstripButton.Checked = Me._DefaultChecked
        End Sub
    End Class

    Public Class ControlItem_ToolStripWPComboBox
        Inherits ControlItem
        ''' <summary>
        ''' The default index is supplied by the caller rather than read from the control, since the
        ''' list may be filled after this wrapper is built. The default -1 means no selection.
        ''' </summary>
        Sub New(ByVal _ToolWPComboBox As ToolStripWPComboBox, Optional ByVal _DefaultIndex As Integer = -1)
            Me._ToolWPComboBox = _ToolWPComboBox
            Me._DefaultIndex = _DefaultIndex
        End Sub

        Private _ToolWPComboBox As ToolStripWPComboBox
        Private _DefaultIndex As Integer = -1
        Public Overrides Sub Load(ByVal _Section As Section)
            With Me._ToolWPComboBox
                Try
                    ' An index outside the current list throws, and the empty catch leaves the
                    ' previous selection in place.
                    .SelectedIndex = _Section.KeyExt(.Name & ".Index", _DefaultIndex)
                Catch : End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With Me._ToolWPComboBox
                ' Save has no Try block, so a failure while writing the section reaches the
                ' caller.
                _Section.Key(.Name & ".Index") = .SelectedIndex
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                ' Caught for the same reason as in Load: the default index may not exist in the
                ' list when it is restored.
                Me._ToolWPComboBox.SelectedIndex = Me._DefaultIndex
            Catch : End Try
        End Sub
    End Class

    Public Class ControlItem_ToolStripComboBox
        Inherits ControlItem
        ''' <summary>
        ''' Same design as the wrapper above for the standard ToolStripComboBox. It uses the
        ''' ".Index" suffix, whereas the plain ComboBox wrapper uses ".ListIndex".
        ''' </summary>
        Sub New(ByVal _ToolWPComboBox As System.Windows.Forms.ToolStripComboBox, Optional ByVal _DefaultIndex As Integer = -1)
            Me._ToolWPComboBox = _ToolWPComboBox
            Me._DefaultIndex = _DefaultIndex
        End Sub

        Private _ToolWPComboBox As System.Windows.Forms.ToolStripComboBox
        Private _DefaultIndex As Integer = -1
        Public Overrides Sub Load(ByVal _Section As Section)
            With Me._ToolWPComboBox
                Try
                    ' If the stored index is out of range, the setter throws and the selection is
                    ' left unchanged.
                    .SelectedIndex = _Section.KeyExt(.Name & ".Index", _DefaultIndex)
                Catch : End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal _Section As Section)
            With Me._ToolWPComboBox
                _Section.Key(.Name & ".Index") = .SelectedIndex
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                ' The recorded default is reapplied, and an out-of-range index is ignored.
                Me._ToolWPComboBox.SelectedIndex = Me._DefaultIndex
            Catch : End Try
        End Sub
    End Class
End Namespace
