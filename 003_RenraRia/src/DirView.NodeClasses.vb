' Handles the favorites combo box, the settings interface and the list of extension nodes for the
' DirView control, and defines the tree-node class hierarchy it displays. Choosing a favorite ends
' either in RefreshView or in SelectPath. A favorite marked missing is re-checked on disk before
' it is used. Extension nodes are kept in _NodesExtensions and are mirrored into the desktop
' node's children, right after the network node, only while the desktop node is expanded.
' FolderNode and its subclasses carry the path in Name and can show an animated "seeking" image,
' driven by a timer and a nesting counter. DriveInfoEnumerator starts a worker thread as soon as
' it is constructed.
#If DEBUG Then
#Else
Option Explicit On
Option Strict On
#End If

Imports System.Threading
Imports System.ComponentModel
Imports RenraRia
Imports RenraRia.IO
Imports RenraRia.File
Imports RenraRia.Errors
Imports RenraRia.Text
Imports RenraRia.Strings
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Localization
Imports RenraRia.Initialization

Partial Public Class DirView
    Inherits UserControl
    Implements Initable, ILocalizationResource

#Region "Select path"
#End Region

#Region "Favorites"
    ''' <summary>
    ''' Runs when the user commits a favorite. The Select Case True tests its cases in order, and
    ''' the first true case wins: no selection refreshes the view, a missing favorite is checked
    ''' again, a favorite equal to the current _Path refreshes, and any other favorite navigates to
    ''' its path.
    ''' </summary>
    Private Sub Favorites_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles Favorites.SelectionChangeCommitted
        If Favorites.IsDisposed Then Return
        ' The drop-down is closed first, so that the list is not left open during the navigation
        ' or refresh that follows.
        If Me.Favorites.DroppedDown Then Favorites.DroppedDown = False
        ' The loop exists only so that a favorite whose folder has reappeared can go through the
        ' cases a second time with NotExist cleared. Every other path leaves through Exit Do or
        ' Return.
        Do
            Dim item As ChildInfo = TryCast(Favorites.SelectedItem, ChildInfo)
            Select Case True
                Case Favorites.SelectedItem Is Nothing
                    RefreshView()
                ' If the folder is still missing, nothing happens. If it now exists, the item
                ' loses its grey look and gets its icon through the NotExist setter. The combo is
                ' redrawn, and Continue Do re-runs the cases, so the same selection then refreshes
                ' or navigates.
                Case item.NotExist
                    If Not System.IO.Directory.Exists(item.Value) Then Return
                    item.NotExist = False
                    Favorites.Refresh()
                    Continue Do
                ' Selecting the folder that is already shown only refreshes it, which avoids a
                ' second navigation to the same path.
                Case _Path = item.Value
                    Me.RefreshView()
                Case Else
                    SelectPath(item.Value, False)
            End Select
            item = Nothing
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' DropDownList makes the favorites text read-only and DropDown makes it typeable, so this
    ''' checkbox switches the combo between picking and editing.
    ''' </summary>
    Private Sub EditFavorites_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditFavorites.CheckedChanged
        Select Case EditFavorites.Checked
            Case False
                Favorites.DropDownStyle = ComboBoxStyle.DropDownList
            Case True
                Favorites.DropDownStyle = ComboBoxStyle.DropDown
        End Select
    End Sub

    ''' <summary>
    ''' F2 on the edit checkbox hides the edit button through ShowEditButton.
    ''' </summary>
    Private Sub EditFavorites_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditFavorites.KeyDown
        Select Case e.KeyData
            Case Keys.F2
                Me.ShowEditButton = False
        End Select
    End Sub
#End Region

#Region "Initable"
    Public Sub InitDefaults() Implements Initable.InitDefaults
    End Sub

    ''' <summary>
    ''' The INI section is ignored and the work goes to the parameterless LoadProperties.
    ''' SaveProperties below does the same.
    ''' </summary>
    Public Sub LoadProperties(ByVal section As INI.Section) Implements Initable.LoadProperties
        LoadProperties()
    End Sub

    ''' <summary>
    ''' Shadows the inherited Name but only passes through to MyBase.Name, so the value behaves the
    ''' same whichever type it is read through.
    ''' </summary>
    Public Shadows Property Name() As String
        Get
            Return MyBase.Name
        End Get
        Set(value As String)
            MyBase.Name = value
        End Set
    End Property

    ''' <summary>
    ''' Turning EditFavorites off raises its CheckedChanged handler, which puts the favorites combo
    ''' back into read-only DropDownList mode. When the box is already unchecked, nothing changes.
    ''' </summary>
    Public Sub ResetProperties() Implements Initable.ResetProperties
        If EditFavorites.Checked Then
            Me.EditFavorites.Checked = False
        End If
    End Sub

    Public Sub SaveProperties(ByVal section As INI.Section) Implements Initable.SaveProperties
        SaveProperties()
    End Sub

    ''' <summary>
    ''' Returns the runtime type, so a control derived from DirView reports its own type and not
    ''' DirView.
    ''' </summary>
    Public ReadOnly Property SourceType() As System.Type Implements Initable.SourceType
        Get
            Return Me.GetType()
        End Get
    End Property
#End Region

#Region "TreeView events"
    ''' <summary>
    ''' The counter is reset whenever focus leaves the tree, so counting starts again from zero when
    ''' the tree next gets focus.
    ''' </summary>
    Private Sub TreeView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.Leave
        _TastaturEventCount = 0
    End Sub

    ''' <summary>
    ''' Copies the menu item's checked state into _NetworkAllwaysAutoRead. The sender is cast
    ''' directly, so this handler expects a ToolStripMenuItem.
    ''' </summary>
    Private Sub NetworkAutoReadMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _NetworkAutoReadMenuItem.CheckedChanged
        _NetworkAllwaysAutoRead = CType(sender, ToolStripMenuItem).Checked
    End Sub

    Private Sub TreeView_ContextMenuStripChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.ContextMenuStripChanged
    End Sub
#End Region

#Region "Extension nodes"
    ''' <summary>
    ''' Adds an extension node and returns False, without adding anything, when a node with the same
    ''' Name is already registered. The node always goes into _NodesExtensions. It is placed in the
    ''' tree only when the desktop node is currently expanded.
    ''' </summary>
    Public Function ExtensionNodeAdd(ByVal node As ExtensionNode) As Boolean
        Dim i As Integer, index As Integer
        ' Names are compared with the VB = operator, so two nodes whose Name compares equal count
        ' as duplicates.
        For i = 0 To _NodesExtensions.Count - 1
            If _NodesExtensions(i).Name = node.Name Then Return False
        Next
        _NodesExtensions.Add(node)
        ' When the desktop node is collapsed, the node stays only in the list. If the network node
        ' is not found under the desktop, False is returned, but the node remains registered in
        ' the list.
        If _NodeDesktop.IsExpanded Then
            index = _NodeDesktop.Nodes.IndexOf(Me._NodeNetWork)
            If index = -1 Then Return False
            ' Extensions are inserted after the network node in the order they were added. For
            ' example, with the network node at index 3, the first extension (count 1) goes to
            ' index 4 and the second (count 2) goes to index 5.
            _NodeDesktop.Nodes.Insert(index + _NodesExtensions.Count, node)
            ' Nodes placed in the tree get the control's shared context menu.
            node.ContextMenuStrip = _MenuContext
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes by the node's Name, so any registered node with an equal name is removed, even if it
    ''' is a different instance.
    ''' </summary>
    Public Function ExtensionNodeDelete(ByVal node As ExtensionNode) As Boolean
        Return ExtensionNodeDelete(node.Name)
    End Function

    ''' <summary>
    ''' Removes the first registered node whose Name matches and returns True, or returns False when
    ''' there is no match. The node is finalized before it is taken out of the tree and the list.
    ''' </summary>
    Public Function ExtensionNodeDelete(ByVal Name As String) As Boolean
        For i As Integer = 0 To _NodesExtensions.Count - 1
            Dim node As ExtensionNode = _NodesExtensions(i)
            If node.Name = Name Then
                node.DoFinalize()
                ' Removal from the tree is attempted only while the node is attached, and any
                ' exception from Remove is swallowed so that the list still stays consistent.
                Try
                    If node.TreeView IsNot Nothing Then node.Remove()
                Catch
                End Try
                ' Removing an item while looping over the indices is harmless here, because the
                ' method returns right after the removal.
                _NodesExtensions.RemoveAt(i)
                Return True
            End If
            node = Nothing
        Next
        ' TrimExcess is reached only when no node matched. A successful delete returns before this
        ' line.
        _NodesExtensions.TrimExcess()
        Return False
    End Function

    ''' <summary>
    ''' Detaches every extension node from the tree, finalizes it and then empties the list. Unlike
    ''' the single delete, a node is removed from the tree before DoFinalize is called.
    ''' </summary>
    Public Sub ExtensionNodesClear()
        For i As Integer = 0 To _NodesExtensions.Count - 1
            Dim node As ExtensionNode = _NodesExtensions(i)
            Try
                If node.TreeView IsNot Nothing Then node.Remove()
            Catch
            End Try
            node.DoFinalize()
            node = Nothing
        Next
        _NodesExtensions.Clear()
        _NodesExtensions.TrimExcess()
    End Sub
