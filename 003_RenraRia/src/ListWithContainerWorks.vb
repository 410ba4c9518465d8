' Keeps a categorized favourites list control in step with a set of IPTC tag values, on top of the
' shared behaviour in BaseWorks. LoadFromIPTC turns each tag into a list item and colours the
' imported ones. ReadFromDialog and SaveToIPTC take the trimmed entries back and clear that
' colouring. Dirty is shared by the base class and the control. Load and Save keep the sort flag,
' the auto-complete section and a favourites INI file in an INI section.
Imports RenraRia
Imports RenraRia.Dialog.Routinen.ListBasics

Public Class ListWithContainerWorks : Inherits BaseWorks
#Region "Eigene Klasse für den Import-Listenelement in der Sprachdatei"
  ''' <summary>
  ''' List item that can carry its own normal and selected colours, so imported entries stand out
  ''' from ordinary ones.
  ''' </summary>
  Public Class ImportListItem
    Inherits WPListItem
    Implements ColorListItem
    Private _BackColor As Color
    Private _ForeColor As Color
    Private _SelectedBackColor As Color
    Private _SelectedForeColor As Color
    ''' <summary>
    ''' The four colours are set only when ImportNeu is True. Otherwise they keep the default Color
    ''' value, so the item shows no highlight of its own.
    ''' </summary>
    Public Sub New(ByVal Value As String, ByVal ImportNeu As Boolean)
      Me.Value = Value
      If ImportNeu Then
        Me.BackColor = Color.MediumAquamarine
        Me.ForeColor = Color.Black
        Me.SelectedBackColor = Color.DarkCyan
        Me.SelectedForeColor = Color.White
      End If
    End Sub

    Public Property BackColor() As Color Implements ColorListItem.BackColor
      Set(ByVal value As Color)
        _BackColor = value
      End Set
      Get
        Return Me._BackColor
      End Get
    End Property

    Public Property ForeColor() As Color Implements ColorListItem.ForeColor
      Set(ByVal value As Color)
        _ForeColor = value
      End Set
      Get
        Return _ForeColor
      End Get
    End Property

    Public Property SelectedBackColor() As Color Implements ColorListItem.SelectedBackColor
      Set(ByVal value As Color)
        _SelectedBackColor = value
      End Set
      Get
        Return _SelectedBackColor
      End Get
    End Property

    Public Property SelectedForeColor() As Color Implements ColorListItem.SelectedForeColor
      Set(ByVal value As Color)
        _SelectedForeColor = value
      End Set
      Get
        Return _SelectedForeColor
      End Get
    End Property
  End Class
  Public Event InitLoaded(ByVal Values As String())
#End Region
#Region "Deklarationen"
  Private WithEvents _Control As VelmeLixWithCategorizedFavorites
