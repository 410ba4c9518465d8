Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports INI
Imports RenraRia.Localization
Imports RenraRia.Types
Imports RenraRia.Dialog.Routinen.Controls.Cursor
Imports RenraRia.MessageBox

Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Controls"
#End Region

#Region "Members"
#End Region

#Region "Resource"

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource

        ' Get the requested language
        Dim Culture As String = My.Application.Culture.Name
        ' Check if language resources assigned to LocalizationBase object
        If _LocalizationBase IsNot Nothing Then
            ' Check if localization for selected language is available
            Dim SectionMain As INI.Section = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
            If SectionMain IsNot Nothing Then
                ' Set current culture
                _CurrentCultureName = Culture
                Return LanguageResourceBase.LoadLocalizationFromSection(SectionMain, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
            End If
        End If

        ' Default resources
        Return GetLocalResources(Culture, _CurrentCultureName)

    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"en-US", "de"}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Is the name already known?
        If _CurrentCultureName Is Nothing Then

            ' If not, then find the name.
            If My.Application.Culture.Name.StartsWith("en-US") Then
                Return "en-US"
            Else
                Return "de"
            End If

        Else
            ' The name was already known.
            Return _CurrentCultureName
        End If
    End Function

    Private Function GetCultureData(ByVal Culture As String, ByRef LabelNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        ' Return the names of the labels.
        LabelNames = [Enum].GetNames(GetType(ResourceIndex))
        ' Is the resource for the requested culture active?
        If _Resources Is Nothing Then
            ' No, then load the data from the file.
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' Return the resources for the current culture.
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    Private Function SetCultureData(ByVal Culture As String, ByVal LabelNames() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim Index As ResourceIndex
        Dim NewResources() As String = GetLocalResources(Culture, Nothing)
        For i As Integer = 0 To LabelNames.GetUpperBound(0)
            ' Convert the name to the enumeration value.
            If [Enum].TryParse(LabelNames(i), Index) Then
                ' Successful
                NewResources(Index) = Values(i)
            End If
        Next

        ' Set the new data
        _CurrentCultureName = Culture
        _Resources = NewResources

        Return True
    End Function

    Private Sub SetCurrentCultureName(ByVal Culture As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim SectionMain As INI.Section

        If _LocalizationBase IsNot Nothing Then
            ' Check if localization for selected language is available
            SectionMain = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName())
            If SectionMain IsNot Nothing Then
                ' Load resource texts from loaded localization
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(SectionMain, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
                ' Check if array successfully set
                If _Resources IsNot Nothing Then
                    ' Save the set culture name
                    _CurrentCultureName = Culture
                    ' Stop further processing
                    Return
                End If
            End If
        End If

        ' Default resources
        _Resources = GetLocalResources(Culture, _CurrentCultureName)

    End Sub
#End Region

#Region "Form event handlers"
    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        ' Check for pending data
        If _Dirty Then
            Select Case Global.RenraRia.MessageBox.Message.Show(String.Format(_Resources(1), Environment.NewLine), _Resources(0), eIcon.Question, eButton.YesNoAllCancel, eButton.None, "")
                Case eButton.Cancel
                    ' Cancel closing
                    e.Cancel = True
                    Return

                Case eButton.Yes
                    ' Save data
                    btnApply.PerformClick()

                Case eButton.OkCancel

            End Select
        End If

        ' Store the window position
        _WinProperty.Save()

        ' Don't miss!
        MyBase.OnClosing(e)

    End Sub

    Private Function GetTextbox(ControlCtrl As Control) As TextBox
        ' Loop through ALL child controls of this current control...
        For Each ctrl As Control In ControlCtrl.Controls
            ' Is this control is a text box?
            If TypeOf ctrl Is TextBox Then
                ' Yes, we've found it!
                Return DirectCast(ctrl, TextBox)
            End If
        Next
        ' If we get this far, we've not found the text box
        Return Nothing
    End Function

    Private Sub NumHeight_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles _txtRadius.Enter

        Select Case Control.MouseButtons

            Case Is <> MouseButtons.Left
                DirectCast(sender, TextBox).SelectAll()

            Case Else
                _MouseEnterFlag = True

        End Select

    End Sub

    Private Sub numHeight_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles numHeight.MouseUp

        If _MouseEnterFlag Then
            If _txtHeight.GetCharIndexFromPosition(e.Location) = 0 Then _txtHeight.SelectAll()
            _MouseEnterFlag = False
        End If

    End Sub

    Private Sub numRadius_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles numRadius.MouseUp

        If _MouseEnterFlag Then
            If _txtRadius.GetCharIndexFromPosition(e.Location) = 0 Then _txtRadius.SelectAll()
            _MouseEnterFlag = False
        End If

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        Const SectionName As String = "SaveOnExit"

        ' Set column type
        colAltitude.ValueType = GetType(Double)
        ' Set default value
        geoLatitude.Value = New Latitude()
        geoLongitude.Value = New Longitude()
        ' Get user defined escape sequences
        LoadEscapeSequences()

        ' Load window position
        Dim Prop As FileBase = AppFunctions.PropertyFile()

        ' Check if this form is in the property file
        If Prop.SectionExists(My.Application.OpenForms.Item(0).Name) Then
            ' Read the section data of the parent form
            Dim OpenFormData As Key() = Prop.Item(My.Application.OpenForms.Item(0).Name, True).KeyFind(GridKeyToggleFullRowClick, False)
            ' Data available?
            If OpenFormData.Length > 0 Then
                Try
                    ' Set property
                    grdPOIList.ToggleFullRowClick = CInt(OpenFormData(0).Value) <> 0
                Catch
                End Try
            End If
        End If

        ' Reference the POI section
        Prop.SectionAddIfNotExist(SectionName, True)
        Dim PropSection As Section = Prop.Item(SectionName, True)
        ' Read the active escape sequence name
        Dim EscapeSeqName As String = PropSection.KeyExt(ActiveEscapeKey, "")
        ' Check for valid data
        If Not String.IsNullOrEmpty(EscapeSeqName) Then
            ' Loop through escape sequence array
            For i As Integer = 0 To _EscapeSequences.Length - 1
                ' Check if active escape sequence has been found
                If _EscapeSequences(i).Name = EscapeSeqName Then
                    ' Set active escape sequence
                    _ActiveEscapeSequence = _EscapeSequences(i)
                    Exit For
                End If
            Next
        End If

        ' Checking for active escape sequence. If there is none, then set the first.
        If _ActiveEscapeSequence Is Nothing Then
            If _EscapeSequences Is Nothing OrElse _EscapeSequences.Length = 0 Then
                ' Setting default escape sequence
                ReDim _EscapeSequences(0)
                _EscapeSequences(0) = New EscapeSequence("", ResEscapeSeqDescription, 65001, "")
            End If
            ' Set active escape sequence
            _ActiveEscapeSequence = _EscapeSequences(0)
            PropSection.Key(ActiveEscapeKey) = _ActiveEscapeSequence.Name
        End If
        PropSection = Nothing

        ' Set tooltip
        colPriority.ToolTipText = String.Format(_Resources(2), Environment.NewLine)
        ' Set column type
        colPriority.ValueType = GetType(Integer)

        ' Set status bar color
        RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(StatusStrip, Color.White)

        ' Create or read POI properties
        CreateReadPOIProperty()

        ' Don't miss!
        MyBase.OnLoad(e)

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Without this, there will be a memory leak... really!!!
        _txtRadius = Nothing
        _txtHeight = Nothing
        ' Refer to Numeric File ID menu item
        Dim MenuItem As ToolStripMenuItem = DirectCast(grdContextMenu.Items("FileIDNum"), ToolStripMenuItem)
        For i As Integer = MenuItem.DropDownItems.Count - 1 To 2 Step -1
            Dim subItem As ToolStripMenuItem = DirectCast(MenuItem.DropDownItems(i), ToolStripMenuItem)
            While subItem.DropDownItems.Count > 0
                Dim subItemNum As ToolStripMenuItem = DirectCast(subItem.DropDownItems(0), ToolStripMenuItem)
                ' Detach... important
                subItem.DropDownItems.RemoveAt(0)
                ' Now we can remove it entirely
                subItemNum.Dispose()
            End While
            subItem = Nothing
            ' Detach... important
            MenuItem.DropDownItems.RemoveAt(i)
        Next
        ' Don't miss!
        MyBase.OnFormClosed(e)

    End Sub

    Private Sub POIFileNumMenuItem_Click(sender As Object, ByVal e As System.EventArgs)
        Dim MenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        ' Check for number
        If IsNumeric(MenuItem.Name) Then

            ' Get selected item number
            Dim Priority As Integer = CInt(MenuItem.Name)

            Try
                ' Put changes on hold
                grdPOIList.SuspendLayout()
                ' Loop tru all column collections and look for selected items
                For Each GridRow As DataGridViewRow In grdPOIList.SelectedRows
                    ' Changing the value
                    GridRow.Cells.Item(5).Value = Priority
                Next
            Finally
                ' Continue updating the control display
                grdPOIList.ResumeLayout()
            End Try

        End If

        MenuItem = Nothing

    End Sub

    Private Sub CreateReadPOIProperty()
        ' Creating/loading the poi.ini file necessary in the document path
        Dim IniFile As String = AppFunctions.DocumentPath() & Path.DirectorySeparatorChar & "Garmin\POI\poi.ini"

        If Not Directory.Exists(Path.GetDirectoryName(IniFile)) Then
            Try
                ' Create necessary folder structure
                Directory.CreateDirectory(Path.GetDirectoryName(IniFile))
            Catch ex As Exception
                ' Here we can create an error output to the user about the unsuccessful operation
                Message.Show(String.Format(_Resources(4), Environment.NewLine, Path.GetDirectoryName(IniFile), ex.Message), _Resources(3), eIcon.Error, eButton.Ok, eButton.None, "")
                ' Critical error, we leave for cleanup
                Return
            End Try
        End If

        ' Check if this file already exists
        If Not System.IO.File.Exists(IniFile) Then

            ' Create the necessary ini file on
            Dim iFile As New FileBase()
            ' Creating the file structure
            iFile.Create(IniFile)

            ' Finising work
            iFile = Nothing

            ' Check that it exists and is empty
            iFile = New FileBase(IniFile)

            ' Set default icon items
            iFile.SectionAddIfNotExist("Empty", True)
            With iFile.Item("Empty", True)
                .Key("GeneralName") = _Resources(5)
                .Key("0") = _Resources(6)
                .Key("5") = _Resources(7)
                .Key("4") = _Resources(8)
                .Key("3") = _Resources(9)
                .Key("0.5") = _Resources(10)
                .Key("0.4") = _Resources(11)
                .Key("1.5") = _Resources(12)
                .Key("6.5") = _Resources(13)
                .Key("6.4") = _Resources(14)
                .Key("7.5") = _Resources(15)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Airfields", True)
            With iFile.Item("Airfields", True)
                .Key("GeneralName") = _Resources(16)
                .Key("4.5") = _Resources(17)
                .Key("4.4") = _Resources(18)
                .Key("4.3") = _Resources(19)
                .Key("4.2") = _Resources(20)
                .Key("4.7") = _Resources(21)
                .Key("4.6") = _Resources(22)
                .Key("4.9") = _Resources(23)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Anchor", True)
            With iFile.Item("Anchor", True)
                .Key("GeneralName") = _Resources(24)
                .Key("5.4") = _Resources(25)
                .Key("5.3") = _Resources(26)
                .Key("5.2") = _Resources(27)
                .Key("5.7") = _Resources(28)
                .Key("5.6") = _Resources(29)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Berthing", True)
            With iFile.Item("Berthing", True)
                .Key("GeneralName") = _Resources(30)
                .Key(":4.5") = _Resources(31)
                .Key(":4.4") = _Resources(32)
                .Key(":4.3") = _Resources(33)
                .Key(":4.8") = _Resources(34)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Boat Ramp", True)
            With iFile.Item("Boat Ramp", True)
                .Key("GeneralName") = _Resources(35)
                .Key(";5.4") = _Resources(36)
                .Key(";5.3") = _Resources(37)
                .Key(";5.6") = _Resources(38)
                .Key(";5.9") = _Resources(39)
                .Key(";5.8") = _Resources(40)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Buoys", True)
            With iFile.Item("Buoys", True)
                .Key("GeneralName") = _Resources(41)
                .Key("6.2-Abandoned") = _Resources(42)
                .Key("6.7-Abandoned") = _Resources(43)
                .Key("5.2-Abandoned") = _Resources(44)
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Caution Area", True)
            With iFile.Item("Caution Area", True)
                .Key("GeneralName") = _Resources(45)
                .Key("") = "5.3-Rectangle"
            End With

            ' Set default icon items
            iFile.SectionAddIfNotExist("Living Quarters", True)
            With iFile.Item("Living Quarters", True)
                .Key("GeneralName") = _Resources(46)
                .Key("") = "4.4-Rectangle"
            End With

            ' Save changes
            iFile.Save(False)

            Return
        End If

        ' If it already exists, then we read it
        Dim INIFileHandle As New FileBase(IniFile)
        ' Read all ini sections
        Dim sectionList As Section() = DirectCast(INIFileHandle.Sections(VariantType.Array Or VariantType.Object), Section())
        ' Reference the Numeric File ID menu item
        Dim ContextMenuItem As ToolStripMenuItem = DirectCast(grdContextMenu.Items("FileIDNum"), ToolStripMenuItem)

        Try
            ' Suspend the combobox update while loading the information to avoid unnecessary screen updates
            cmbPriority.BeginUpdate()

            ' Loop through all poi.ini sections
            For i As Integer = 1 To sectionList.GetUpperBound(0)

                ' Get section
                Dim CurrentSection As Section = sectionList(i)
                ' Assign general name
                Dim GeneralName As String = CurrentSection.KeyExt("GeneralName", CurrentSection.Name)
                ' Get IconSym value
                Dim IconSym As String = CurrentSection.KeyExt("IconSym", "")
                If Not String.IsNullOrEmpty(IconSym) AndAlso IsNumeric(IconSym) Then

                    ' Assign General name
                    GeneralName = IconSym & " - " & GeneralName
                    ' Adds tha value and description to the combobox
                    cmbPriority.Items.Add(New ComboboxItem With {.Text = GeneralName, .Value = CInt(IconSym)})

                End If

                ' Adds tha value and description to the contextmenu
                Dim NewMenuItem As New ToolStripMenuItem() With {.Name = IconSym, .Text = GeneralName}
                Dim index As Integer = ContextMenuItem.DropDownItems.Add(NewMenuItem)
                Dim menuItemSub As ToolStripMenuItem = DirectCast(ContextMenuItem.DropDownItems(index), ToolStripMenuItem)
                AddHandler menuItemSub.Click, AddressOf POIFileNumMenuItem_Click

                ' Use list object to allow range changes
                With menuItemSub.DropDownItems

                    ' Loop through all section items containing the icon ID as the key and add only
                    ' the ones that are a number to the list as they represent the icon sub selection.
                    For Each SectionKey As Key In CurrentSection.Keys()

                        ' Increment Key.Name tests to make sure it's a number
                        If IsNumeric(SectionKey.Name) Then

                            ' Assign a menu item to the menu and set the number as the key name (for later retrieval)
                            NewMenuItem = New ToolStripMenuItem() With {.Name = SectionKey.Name, .Text = SectionKey.Name & " - " & CStr(SectionKey.Value)}

                            ' Adding the sub value of Filename for.ini        
                            Dim item As ToolStripMenuItem = NewMenuItem

                            ' Adds tha value and description to the combobox
                            cmbPriority.Items.Add(New ComboboxItem With {.Text = item.Text, .Value = CInt(item.Name)})

                            ' Create a handler for the click event when the user selects a menu item of this icon
                            AddHandler item.Click, AddressOf POIFileNumMenuItem_Click
                            .Add(item)

                        End If
                    Next
                End With
            Next
        Finally
            ' Resume the ComboBox update
            cmbPriority.EndUpdate()
        End Try

    End Sub
#End Region

#Region "Load data"

    Protected Overrides Sub OnShown(e As EventArgs)
        Dim MySelf As POI = Me

        MySelf.StartDelayedLoad()

        MyBase.OnShown(e)
    End Sub

    Private Sub StartDelayedLoad()
        ' New wait cursor
        Dim WaitCursor As New WaitCursor(Me)
        ' Set wait cursor
        WaitCursor.On()
        Threading.Thread.Sleep(100)
        Invoke(New Action(AddressOf DelayLoad))
    End Sub

    Private Sub DelayLoad()
        ' Get the property file
        Dim Prop As FileBase = AppFunctions.PropertyFile()

        ' Get main info section
        If Prop.SectionExists("SaveOnExit") Then
            ' Read the section data
            Dim SecData As Section = Prop.Item("SaveOnExit", True)
            ' read absolute filename
            Dim AbsoluteFilename As String = SecData.KeyExt("", "")
            LoadPOIFromFile(AbsoluteFilename)
        End If
    End Sub

#End Region

End Class