#End Region

#Region "TreeNodes"
    ''' <summary>
    ''' Provides access to favorites
    ''' </summary>
    Private Class ChildInfo
        Implements ExtendedListItem, ColorListItem

        Protected _Bold As Boolean = False
        Protected _Image As Image

        Protected _Value As String = Nothing
        Protected _BackColor As Color = Color.Empty
        Protected _ForeColor As Color = Color.Empty
        Protected _SelectedForeColor As Color = Color.Empty
        Protected _SelectedBackColor As Color = Color.Empty
        Protected _NotExist As Boolean = False
        ''' <summary>
        ''' Marks a favorite whose folder is missing. Setting True greys the normal and the selected
        ''' text. Setting False clears both foreground colours back to Color.Empty and loads the
        ''' shell's small icon for the path if the item has no image yet. The back colours are never
        ''' touched.
        ''' </summary>
        Public Property NotExist() As Boolean
            Get
                Return _NotExist
            End Get
            Set(ByVal value As Boolean)
                _NotExist = value
                If Not value Then
                    _SelectedForeColor = Color.Empty
                    _ForeColor = Color.Empty
                    ' The icon is fetched only once, when there is a path and no image yet. Any
                    ' failure is swallowed and leaves Image as Nothing.
                    If Not String.IsNullOrEmpty(_Value) AndAlso _Image Is Nothing Then
                        Try
                            Dim Icon As Icon = FileIcon.GetDefaultIcon(_Value, ShellFileInfo.SHGetFileInfoConstants.SHGFI_ICON Or ShellFileInfo.SHGetFileInfoConstants.SHGFI_SMALLICON, "", 0, Nothing, "", -1)
                            If Icon IsNot Nothing Then
                                _Image = Icon.ToBitmap()
                            End If
                        Catch
                        End Try
                    End If
                ElseIf value = True Then
                    _SelectedForeColor = SystemColors.GrayText
                    _ForeColor = SystemColors.GrayText
                End If
            End Set
        End Property

        ''' <summary>
        ''' Determines whether item has to be printed bold
        ''' </summary>
        Public Property Bold() As Boolean Implements ExtendedListItem.Bold
            Get
                Return _Bold
            End Get
            Set(ByVal value As Boolean)
                _Bold = value
            End Set
        End Property

        Public Property Image() As Image Implements ExtendedListItem.Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
            End Set
        End Property

        ''' <summary>
        ''' The combo displays the favorite's path, because ToString returns Value.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _Value
        End Function

