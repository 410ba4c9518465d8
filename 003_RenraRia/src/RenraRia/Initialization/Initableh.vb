' Persists the layout and settings of a form's controls in one section of an INI file. InitClasses
' keeps a list of ControlItem wrappers built by the Add overloads. Load and Save walk that list in
' registration order, passing every item the same section, and Restore puts each item back to its
' defaults. Reset empties the section and blocks Save until InitialAfterReset restores the
' defaults and writes them. MyToolStripManager names the panels of registered tool strip
' containers with "container/panel" paths, finds panels by such a path, moves tool strips into
' them, and suspends their layout while InitClasses restores.
Imports System.Windows.Forms

Namespace RenraRia.Initialization

Public Class InitClasses

    Private mv_oINI As INI.FileBase = Nothing
    Private mv_oSection As INI.Section = Nothing
    Private mv_oForm As Windows.Forms.Form = Nothing
    Private mv_oControls As New List(Of ControlItems.ControlItem)
    ''' <summary>
    ''' This is True between Reset and InitialAfterReset; while it is set, Save does nothing, so the
    ''' emptied section is not refilled from the current layout.
    ''' </summary>
    Private mv_Reset As Boolean = False
    Private mv_ToolStripManager As MyToolStripManager = Nothing

    Public Sub New(form As Windows.Forms.Form, iniFile As INI.FileBase, Optional sectionName As String = "", Optional toolStripManager As MyToolStripManager = Nothing)

        ' An empty section name falls back to the form's name, so each form gets its own section
        ' by default.
        If String.IsNullOrEmpty(sectionName) = True Then sectionName = form.Name
        If iniFile IsNot Nothing Then
            mv_oINI = iniFile
            ' The section is created if missing. The form itself is registered as an item only
            ' when a file is given; otherwise items work against a new section of the given name
            ' that is not taken from any file.
            If mv_oINI.SectionExists(sectionName) = False Then mv_oINI.SectionAdd(sectionName, True)
            mv_oSection = mv_oINI.Item(sectionName, True)
            Add(form)
        Else
            mv_oSection = New INI.Section() With {.Name = sectionName}
        End If

        mv_oForm = form
        mv_ToolStripManager = toolStripManager

    End Sub

    Public Sub Load()
        Try
            ' Every item gets DoInit before any of them loads, and the Finally clears it even when
            ' a load throws.
            For x As Integer = 0 To mv_oControls.Count - 1
                mv_oControls(x).DoInit = True
            Next
            For x As Integer = 0 To mv_oControls.Count - 1
                mv_oControls(x).Load(mv_oSection)
            Next
        Finally
            For x As Integer = 0 To mv_oControls.Count - 1
                mv_oControls(x).DoInit = False
            Next
        End Try
    End Sub

    Public Sub Load(control As Windows.Forms.Control)

        ' Matching is by reference, so each item wrapping this exact control is reloaded and the
        ' others are left alone.
        For x As Integer = 0 To mv_oControls.Count - 1
            With mv_oControls(x)
                If (.Control IsNot control) = True Then
                    Continue For
                End If
                .DoInit = True
                .Load(mv_oSection)
                .DoInit = False
            End With
        Next

    End Sub

    ''' <summary>
    ''' The item need not be in the list; it is loaded from this instance's section.
    ''' </summary>
    Public Sub Load(item As ControlItems.ControlItem)

        With item
            .DoInit = True
            .Load(mv_oSection)
            .DoInit = False
        End With

    End Sub

    Public Sub Save()
        If mv_Reset = True Then Exit Sub

        For x As Integer = 0 To mv_oControls.Count - 1
            mv_oControls(x).Save(mv_oSection)
        Next
        ' Items only write keys into the section; the file is written once, after all of them.
        mv_oINI.Save(False)
    End Sub

    Public Sub Reset()
        Dim mySection As String = mv_oSection.Name
        ' The section's keys are cleared and the file is written at once, so the stored settings
        ' are gone even if InitialAfterReset is never called.
        mv_oSection.Clear()
        mv_oINI.Save(False)
        mv_Reset = True
    End Sub

    Public Sub InitialAfterReset()
        If mv_Reset = False Then Exit Sub
        ' The flag is cleared before Save, which would otherwise exit at once; the defaults
        ' applied by Restore are then written to the emptied section.
        mv_Reset = False
        Restore()
        Save()
    End Sub

    Public Sub Restore()
        Try
            ' The form and the tool strip containers are suspended first and resumed last in the
            ' outer Finally, in reverse order.
            mv_oForm.SuspendLayout()
            If mv_ToolStripManager Is Nothing = False Then mv_ToolStripManager.SuspendLayout()
            ' The whole restore pass runs twice, with y set to 0 and then 1.
            For y As Integer = 0 To +1
                Try
                    ' Every item is prepared before any is restored, so all their layouts are
                    ' suspended while the defaults are applied.
                    For Each d In mv_oControls
                        d.DoInit = True
                        d.BeforeRestoreDefault()
                    Next
                    For Each d In mv_oControls
                        d.RestoreDefault()
                    Next
                Finally
                    For Each d In mv_oControls
                        ' Errors are swallowed per item, so one failing item does not keep the
                        ' remaining items from resuming layout and clearing DoInit.
                        Try
                            d.AfterRestoreDefault()
                            d.DoInit = False
                        Catch ex As Exception
                        End Try
                    Next
                End Try
            Next
        Finally
            ' Each item lays out again before the containers and the form resume.
            For Each d In mv_oControls
                Try
                    d.PerformLayout()
                Catch ex As Exception
                End Try
            Next
            If mv_ToolStripManager Is Nothing = False Then mv_ToolStripManager.ResumeLayout()
            mv_oForm.ResumeLayout()
        End Try
    End Sub

    Private Sub Add(form As Windows.Forms.Form)

        If form Is Nothing Then Exit Sub
        ' The constructor calls this before any public Add can run, so the form is the first item
        ' and is loaded and saved before any other.
        mv_oControls.Add(New ControlItems.ControlItem_Form(form))

    End Sub

    ''' <summary>
    ''' Each Add overload wraps its argument in the matching item type, appends it and returns it as
    ''' the last list element, or returns Nothing for a null argument. The compiler picks the most
    ''' specific overload, so a ListView gets the column item while a plain Control gets the base
    ''' item.
    ''' </summary>
    Public Function Add(view As Windows.Forms.ListView) As ControlItems.ControlItem

        If view Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ListView(view))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(control As System.Windows.Forms.Control) As ControlItems.ControlItem

        If control Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem(control))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(strip As ToolStrip) As ControlItems.ControlItem

        If strip Is Nothing = True Then Return Nothing

        ' The tool strip item receives the manager given to the constructor, which may be Nothing.
        mv_oControls.Add(New ControlItems.ControlItem_ToolStrip(strip, mv_ToolStripManager))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(textBox As TextBox) As ControlItems.ControlItem

        If textBox Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_TextBox(textBox))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(comboBox As ComboBox) As ControlItems.ControlItem

        If comboBox Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ComboBox(comboBox))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(checkBox As CheckBox) As ControlItems.ControlItem

        If checkBox Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_CheckBox(checkBox))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(properties As ToolStripRenderer.RenderProperties) As ControlItems.ControlItem

        If properties Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolStripRenderer(properties))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(Of T As Initable)(target As T) As ControlItems.ControlItem

        If target Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_Initable(target))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(tip As ToolTip) As ControlItems.ControlItem

        If tip Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolTip(tip))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(menuItem As ToolStripMenuItem) As ControlItems.ControlItem

        If menuItem Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolStripMenuItem(menuItem))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(button As ToolStripButton) As ControlItems.ControlItem

        If button Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolStripButton(button))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(comboBox As ToolStripWPComboBox, Optional width As Integer = -1) As ControlItems.ControlItem

        If comboBox Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolStripWPComboBox(comboBox, width))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(comboBox As ToolStripComboBox, Optional width As Integer = -1) As ControlItems.ControlItem

        If comboBox Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_ToolStripComboBox(comboBox, width))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(radioButton As RadioButton, Optional flag As Boolean = False) As ControlItems.ControlItem

        If radioButton Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_RadioButton(radioButton))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public Function Add(upDown As NumericUpDown) As ControlItems.ControlItem

        If upDown Is Nothing = True Then Return Nothing
        mv_oControls.Add(New ControlItems.ControlItem_NumericUpDown(upDown))
        Return mv_oControls(mv_oControls.Count - 1)

    End Function

    Public ReadOnly Property PropertyFile As INI.FileBase
        Get
            Return mv_oINI
        End Get
    End Property

    Public ReadOnly Property PropertySection As INI.Section
        Get
            Return mv_oSection
        End Get
    End Property

    Public ReadOnly Property IsReseted As Boolean
        Get
            Return mv_Reset
        End Get
    End Property

End Class

Public Class MyToolStripManager

    Protected mv_ToolStripContainer As New System.Collections.Generic.List(Of ToolStripContainer)

    ''' <summary>
    ''' Names the container's panels "container/panel": the path by which FindToolStripPanel finds them again.
    ''' </summary>
    Public Sub RegisterContainer(container As ToolStripContainer)

        ' For a container named "tsc", the panels become "tsc/TopPanel", "tsc/BottomPanel",
        ' "tsc/LeftPanel" and "tsc/RightPanel".
        With container
            With .TopToolStripPanel
                .Name = container.Name & "/TopPanel"
            End With
            With .BottomToolStripPanel
                .Name = container.Name & "/BottomPanel"
            End With
            With .LeftToolStripPanel
                .Name = container.Name & "/LeftPanel"
            End With
            With .RightToolStripPanel
                .Name = container.Name & "/RightPanel"
            End With
            If .ContentPanel.Name = container.Name & "_ContentPanel" = True Then
            End If
            mv_ToolStripContainer.Add(container)
        End With

    End Sub

    Public Function FindToolStripContainer(name As String) As ToolStripContainer

        For x As Integer = 0 To mv_ToolStripContainer.Count - 1
            ' Names are compared case-insensitively; the first registered container with that name
            ' is returned, or Nothing if none matches.
            If StrComp(name, mv_ToolStripContainer(x).Name, vbTextCompare) = 0 Then Return mv_ToolStripContainer(x)
        Next
        Return Nothing

    End Function

    Public Function FindToolStripPanel(path As String) As ToolStripPanel

        ' The loop body returns on every path, so it runs at most once; a Nothing path returns
        ' Nothing at once.
        While path IsNot Nothing
            Dim sSplit() As String = Split(path, "/")
            Dim nCount As Integer = sSplit.Length
            ' A path without "/" cannot name a panel.
            If nCount < 2 Then Return Nothing

            For x As Integer = 0 To mv_ToolStripContainer.Count - 1
                With mv_ToolStripContainer(x)
                    ' The container part is compared case-sensitively, while the panel names below
                    ' are compared case-insensitively against the whole path.
                    If .Name <> sSplit(0) Then Continue For
                    Dim y As Boolean = True
                    If y = (StrComp(.RightToolStripPanel.Name, path, vbTextCompare) = 0) Then Return .RightToolStripPanel
                    If y = (StrComp(.BottomToolStripPanel.Name, path, vbTextCompare) = 0) Then Return .BottomToolStripPanel
                    If y = (StrComp(.LeftToolStripPanel.Name, path, vbTextCompare) = 0) Then Return .LeftToolStripPanel
                    ' Any other second part falls back to the top panel: "tsc/LeftPanel" gives the
                    ' left panel, and "tsc/Other" gives the top one.
                    Return .TopToolStripPanel
                End With
            Next
            Return Nothing
        End While
        Return Nothing

    End Function

    Public Function InsertToolStrip(path As String, strip As ToolStrip, location As Point) As Boolean
        With Me
            ' The path is resolved through FindToolStripPanel and the work is handed to the shared
            ' overload.
            Return .InsertToolStrip(.FindToolStripPanel(path), strip, location)
        End With
    End Function

    Public Shared Function InsertToolStrip(panel As ToolStripPanel, strip As ToolStrip, location As Point) As Boolean

        With panel
            Try
                .SuspendLayout()
                .BeginInit()

                ' The strip is taken off its current parent first, so it is no longer a child of
                ' its old parent when it is joined.
                If strip.Parent Is Nothing = False Then strip.Parent.Controls.Remove(strip)
                strip.Location = location

                .EndInit()
                ' Init is ended and restarted between detaching the strip and joining it, so the
                ' two steps run in separate init blocks.
                .BeginInit()

                .Join(strip, location.X, location.Y)
            Finally
                .EndInit()
                .ResumeLayout()
            End Try
        End With
        Return True

    End Function

    ''' <summary>
    ''' This applies to every registered container; InitClasses.Restore pairs it with ResumeLayout.
    ''' </summary>
    Public Sub SuspendLayout()
        For Each d In mv_ToolStripContainer
            d.SuspendLayout()
        Next
    End Sub

    Public Sub ResumeLayout()
        For Each d In mv_ToolStripContainer
            d.ResumeLayout()
        Next
    End Sub


End Class

End Namespace
