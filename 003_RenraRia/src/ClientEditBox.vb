Imports System.ComponentModel

Public Class ClientEditBox
    Inherits Control
    Implements RenraRia.Localization.ILocalizationResource

#Region " Localization "

    Public Enum ResourceIndex
        Cut
        Copy
        Paste
        Delete
        SelectAll
    End Enum

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared ReadOnly _ResourceClassName As String = ""
    Private Shared _Resources() As String = LoadResource()
    Private Shared _CurrentCultureName As String

    ' Returns a list of strings for the passed parameter.
    Public Shared Function GetLocalResources(Name As String, ByRef NewCultureName As String) As String()
        Select Case Strings.Left(Name, 2)
            Case "de"
                Dim Resources(4) As String

                NewCultureName = "de"
                Return Resources
            Case Else   ' English or not valid language identifier (en-US).
                Dim Resources(4) As String

                Resources(0) = "&Cut"
                Resources(1) = "Co&py"
                Resources(2) = "&Paste"
                Resources(3) = "De&lete"
                Resources(4) = "Select &All"

                NewCultureName = "en-US"
                Return Resources
        End Select
    End Function

    ' Load the resources from the localization data source.
    Private Shared Function LoadResource() As String()
        ' Get reference to the LanguageResource object for the localization data source.
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource

        Dim Lang As String = My.Application.Culture.Name
        If _LocalizationBase Is Nothing Then
            Return GetLocalResources(Lang, _CurrentCultureName)
        End If
        Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(Lang, _ResourceClassName)
        If Section Is Nothing Then
            Return GetLocalResources(Lang, _CurrentCultureName)
        End If
        _CurrentCultureName = Lang
        Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Lang, Nothing))
    End Function

    ' This returns the list of resource names.
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ' Returns the unique name of the resource class for this control for saving to the localization data source.
    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ' Gets the list of local languages that have been created for the control.
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    ' Gets the name of the current culture language set for Resources.
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            Return If(My.Application.Culture.Name.StartsWith("de"), "de", "")
        End If
        Return _CurrentCultureName
    End Function

    ' Gets the resources for the specified culture for populating the array for saving. The array is initialised by this call with the resource keys.
    ' The routine returns True if the culture is a local language.
    Private Function GetCultureData(CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim CN As String = GetCurrentCultureName()
            Dim NewCN As String = Nothing
            Values = GetLocalResources(CN, NewCN)
        Else
            Values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ' Sets the resources after loading from a data source.
    Private Function SetCultureData(CultureName As String, Names() As String, Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim Keys() As String = [Enum].GetNames(GetType(ResourceIndex)), Index As ResourceIndex
        Dim lData() As String = GetLocalResources(CultureName, Nothing)

        For t As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(t), Index) Then
                lData(Index) = Values(t)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = lData
        Return True
    End Function

    ' Sets the current culture language set for Resources.
    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase Is Nothing Then
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            Return
        End If

        Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
        If Section IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

#Region " Public Properties, Methods and Events "

    Public Event ModifiedChanged As EventHandler        ' Raised when the Modified property value changes. 
    Public Event ReadOnlyChanged As EventHandler        ' Raised when the ReadOnly property value changes. 
    Public Shadows Event TextChanged As EventHandler    ' Occurs when the value of the Text property changes.
    Public Event TabLeave As EventHandler               ' Raised when Tab (or Shift+Tab) is pressed.

    Private WithEvents _TextEdit As New Edit
    Private WithEvents _ContextMenu As New ContextMenuStrip

    ' Create the edit box and make it continuously redrawn.
    Public Sub New()
        MyBase.New()
        _TextEdit.Control = Me

        BackColor = Color.White
        Cursor = Cursors.IBeam
        SetStyle(ControlStyles.Selectable, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        UpdateStyles()
    End Sub

    ' Create the edit box for the action control, make it continuously redrawn, and set up its context menu.
    Public Sub New(actionControl As Control)
        MyBase.New()
        _TextEdit.PaintControl = Me
        _TextEdit.ActionControl = actionControl

        BackColor = Color.White
        Cursor = Cursors.IBeam
        SetStyle(ControlStyles.Selectable, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        UpdateStyles()

        ' Set up the ContextMenuStrip
        _ContextMenu.Items.Add(New ToolStripMenuItem With {.Name = "Cut", .Text = _Resources(ResourceIndex.Cut)})
        _ContextMenu.Items.Add(New ToolStripMenuItem With {.Name = "Copy", .Text = _Resources(ResourceIndex.Copy)})
        _ContextMenu.Items.Add(New ToolStripMenuItem With {.Name = "Paste", .Text = _Resources(ResourceIndex.Paste)})
        _ContextMenu.Items.Add(New ToolStripMenuItem With {.Name = "Delete", .Text = _Resources(ResourceIndex.Delete)})
        _ContextMenu.Items.Add(New ToolStripSeparator())
        _ContextMenu.Items.Add(New ToolStripMenuItem With {.Name = "SelectAll", .Text = _Resources(ResourceIndex.SelectAll)})
        ContextMenuStrip = _ContextMenu
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ContextMenuStrip = Nothing
                _ContextMenu.Dispose()
                _TextEdit.Dispose()
                disposedValue = True
                MyBase.Dispose(disposing)
            End If
        End If
    End Sub

    ' Get whether focus is allowed on this control.
    Protected ReadOnly Property CanFocus As Boolean
        Get
            Return True
        End Get
    End Property

    ' Override to pass focus to the TextBox.
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        Dim R As Boolean = Focus()

        MyBase.OnMouseDown(e)
    End Sub

    ' Override this to control whether a key is passed to KeyDown and KeyPress events or not.
    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Right, Keys.Left ' Tell WinForms the left and right arrow keys are input keys, otherwise the control will not get them.
                Return True
            Case Keys.A To Keys.Z, Keys.D1 To Keys.D9, Keys.D0, Keys.NumPad0 To Keys.NumPad9 ' Tell WinForms these are input keys, the 4 Ctrl keys pass on Ctrl combinations also.
                Return True
            Case Keys.Shift + Keys.Right, Keys.Shift + Keys.Left, Keys.Shift + Keys.Home, Keys.Shift + Keys.End ' Tell WinForms these are input keys, that the control doesn't automatically process
                Return True
            Case Keys.Escape, Keys.Control + Keys.Enter, Keys.Enter, Keys.Tab ' Tell WinForms we don't want these keys, we want to process them ourselves.
                Return False
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    ' Called when this control is the active control on the form and the focus is entering.
    Protected Overrides Sub OnEnter(e As EventArgs)
        Dim R As Boolean = Focus()

        MyBase.OnEnter(e)
    End Sub

    ' Called when the size of the control changes.
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        _TextEdit.ClientRectangleCalculateFromControl()
        ' Set the height of the control to fit the TextBox. Cannot set it to less.
        If Height < _TextEdit.ClientRectangle.Height Then Height = _TextEdit.ClientRectangle.Height
        _TextEdit.ClientRectangleCalculateFromControl()
        MyBase.OnSizeChanged(e)
    End Sub

    ' Called when the ForeColor changes.
    Protected Overrides Sub OnForeColorChanged(e As EventArgs)
        _TextEdit.ForeColor = ForeColor
        _TextEdit.Refresh()

        MyBase.OnForeColorChanged(e)
    End Sub

    Private _BackColor As Color = BackColor, _Intern As Boolean = False
    ' Occurs when the background color of this control changes.
    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        Try
            ' Only remember the colour when it was not changed internally by OnEnabledChanged.
            If Not _Intern Then _BackColor = BackColor
        Finally
            MyBase.OnBackColorChanged(e)
        End Try
    End Sub

    ' Called when the Enabled property changes.
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        _TextEdit.Enabled = Enabled

        Select Case Enabled
            Case True   ' Restore the original background colour.
                _Intern = True
                BackColor = _BackColor
                _Intern = False
            Case False  ' Disabled, grey out the background.
                _Intern = True
                BackColor = SystemColors.Control
                _Intern = False
        End Select
        MyBase.OnEnabledChanged(e)
    End Sub

    ' Gets or sets the current text in the control.
    <Category("Data"), DefaultValue(GetType(String), Nothing)> _
    Public Overrides Property Text As String
        Get
            Return _TextEdit.Text
        End Get
        Set(value As String)
            If _Intern Then Return
            _TextEdit.Text = value
        End Set
    End Property

    <Browsable(False), DefaultValue(GetType(Integer), "0")>
    Public Property SelectionStart As Integer
        Get
            Return _TextEdit.SelectionStart
        End Get
        Set(value As Integer)
            _TextEdit.SelectionStart = value
        End Set
    End Property

    <Browsable(False), DefaultValue(GetType(Integer), "0")>
    Public Property SelectionLength As Integer
        Get
            Return _TextEdit.SelectionLength
        End Get
        Set(value As Integer)
            _TextEdit.SelectionLength = value
        End Set
    End Property

    Public Property SelectedText As String
        Get
            Return _TextEdit.SelectedText
        End Get
        Set(value As String)
            _TextEdit.SelectedText = value
        End Set
    End Property

    Public Sub SetSelection(Start As Integer, Length As Integer)
        _TextEdit.SetSelection(Start, Length)
    End Sub

    Public Sub SelectAll()
        _TextEdit.SelectAll()
    End Sub

    Public Sub Cut()
        _TextEdit.Cut()
    End Sub

    Public Sub Paste()
        _TextEdit.Paste()
    End Sub

    Public Sub Copy()
        _TextEdit.Copy()
    End Sub

    Public Function GetCharIndexFromPosition(pt As Point) As Integer
        Return _TextEdit.GetCharIndexFromPosition(pt)
    End Function

    Public Function GetCharFromPosition(pt As Point) As Char
        Return _TextEdit.GetCharFromPosition(pt)
    End Function

    Public Function TextLength() As Integer
        Return _TextEdit.TextLength
    End Function

    ' Raises the ModifiedChanged event.
    Private Sub _TextEdit_ModifiedChanged(sender As Object, e As EventArgs) Handles _TextEdit.ModifiedChanged
        RaiseEvent ModifiedChanged(Me, e)
    End Sub

    ' Raises the ReadOnlyChanged event.
    Private Sub _TextEdit_ReadOnlyChanged(sender As Object, e As EventArgs) Handles _TextEdit.ReadOnlyChanged
        RaiseEvent ReadOnlyChanged(Me, e)
    End Sub

    ' Raises the TabLeave event.
    Private Sub _TextEdit_TabLeave(sender As Object, e As EventArgs) Handles _TextEdit.TabLeave
        RaiseEvent TabLeave(Me, e)
        ' Execute or pass the tab on to the next control.
        _TextEdit.ActionControl.SelectNextControl(_TextEdit.ActionControl, True, True, True, False)
        SendKeys.Send(vbNullString)
    End Sub

    ' Raises the TextChanged event.
    Private Sub _TextEdit_TextChanged(sender As Object, e As EventArgs) Handles _TextEdit.TextChanged
        If _Intern Then Return
        Try
            _Intern = True
            RaiseEvent TextChanged(Me, New EventArgs())
        Finally
            _Intern = False
        End Try
    End Sub

    ' This processes the default context menu item selection.
    Private Sub _ContextMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _ContextMenu.ItemClicked
        ' Close the ContextMenuStrip
        _ContextMenu.Close()
        Select Case e.ClickedItem.Name
            Case "Cut"
                _TextEdit.Cut()
            Case "Copy"
                _TextEdit.Copy()
            Case "Paste"
                _TextEdit.Paste()
            Case "Delete"
                _TextEdit.DeleteSelectedText()
            Case "SelectAll"
                _TextEdit.SelectAll()
        End Select
    End Sub

    ' This occurs when the ContextMenuStrip is displayed so that menu items can be disabled if required.
    Private Sub _ContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _ContextMenu.Opening
        ' Disable the Paste menu item if the Clipboard does not contain text data.
        Select Case Clipboard.ContainsText()
            Case True
                _ContextMenu.Items("Paste").Enabled = True
            Case False
                _ContextMenu.Items("Paste").Enabled = False
        End Select
        If _TextEdit.SelectionLength = 0 Then
            ' Disable the Cut, Copy and Delete menu items if no text is selected.
            _ContextMenu.Items("Cut").Enabled = False
            _ContextMenu.Items("Copy").Enabled = False
            _ContextMenu.Items("Delete").Enabled = False
        Else
            ' Enable the Cut, Copy and Delete menu items if text is selected.
            _ContextMenu.Items("Copy").Enabled = True
            If Not _TextEdit.ReadOnly Then
                _ContextMenu.Items("Cut").Enabled = True
                _ContextMenu.Items("Delete").Enabled = True
            Else
                ' Disable the Cut and Delete menu items is the editbox is read only.
                _ContextMenu.Items("Cut").Enabled = False
                _ContextMenu.Items("Delete").Enabled = False
            End If
        End If
        ' Disable Select All if all the text is selected.
        If _TextEdit.SelectionLength = _TextEdit.TextLength Then
            _ContextMenu.Items("SelectAll").Enabled = False
        Else
            _ContextMenu.Items("SelectAll").Enabled = True
        End If
    End Sub

#End Region

    Private disposedValue As Boolean ' To detect redundant calls. 

End Class