#Region "ColorListItem_Support"
        Public Property Value As String Implements ExtendedListItem.Value
            Set(ByVal m_value As String)
                _Value = m_value
            End Set
            Get
                Return _Value
            End Get
        End Property

        Public Property BackColor As System.Drawing.Color Implements ColorListItem.BackColor
            Set(ByVal m_value As System.Drawing.Color)
                _BackColor = m_value
            End Set
            Get
                Return _BackColor
            End Get
        End Property

        Public Property ForeColor As System.Drawing.Color Implements ColorListItem.ForeColor
            Set(ByVal m_value As System.Drawing.Color)
                _ForeColor = m_value
            End Set
            Get
                Return _ForeColor
            End Get
        End Property

        Public Property SelectedBackColor As System.Drawing.Color Implements ColorListItem.SelectedBackColor
            Set(ByVal m_value As System.Drawing.Color)
                _SelectedBackColor = m_value
            End Set
            Get
                Return _SelectedBackColor
            End Get
        End Property

        Public Property SelectedForeColor As System.Drawing.Color Implements ColorListItem.SelectedForeColor
            Set(ByVal m_value As System.Drawing.Color)
                _SelectedForeColor = m_value
            End Set
            Get
                Return _SelectedForeColor
            End Get
        End Property
#End Region '/ColorListItem_Support
    End Class

    ''' <summary>
    ''' A TreeNode whose Name holds the folder path. It can show an animated loading image while
    ''' Seeking is on, and it lists the folder's files through Items.
    ''' </summary>
    Public Class FolderNode
        Inherits TreeNode

        ''' <summary>
        ''' Declared WithEvents, so _Timer_Tick is hooked up automatically each time a new timer is
        ''' assigned here.
        ''' </summary>
        Protected WithEvents _Timer As System.Windows.Forms.Timer = Nothing
        ''' <summary>
        ''' The animation frame number, cycling through 1 to 4.
        ''' </summary>
        Protected _PictureIndex As Integer = 1
        ''' <summary>
        ''' The node's resting image key. Animation frames are built from it and it is restored when
        ''' seeking ends. While it is empty, seeking cannot start.
        ''' </summary>
        Protected _PrivateImageKey As String = Nothing
        Protected _SeekMode As Boolean = False
        ''' <summary>
        ''' Counts how many Seeking=True calls are still open, so that nested callers share one
        ''' animation.
        ''' </summary>
        Protected _SeekCounter As Integer = 0
#Region "NodeString"
        ''' <summary>
        ''' This constructor leaves Name empty, so the caller has to set the path before Items or
        ''' AccessPath are used.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The text also becomes Name, which makes the displayed text the path used by Items and
        ''' ContainsPath.
        ''' </summary>
        Public Sub New(ByVal text As String)
            MyBase.New(text)
            Name = text
        End Sub
        Public Sub New(ByVal text As String, ByVal children() As TreeNode)
            MyBase.New(text, children)
            Name = text
        End Sub
        ''' <summary>
        ''' Restores a serialized node. Name and the resting image key come only from the serialized
        ''' data.
        ''' </summary>
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
            Name = text
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children() As TreeNode)
            MyBase.New(text, imageIndex, selectedImageIndex, children)
            Name = text
        End Sub
        ''' <summary>
        ''' Only the constructors that take image keys fill _PrivateImageKey. Nodes built with image
        ''' indices get no animation unless ReloadImageKey is called.
        ''' </summary>
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text)
            _PrivateImageKey = imageKey
            Me.ImageKey = imageKey
            Me.SelectedImageKey = selectedImageKey
            Name = text
        End Sub
        ''' <summary>
        ''' Lets the display text differ from Name, which holds the path.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text)
            Me.Name = name
            _PrivateImageKey = imageKey
            Me.ImageKey = imageKey
            Me.SelectedImageKey = selectedImageKey
        End Sub
