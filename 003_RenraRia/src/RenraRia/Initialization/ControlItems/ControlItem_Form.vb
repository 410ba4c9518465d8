' Three ControlItem subclasses that copy settings between INI sections and the objects they wrap.
' The form item handles a Form's location, size and window state, while the other two pass Load,
' Save and RestoreDefault straight to a renderer's properties object or an Initable object and
' discard any exception those calls raise. The form item records the form's size and window state
' at construction so RestoreDefault can return to them. Save writes the window state before
' switching the form to Normal, so the stored location and size are the normal bounds rather than
' the maximized or minimized ones.
Imports RenraRia.Initialization
Imports RenraRia.Initialization.ControlItems

Namespace RenraRia.Initialization.ControlItems
    Public Class ControlItem_Form
        Inherits ControlItem

        Protected mv_oForm As Form
        ''' <summary>
        ''' Window state captured when the item is built; RestoreDefault compares against it and
        ''' reapplies it.
        ''' </summary>
        Protected mv_WindowState As FormWindowState

        Public Overrides ReadOnly Property Control As Control
            Get
                Return mv_oForm
            End Get
        End Property

        Public Sub New(ByVal form As Form)
            mv_oForm = form
            ' Starting size kept so RestoreDefault can put it back.
            mv_SrcSize = form.Size
            mv_WindowState = form.WindowState
        End Sub

        Public Overrides Sub Load(ByVal section As INI.Section)
            If section.KeyExists("Location") Then
                With CType(section.Key("Location"), INI.Key)
                    ' Appending ";" guarantees the split yields at least two elements, so a(1)
                    ' always exists; for example "120" becomes {"120", ""}, the empty Y part is
                    ' not numeric, and the current Y is kept.
                    Dim a As String() = (.Value & ";").Split(";")
                    Dim iX As Integer
                    If IsNumeric(a(0)) Then
                        iX = CInt(a(0))
                    Else
                        iX = mv_oForm.Location.X
                    End If
                    Dim iY As Integer
                    If IsNumeric(a(1)) Then
                        iY = CInt(a(1))
                    Else
                        iY = mv_oForm.Location.Y
                    End If
                    mv_oForm.Location = New Point(iX, iY)
                End With
            Else
                ' With no stored location, Windows chooses where the form first appears.
                mv_oForm.StartPosition = FormStartPosition.WindowsDefaultLocation
            End If
            ' A stored size is applied only to resizable borders; fixed forms keep their designed
            ' size.
            If mv_oForm.FormBorderStyle = FormBorderStyle.Sizable OrElse mv_oForm.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                If section.KeyExists("Size") Then
                    ' Same trailing ";" as for Location; a non-numeric part keeps the current
                    ' value, so "800;x" gives width 800 with the existing height.
                    Dim a As String() = (CType(section.Key("Size"), INI.Key).Value & ";").Split(";")
                    Dim iW As Integer
                    If IsNumeric(a(0)) Then
                        iW = CInt(a(0))
                    Else
                        iW = mv_oForm.Size.Width
                    End If
                    Dim iH As Integer
                    If IsNumeric(a(1)) Then
                        iH = CInt(a(1))
                    Else
                        iH = mv_oForm.Size.Height
                    End If
                    mv_oForm.Size = New Size(iW, iH)
                End If
            End If

            ' The value is the enum's integer as written by Save; it is logged before and after
            ' being applied.
            If section.KeyExists("WindowState") Then
                AppFunctions.ProtokollAppendText("" & mv_oForm.Name)
                AppFunctions.ProtokollAppendText(CType(CInt(CType(section.Key("WindowState"), INI.Key).Value), FormWindowState).ToString)
                mv_oForm.WindowState = CType(CInt(CType(section.Key("WindowState"), INI.Key).Value), FormWindowState)
                AppFunctions.ProtokollAppendText(mv_oForm.WindowState.ToString)
            End If
        End Sub

        Public Overrides Sub Save(ByVal section As INI.Section)
            ' Read first, because the next steps switch the form to Normal.
            Dim fwsWindowState As FormWindowState = mv_oForm.WindowState
            section.Key("WindowState") = CStr(CInt(fwsWindowState))
            ' In Normal state Location and Size report the restored bounds; the form stays Normal
            ' after saving.
            mv_oForm.WindowState = FormWindowState.Normal
            section.Key("Location") = mv_oForm.Location.X & ";" & mv_oForm.Location.Y
            With mv_oForm.Size
                section.Key("Size") = .Width & ";" & .Height
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            ' State and start position are reset only when the state differs from the captured
            ' one, while the size is restored in every case.
            Select Case mv_oForm.WindowState
                Case Is <> mv_WindowState
                    mv_oForm.WindowState = mv_WindowState
                    mv_oForm.StartPosition = FormStartPosition.WindowsDefaultLocation
            End Select
            mv_oForm.Size = mv_SrcSize
        End Sub

    End Class

    ''' <summary>
    ''' Adapter that hands INI sections to a ToolStripRenderer.RenderProperties object, catching and
    ''' ignoring any exception it throws.
    ''' </summary>
    Public Class ControlItem_ToolStripRenderer
        Inherits ControlItem
        Private _ToolStripRenderer As ToolStripRenderer.RenderProperties

        Public Sub New(renderer As ToolStripRenderer.RenderProperties)
            _ToolStripRenderer = renderer
        End Sub

        Public Overrides Sub Load(ByVal section As INI.Section)
            With _ToolStripRenderer
                Try
                    .LoadProperties(section)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(section As INI.Section)
            With _ToolStripRenderer
                Try
                    .SaveProperties(section)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With _ToolStripRenderer
                    .ResetProperties()
                End With
            Catch ex As Exception

            End Try
        End Sub
    End Class

    Public Class ControlItem_Initable
        Inherits ControlItem
        Private _InitableClass As Initable

        ''' <summary>
        ''' Returns the wrapped object as a Control when it is one, otherwise Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property Control As Control
            Get
                If TypeOf _InitableClass Is Control Then
                    Return CType(CObj(_InitableClass), Control)
                End If
                Return Nothing
            End Get
        End Property

        Public Sub New(initableClass As Initable)
            _InitableClass = initableClass
            ' Defaults are set as soon as the object is wrapped, before any Load call.
            initableClass.InitDefaults()
        End Sub

        Public Overrides Sub Load(section As INI.Section)
            With _InitableClass
                Try
                    .LoadProperties(section)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub Save(section As INI.Section)
            With _InitableClass
                Try
                    .SaveProperties(section)
                Catch ex As Exception

                End Try
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            Try
                With _InitableClass
                    .ResetProperties()
                End With
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Reads and writes go straight to the wrapped object's own DoInit flag.
        ''' </summary>
        Public Overrides Property DoInit As Boolean
            Get
                Return _InitableClass.DoInit
            End Get
            Set(value As Boolean)
                _InitableClass.DoInit = value
            End Set
        End Property

    End Class
End Namespace