#End Region
#Region "Funktionen"
  ''' <summary>
  ''' Klasseninitialisierung mit der Liste als Parameter
  ''' </summary>
  Public Sub New(ByVal ListBox As VelmeLixWithCategorizedFavorites, ByVal CheckBox As CheckBox)
    _Control = ListBox
    mv_ControlName = ListBox.Name
    mv_CheckBox = CheckBox
    mv_Name = _Control.Name
  End Sub

  ''' <summary>
  ''' Als Wert wird hier eine komprimierte bzw. serialisierte Version der Zeichenfolge erwartet.
  ''' </summary>
  Public Overrides Sub LoadFromIPTC(Optional ByVal ImportProfile As Boolean = True)
    ' Runs on every profile import. A plain reload (ImportProfile False) is skipped while there
    ' are unsaved edits, so those edits are not overwritten.
    If ImportProfile OrElse Not mv_Dirty Then
      ' mv_bInternWorks stays True while the items are rebuilt and is reset at the end.
      mv_bInternWorks = True
      ' One slot per tag, indexed like mv_IPTCTags. An empty tag array has upper bound -1 and
      ' gives a zero-length array.
      Dim ImportItmes(mv_IPTCTags.GetUpperBound(0)) As ImportListItem
      Dim nTagCountMarked As Boolean
      For I = 0 To mv_IPTCTags.GetUpperBound(0)
        nTagCountMarked = False
        ' Prüfen, ob Tag kontrollintern bearbeitet wurde
        If TypeOf mv_IPTCTags(I) Is IPTCImportTag Then nTagCountMarked = True

        With mv_IPTCTags(I)
          Select Case mv_IPTCTags(I).ValueType
            Case IPTCValueType.Binary
              ImportItmes(I) = New ImportListItem(CType(.Value, Binary).getASCIIZ(0, 0), nTagCountMarked)
            Case IPTCValueType.Byte, IPTCValueType.String, IPTCValueType.UShort
              ImportItmes(I) = New ImportListItem(.Value.ToString(), nTagCountMarked)
            Case IPTCValueType.Date
              ImportItmes(I) = New ImportListItem(CType(.Value, Date).ToLongDateString(), nTagCountMarked)
            Case IPTCValueType.UTCDateTime
              ImportItmes(I) = New ImportListItem(CType(.Value, RenraRia.Types.UTCDateTime).ToString(), nTagCountMarked)
            Case IPTCValueType.Integer
          End Select
        End With
      Next
      ' The whole list is replaced in one call. After that the dirty flag is cleared, because the
      ' control now matches the tags.
      _Control.SetItems(ImportItmes)
      If mv_Dirty Then Dirty = False
      mv_bInternWorks = False
    End If
  End Sub

  ''' <summary>
  ''' Einlesen der Werte aus Mediendan-Bearbeiten-Dialog
  ''' </summary>
  Public Overrides Sub ReadFromDialog()
    ' Each entry is trimmed in place before the base class processes mv_DialogValue. For example,
    ' " Berlin " is stored as "Berlin".
    mv_DialogValue = _Control.Items
    ' Evtl. nur leerzeichen (Whitespaces) entfernen
    For I = 0 To mv_DialogValue.GetUpperBound(0)
      mv_DialogValue(I) = mv_DialogValue(I).Trim
    Next
    MyBase.ReadFromDialog()
  End Sub

  ''' <summary>
  ''' Eintragen der Werte in die Kontrolle
  ''' </summary>
  Public Overrides Sub SaveToIPTC()
    ' The dialog values are read first, so the base save works on the current, trimmed entries.
    ReadFromDialog()
    With _Control
      Try
        ' The Finally block always calls EndUpdate, even if an item throws, so drawing of the list
        ' is not left suspended.
        .Entries.BeginUpdate()
        For Each Item As Object In .Entries.Items
          If TypeOf Item Is ImportListItem Then
            With CType(Item, ImportListItem)
              .Bold = False
              ' Setting every colour to Color.Empty removes the import highlight once the values
              ' have been saved.
              .BackColor = Color.Empty
              .SelectedBackColor = Color.Empty
              .ForeColor = Color.Empty
              .SelectedForeColor = Color.Empty
            End With
          ElseIf TypeOf Item Is ExtendedListItem Then
            CType(Item, ExtendedListItem).Bold = False
          End If
        Next Item
      Finally
        .Entries.EndUpdate()
      End Try
    End With
    MyBase.SaveToIPTC()
  End Sub

  Public Overrides Sub SetValues(ByVal Values() As String, Optional ByVal bRemoveAll As Boolean = False)
    ' Values are added only when the caller forces it or the linked checkbox is ticked. A missing
    ' checkbox counts as unticked.
    If bRemoveAll OrElse (mv_CheckBox IsNot Nothing AndAlso mv_CheckBox.Checked) Then
      Try
        For Each Element As String In Values
          Element = Element.Trim
          ' Entries that are empty after trimming are skipped. An exception ends the loop
          ' silently, so the remaining elements are not added.
          If Not Element.Length = 0 Then _Control.AddList(Element, True)
        Next
      Catch
      End Try
    End If
  End Sub

  Public Overrides Sub Clear()

    MyBase.Clear()

    ' Inhalte des VelmeLix löschen
    _Control.Clear()

    ' Clearing the list leaves nothing unsaved, so the dirty flag is reset through the property,
    ' which also updates the control.
    If mv_Dirty Then Dirty = False
  End Sub

  Public Overrides Sub ClearSelection()
    ' Index -1 deselects all entries, and a length of 0 removes the text selection in the edit
    ' field.
    _Control.Entries.SelectedIndex = -1
    _Control.Edit.SelectionLength = 0
  End Sub

  ''' <summary>
  ''' Für das Einsetzen der Referenz für Listen-Containern
  ''' </summary>
  Public Overrides Sub SetReplaceReferenz(ByVal acl As AutoComplete, ByVal iniSection As INI.Section, ByVal sectionStub As String)
    ' The base class runs first, so mv_ReplaceAction is set up by the time it is passed to the
    ' control.
    MyBase.SetReplaceReferenz(acl, iniSection, sectionStub)
    _Control.AutoComplete = acl
    _Control.ReplaceAction = mv_ReplaceAction
  End Sub

  Public Overrides Sub SetExifVarReferenz(ByVal acl As AutoComplete)
    _Control.AutoCompleteExif = acl
  End Sub
#End Region
#Region "Eigenschaften"
  Public Overrides Property Dirty() As Boolean
    Set(ByVal value As Boolean)
      MyBase.Dirty = value
      ' The flag is mirrored into the control, so both report the same state.
      _Control.Dirty = value
    End Set
    Get
      Return mv_Dirty
    End Get
  End Property

  Public Overrides Property Appendable() As Boolean
    Set(ByVal value As Boolean)
      MyBase.Appendable = value
      If value Then
        ' Setting Appendable to True also adds an entry with AddList and False. Setting it to
        ' False removes nothing.
        _Control.AddList(qi.gdo("&ĨȤ"), False)
      End If
    End Set
    Get
      Return MyBase.Appendable
    End Get
  End Property
#Region ">    Für ListContainer und Listen"
  ''' <summary>
  ''' Die Konfiguration zu der Liste laden
  ''' </summary>
  Public Overrides Sub Load(ByVal iniSection As INI.Section)
    ' The stored sort flag is read with the control's current Sorted value as the fallback, and it
    ' is also kept in mv_bSorted.
    _Control.Sorted = iniSection.KeyExt(_Control.Name & qi.gdo(""), _Control.Sorted)
    mv_bSorted = _Control.Sorted
    If iniSection.KeyExists(_Control.Name) Then
      Dim strDirectory As String
      Dim IniFile As New INI.FileBase
      strDirectory = IniFile.NormPath(CType(iniSection.Key(_Control.Name), INI.Key).Value)
      Dim x As Integer = 0
      ' Up to two tries. The first uses the configured path. If neither the file nor its folder
      ' exists, the path is rebuilt under AppFunctions.PropertyPath() with the same file name,
      ' written back to the section, and tried again. For example, X:\gone\fav.ini becomes
      ' PropertyPath\fav.ini.
      Do
        If System.IO.File.Exists(strDirectory) Then
          IniFile.FileName = strDirectory
          _Control.FavoriteINI = IniFile
          _Control.AutoCompleteSection = iniSection.KeyExt(_Control.Name & qi.gdo(""), qi.gdo(""))
          Exit Do
        ElseIf System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(strDirectory)) Then
          ' The folder exists but the file does not, so the file is created and then opened again
          ' as a new FileBase.
          IniFile.Create(strDirectory)
          IniFile = Nothing : IniFile = New INI.FileBase(strDirectory)
          _Control.FavoriteINI = IniFile
          _Control.AutoCompleteSection = iniSection.KeyExt(_Control.Name & qi.gdo(""), qi.gdo(""))
          Exit Do
        End If
        ' Only the second failure shows the message and stops without setting FavoriteINI.
        If x > 0 Then
          RenraRia.MessageBox.Message.Show(_Control, String.Format(_Resources(5), strDirectory), qi.gdo(""), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, qi.gdo(""))
          Exit Sub
        End If
        strDirectory = AppFunctions.PropertyPath() & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(IniFile.NormPath(CType(iniSection.Key(_Control.Name), INI.Key).Value))
        iniSection.Key(_Control.Name) = strDirectory
        x += 1
      Loop
    End If
  End Sub

  Public Overrides Sub Save(ByVal iniSection As INI.Section)
    iniSection.Key(_Control.Name & qi.gdo("")) = _Control.Sorted
    iniSection.Key(_Control.Name & qi.gdo("")) = _Control.AutoCompleteSection
    ' The favourites file is written only when it exists and reports changes.
    If _Control.FavoriteINI IsNot Nothing Then
      With _Control.FavoriteINI
        If .IsChanged Then .Save(False)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Zugriff auf die gesamte Liste als Array
  ''' </summary>
  Public Property List() As String()
    Set(ByVal value As String())
      Dim strToDelete() As String = _Control.Items
      ' Walks backwards, so RemoveAt does not move entries that have not been checked yet. With
      ' items {a,b,c} and value {b,d}, c and then a are removed, and afterwards b and d are passed
      ' to AddList.
      For I As Integer = strToDelete.GetUpperBound(0) To 0 Step -1
        Dim nIndex As Integer = Array.IndexOf(value, strToDelete(I))
        If nIndex <= -1 Then
          _Control.Entries.RemoveAt(I) 'Lösche einen Wert, der NICHT in Value ist
        End If
      Next

      For I As Integer = 0 To value.GetUpperBound(0)
        _Control.AddList(value(I), True)
      Next
    End Set
    Get
      Return _Control.Items
    End Get
  End Property

  ''' <summary>
  ''' Zugriff auf die Liste bzw. auf Container-Instanz als ObjectCollection
  ''' </summary>
  Public Function Lists() As ListBox.ObjectCollection
    Return _Control.Entries.Items
  End Function
#End Region
#End Region
#Region "Subs"
  Private Sub Control_DataChanged(ByVal sender As Control) Handles _Control.DataChanged
    ' Only the base flag is set. The control that raised the event is not written back to.
    MyBase.Dirty = True
  End Sub

  Private Sub Control_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _Control.KeyDown
    Select Case e.KeyData
      ' Only Up and Down reach mv_KeySub. Every other key, Right included, returns without calling
      ' it.
      Case (Keys.Up), (Keys.Down)
      Case (Keys.Right)
        Exit Sub
      Case Else
        Exit Sub
    End Select
    mv_KeySub.Invoke(e.KeyData, Me)
  End Sub

  Public Overrides Sub BeginUpdate()
    ' These only suspend and resume the control's layout. They do not use the Entries BeginUpdate
    ' and EndUpdate calls that SaveToIPTC uses.
    _Control.SuspendLayout()
  End Sub

  Public Overrides Sub EndUpdate()
    _Control.ResumeLayout()
  End Sub
#End Region

End Class