#End Region
        ''' <summary>
        ''' Call this after changing ImageKey from outside, so that the animation restores the new
        ''' key and builds its frames from it.
        ''' </summary>
        Public Sub ReloadImageKey()
            _PrivateImageKey = Me.ImageKey
        End Sub

        ''' <summary>
        ''' Allows to turn on or off the loading image
        ''' </summary>
        Public Overridable Property Seeking() As Boolean
            Get
                Return _SeekMode
            End Get
            Set(ByVal value As Boolean)
                ' Without a tree, the state is set directly. With a created handle, it is
                ' marshalled to the tree's UI thread through Invoke, which waits until the state
                ' is set. Otherwise a direct set is tried first.
                If TreeView Is Nothing Then
                    __SetSeekState(value)
                ElseIf TreeView.IsHandleCreated Then
                    ' Invoke runs __SetSeekState on the thread that owns the tree's handle, which
                    ' keeps the timer and image changes on that thread.
                    TreeView.Invoke(New SetSeekStateCallback(AddressOf __SetSeekState), value)
                Else
                    Try
                        __SetSeekState(value)
                    Catch ex As Exception
                        TreeView.Invoke(New SetSeekStateCallback(AddressOf __SetSeekState), value)
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Applies the seeking state with nesting. For example, True, True, False leaves the
        ''' counter at 1 and the animation running, and a second False stops it and restores the
        ''' image. Surplus False calls are clamped at 0.
        ''' </summary>
        Protected Sub __SetSeekState(ByVal value As Boolean)
            ' _SeekMode takes the latest value even when a nested call returns early, so the
            ' Seeking getter reports the last request and not whether the animation is running.
            _SeekMode = value
            Select Case _SeekMode
                Case True
                    ' Only the call that raises the counter to 1 starts the timer. Later True
                    ' calls just count.
                    _SeekCounter += 1
                    If _SeekCounter > 1 Then Return
                    ' Without a resting image key there are no frames to show, so seeking is
                    ' switched back off. The counter keeps its increment, and the matching False
                    ' brings it back to 0.
                    If String.IsNullOrEmpty(_PrivateImageKey) Then
                        _SeekMode = False
                        Return
                    End If
                    ' A new timer is created each time seeking starts and ticks every 190 ms.
                    _Timer = New System.Windows.Forms.Timer
                    _Timer.Interval = 190
                    _Timer.Start()
                Case False
                    ' Only the call that brings the counter to 0 stops the animation. Earlier
                    ' False calls just count down.
                    _SeekCounter -= 1
                    If _SeekCounter > 0 Then Return
                    If _SeekCounter < 0 Then _SeekCounter = 0
                    If Not _Timer Is Nothing Then
                        Try
                            _Timer.Stop()
                            _Timer.Dispose()
                        Catch
                        End Try
                        _Timer = Nothing
                    End If
                    If String.IsNullOrEmpty(_PrivateImageKey) Then Return
                    ' Puts the resting image back for both the normal and the selected state.
                    ImageKey = _PrivateImageKey
                    SelectedImageKey = _PrivateImageKey
            End Select

        End Sub

        ''' <summary>
        ''' Used by the timer for the loading image portion
        ''' </summary>
        Protected Overridable Sub _Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Timer.Tick
            ' When the node has been taken out of a tree, this branch ends with the resting image
            ' restored and the timer stopped and released. When the node is in a tree, the frame
            ' step is handed to __TimerTick on the tree's thread.
            If TreeView Is Nothing Then
                _PictureIndex += 1
                If _PictureIndex = 5 Then _PictureIndex = 1
                ImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                SelectedImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                If Not TreeView Is Nothing Then
                    Try
                        TreeView.SuspendLayout()
                        ImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                        SelectedImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                    Catch
                    Finally
                        TreeView.ResumeLayout()
                    End Try
                Else
                    ImageKey = _PrivateImageKey
                    SelectedImageKey = _PrivateImageKey
                    Try
                        _Timer.Stop()
                        _Timer.Dispose()
                    Catch
                    Finally
                        _Timer = Nothing
                    End Try
                End If
            Else
                TreeView.Invoke(New Action(AddressOf __TimerTick))
            End If
        End Sub

        ''' <summary>
        ''' Used by the timer for the loading image portion
        ''' </summary>
        Public Sub __TimerTick()
            ' Advances one animation frame. Starting from 1, the ticks show frames 2, 3, 4, 1, 2
            ' and so on, because reaching 5 wraps to 1.
            _PictureIndex += 1
            If _PictureIndex = 5 Then _PictureIndex = 1
            ' A frame key is the resting key, then _ImageRing, then the frame number. The tree's
            ' image list therefore needs an entry for each of frames 1 to 4.
            ImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
            SelectedImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
            If Not TreeView Is Nothing Then
                Try
                    ' The keys are set again between SuspendLayout and ResumeLayout. Finally makes
                    ' sure layout is resumed even if setting a key throws.
                    TreeView.SuspendLayout()
                    ImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                    SelectedImageKey = _PrivateImageKey & _ImageRing & _PictureIndex.ToString
                Catch
                Finally
                    TreeView.ResumeLayout()
                End Try
            Else
                ' A node without a tree stops its own animation here and falls back to the resting
                ' image.
                ImageKey = _PrivateImageKey
                SelectedImageKey = _PrivateImageKey
                Try
                    _Timer.Stop()
                    _Timer.Dispose()
                Catch
                Finally
                    _Timer = Nothing
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Returns all items in the folder
        ''' </summary>
        ''' <returns>Items in the folder</returns>
        Public Overridable Function Items() As FileInfo()
            ' Lists the files of the folder named by Name, accessed as a local path.
            Return New DirectoryInfo(Name, Nothing, AccessType.Local).GetFiles()
        End Function

        ''' <summary>
        ''' Returns all items in the folder, which are in possession of a certain extension
        ''' </summary>
        ''' <param name="ext">Extensions, without dot, like "bmp", "jpg". If extension is not unique, ex. may lead to more results than filters for.</param>
        ''' <returns>Items in the folder which matches a filter</returns>
        Public Overridable Function Items(ByVal ParamArray ext() As String) As FileInfo()
            ' Same as Items, but only files whose extension is in ext are returned. Extensions are
            ' given without a dot.
            Return New DirectoryInfo(Name, Nothing, AccessType.Local).GetFiles(ext)
        End Function
#Region "MapPathToLocalhost_Support"
        ''' <summary>
        ''' The path used for access. Here it is just Name, and subclasses can override it to return
        ''' a different path.
        ''' </summary>
        Public Overridable ReadOnly Property AccessPath() As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>
        ''' The path meant for display. It also defaults to Name.
        ''' </summary>
        Public Overridable ReadOnly Property FriendlyPath() As String
            Get
                Return Name
            End Get
        End Property


#Region "Extended DirFlags"
        ''' <summary>
        ''' Per-node flags, DirFlags.Nothing until set. The property is overridable so that
        ''' subclasses can intercept it.
        ''' </summary>
        Public Overridable Property WorkFlags As DirFlags = DirFlags.Nothing
#End Region

#End Region

    End Class


    ''' <summary>
    ''' Basenode for all nodes that are added to the tree without knowing the content
    ''' </summary>
    Partial Public Class BaseNode
        Inherits FolderNode
#Region "NodeConstructors"
        ''' <summary>
        ''' BaseNode adds no behaviour and only forwards every FolderNode constructor. The
        ''' name-taking constructors in the classes below do the same.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Sets Name again after the base constructor has already set it to text, which has the
        ''' same result.
        ''' </summary>
        Public Sub New(ByVal text As String)
            MyBase.New(text)
            Name = text
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Basenode for all virtual system nodes
    ''' </summary>
    Public Class SpezialNode
        Inherits BaseNode
#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
            Me.Name = name
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' The base for pluggable nodes registered through ExtensionNodeAdd. A subclass must supply its
    ''' own expand, collapse, select, lookup, copy and property behaviour, and its own cleanup.
    ''' </summary>
    Public MustInherit Class ExtensionNode
        Inherits SpezialNode

#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
            Me.Name = name
        End Sub
#End Region

        ''' <summary>
        ''' Case-insensitive prefix test of Path against Name, and False for Nothing. For example,
        ''' Name "C:\Data" matches "c:\data\sub". Because there is no separator check, it also
        ''' matches "C:\DataOld".
        ''' </summary>
        Public Overridable Function ContainsPath(ByVal Path As String) As Boolean
            If Path Is Nothing Then Return False
            Dim pp As String = Path
            Return pp.StartsWith(Name, StringComparison.OrdinalIgnoreCase)
        End Function

        Public MustOverride Sub ExpandAction()
        Public MustOverride Sub CollapseAction()
        Public MustOverride Sub BeforeSelect()
        Public MustOverride Sub AfterSelect()
        ''' <summary>
        ''' Called by ExtensionNodeDelete and ExtensionNodesClear when the node is unregistered.
        ''' Subclasses release their resources here.
        ''' </summary>
        Public MustOverride Sub DoFinalize()
        ''' <summary>
        ''' Returns the tree node that stands for Path inside this extension.
        ''' </summary>
        Public MustOverride Function FindNode(ByVal Path As String) As TreeNode
        ''' <summary>
        ''' Both CopyTo overloads report success as a Boolean, one for a batch of file paths and one
        ''' for a single file name.
        ''' </summary>
        Public MustOverride Overloads Function CopyTo(ByVal Files() As String) As Boolean
        Public MustOverride Overloads Function CopyTo(ByVal FileName As String) As Boolean
        Public MustOverride Function PropertyDlg() As Boolean

    End Class

    ''' <summary>
    ''' Basenode for PC nodes
    ''' </summary>
    Public Class DriveNode
        Inherits SpezialNode
#Region "NodeConstructors"
        ''' <summary>
        ''' Drive nodes use the normal constructors but override Seeking, so they never show the
        ''' loading animation.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
            Me.Name = name
        End Sub
#End Region
        ''' <summary>
        ''' Only passes through to the base property, so drive nodes store their flags the same way
        ''' as other folder nodes.
        ''' </summary>
        Public Overrides Property WorkFlags() As DirFlags
            Get
                Return MyBase.WorkFlags
            End Get
            Set(ByVal value As DirFlags)
                MyBase.WorkFlags = value
            End Set
        End Property

        ''' <summary>
        ''' Always reads False and ignores any value set, so Seeking requests on drive nodes never
        ''' start a timer.
        ''' </summary>
        Public Overrides Property Seeking() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A plain BaseNode that only forwards the base constructors.
    ''' </summary>
    Public Class DummyNode
        Inherits BaseNode
#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region

    End Class

#Region "Dummy SpezialNodes"
    ''' <summary>
    ''' Only virtual folders with one path, ex. Network, but not desktop
    ''' </summary>
    Private Class VirtualNode
        Inherits BaseNode
#Region "NodeConstructors"
        ''' <summary>
        ''' A BaseNode for virtual folders that has a single path. It adds nothing beyond the
        ''' forwarded constructors.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' A SpezialNode type with only forwarded constructors and no behaviour of its own.
    ''' </summary>
    Private Class FileSystemNode
        Inherits SpezialNode
#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Returns empty arrays from both Items overloads, so no directory is read for this node's
    ''' Name.
    ''' </summary>
    Private Class VirtualNodeWithoutDir
        Inherits BaseNode
#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region
        ''' <summary>
        ''' An empty array is returned, not Nothing, so callers can loop over the result without
        ''' checking it.
        ''' </summary>
        Public Overrides Function Items() As FileInfo()
            Return {}
        End Function

        Public Overloads Overrides Function Items(ByVal ParamArray ext() As String) As FileInfo()
            Return {}
        End Function

    End Class

    ''' <summary>
    ''' A VirtualNode that also reports no files from either Items overload.
    ''' </summary>
    Private Class VirtualNodeWithoutFiles
        Inherits VirtualNode
#Region "NodeConstructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal children As TreeNode())
            MyBase.New(text, children)
        End Sub
        Public Sub New(ByVal serializationInfo As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(serializationInfo, context)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer, ByVal children As TreeNode())
            MyBase.New(text, imageIndex, selectedImageIndex, children)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(text, imageKey, selectedImageKey)
        End Sub
        Public Sub New(ByVal name As String, ByVal text As String, ByVal imageKey As String, ByVal selectedImageKey As String)
            MyBase.New(name, text, imageKey, selectedImageKey)
        End Sub
#End Region
        Public Overrides Function Items() As FileInfo()
            Return {}
        End Function

        Public Overloads Overrides Function Items(ByVal ParamArray ext() As String) As FileInfo()
            Return {}
        End Function

    End Class
#End Region

#Region "Drive-Thread"
    Partial Private Class DriveInfoEnumerator
#Region "Getting DriveInfos"
        ''' <summary>
        ''' The drive state shared with the worker thread started in the constructor, including the
        ''' status array, the index to start from and the stop and ready flags.
        ''' </summary>
        Private _Drives As DriveStatus() = Nothing
        Private _DriveInfos As System.IO.DriveInfo()
        Private _Thread As Thread
        Private _ActualCount As Integer = 0
        Private _Stop As Boolean = False
        Private _IsInited As Boolean = False
        Private _StartIndex As Integer = 0
        Private _Ready As Boolean = False
        ''' <summary>
        ''' Does initialize a standby state and waits for an InitArray to be delivered.
        ''' </summary>
        Public Sub New()
            ' The worker thread is started at the highest priority as soon as the object is built.
            ' A thread made this way is a foreground thread, so it keeps the process alive until
            ' __Looping returns.
            _Thread = New Thread(AddressOf __Looping)
            _Thread.Priority = ThreadPriority.Highest
            _Thread.Start()
        End Sub

        ''' <summary>
        ''' Does initialize the class.
        ''' </summary>
        ''' <param name="InitArray">Determines the array for DriveInfo to be created</param>
        Public Sub New(ByVal InitArray As DriveStatus(), ByVal Drives As System.IO.DriveInfo(), ByVal Startindex As Integer)
            ' The status array and start index are stored before the thread starts, so the worker
            ' sees them from its first pass.
            _Drives = InitArray
            _StartIndex = Startindex

            _Thread = New Thread(AddressOf __Looping)
            _Thread.Priority = ThreadPriority.Highest
            _Thread.Start()
        End Sub

#End Region
    End Class

#End Region
#End Region

End Class
