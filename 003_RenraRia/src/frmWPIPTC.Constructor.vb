Imports System.IO
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.MessageBox

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Init. and Deinit."

    ''' <summary>
    ''' Runs the whole start-up on the UI thread in one pass. It sets the field defaults, shows the
    ''' splash form and registers the taskbar jump list. It then checks the licence and the printer
    ''' and reads the first command-line argument, which may end the process through one of several
    ''' End statements. After that it builds the views, loads the saved layout and finally applies
    ''' the expert mode. Later steps depend on earlier ones: mv_FileView must exist before the
    ''' connector, batch, search and program-start objects, and mv_WindowsINIT must exist before its
    ''' PropertySection is read further down and in the Finally block.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        _tbm = Nothing
        mv_Font = New Font("Courier New", 14, FontStyle.Bold, GraphicsUnit.Pixel)

        ' The thread is only created and named here. It is started once further down, after the
        ' views and the program toolbar have been built, because a Thread object can be started
        ' only a single time.
        Dim gcThread As New System.Threading.Thread(AddressOf Me.GarbageCollection)
        gcThread.Name = ""
        mv_Thread = gcThread

        ' Explicit defaults for the state flags. The command-line cases below switch _FastNoParam,
        ' _FastDialog and _FastDirectory, and the first two of these later decide which of the two
        ' settings-loading branches runs.
        mv_SplitterShiftKey = False
        mv_WindowsINIT = Nothing
        ToolStripManager = New RenraRia.Initialization.MyToolStripManager
        mv_Action = False
        Abort = False
        _bEraseToRecycleBin = True
        _FastDialog = False
        _FastDirectory = False
        _FastNoParam = False
        bFTP = False
        _OnlyFilesCollapse = False
        _FTPControl = Nothing
        _NoSave = False
        _AbortGarbageCollection = False
        ProcAction = False
        _CopyrightSelStart = 0
        _CopyrightSelLen = 0
        _CreditSelStart = 0
        _CreditSelLen = 0
        NewStart = False
        _ConvertQuality = 97
        _SubInfoMessage = New SubInfoDelegate(AddressOf ShowSubInfo)
        _StartPos = -1
        mv_MoveStarted = False
        _PictureListView = New List(Of PictureListEntry)
        _PictureListChangeSync = New Object
        _3DImageWork = Nothing
        mv_DlgTime = Nothing
        _LastProgressValue = -1

        ' The splash form is created before any other start-up work so that each following step
        ' can report its progress through SetState. The skin style is set right after the splash
        ' is constructed and before it is shown.
        _DlgStart = New Begruessung
        RenraRia.Skin.Skin.SkinStyle = RenraRia.Skin.Skin.SkinStyleMember.Auto
        _DlgStart.SetState(_Resources(0)) ' [Spash Screen wird geladen...]
        ' The Finally block at the end of this Try releases the splash and applies the expert
        ' mode. It also runs when the body leaves early through Exit Sub after Close(), or when an
        ' exception escapes.
        Try
            ' Zeige den Splash Screen
            _DlgStart.Show() ' starte Begrüßung
            ' Pumps pending messages once so the splash can paint before the long synchronous
            ' initialisation continues on this thread.
            Application.DoEvents()
            _DlgStart.SetState(_Resources(2)) ' [TaskBarManager wird angemeldet...]

            ' The jump list is built only when the Windows API Code Pack reports taskbar support
            ' and WhichOS() returns at least 8. Any failure inside is written to the protocol and
            ' start-up continues without a jump list.
            If TaskbarManager.IsPlatformSupported Then
                If RenraRia.Dialog.Routinen.OperatingSystem.WhichOS() >= 8 Then
                    Dim hCategory As JumpListCustomCategory
                    Dim hItem As JumpListLink
                    Try
                        ' _tbm receives the taskbar instance only on this path; on every other
                        ' path it keeps the Nothing assigned at the top.
                        _tbm = TaskbarManager.Instance

                        _JumpList = JumpList.CreateJumpList()

                        ' Each link in the two categories starts this executable again with its
                        ' Arguments as the command line. The first argument then goes through the
                        ' switch Select further down, which has cases for ",2", "-4" and "-5".
                        ' hItem is reused for every link, so each link is added to its category
                        ' before the variable is replaced.
                        hCategory = New JumpListCustomCategory(_Resources(54)) ' [Verschieben]
                        _JumpList.AddCustomCategories(New JumpListCustomCategory() {hCategory})

                        ' Im Menü "Verschieben" folgende Einträge aufnehmen
                        hItem = New JumpListLink(System.Windows.Forms.Application.ExecutablePath, _
                                                 _Resources(56))  ' [Beim Start...]
                        hItem.Arguments = ",2"
                        ' Icon index 0 of the executable is used for every link, so all entries
                        ' show the program icon.
                        hItem.IconReference = New Microsoft.WindowsAPICodePack.Shell.IconReference(Application.ExecutablePath, 0)
                        hCategory.AddJumpListItems(New IJumpListItem() {hItem})
                        hItem = New JumpListLink(System.Windows.Forms.Application.ExecutablePath, _
                                                 _Resources(57))    ' [... ohne Dialoge...]
                        hItem.Arguments = "-4"
                        hItem.IconReference = New Microsoft.WindowsAPICodePack.Shell.IconReference(Application.ExecutablePath, 0)
                        hCategory.AddJumpListItems(New IJumpListItem() {hItem})
                        hItem = New JumpListLink(System.Windows.Forms.Application.ExecutablePath, _
                                                 _Resources(58))   ' [... Protokoll aufzeichnen]
                        hItem.Arguments = "-5"
                        hItem.IconReference = New Microsoft.WindowsAPICodePack.Shell.IconReference(Application.ExecutablePath, 0)
                        hCategory.AddJumpListItems(New IJumpListItem() {hItem})

                        hCategory = New JumpListCustomCategory(_Resources(55)) ' [Kopieren]
                        _JumpList.AddCustomCategories(New JumpListCustomCategory() {hCategory})

                        ' Im Menü "Kopieren" folgende Einträge aufnehmen
                        hItem = New JumpListLink(System.Windows.Forms.Application.ExecutablePath, _
                                                 _Resources(59))   ' [Von...]
                        hItem.Arguments = "/1,2"
                        hItem.IconReference = New Microsoft.WindowsAPICodePack.Shell.IconReference(Application.ExecutablePath, 0)
                        hCategory.AddJumpListItems(New IJumpListItem() {hItem})

                        hItem = New JumpListLink(System.Windows.Forms.Application.ExecutablePath, _
                                                 _Resources(60))    ' [... auf die Platte]
                        hItem.Arguments = "/1,2/2,1"
                        hItem.IconReference = New Microsoft.WindowsAPICodePack.Shell.IconReference(Application.ExecutablePath, 0)
                        hCategory.AddJumpListItems(New IJumpListItem() {hItem})

                        ' JumpList anzeigen
                        Try
                            ' Setting the known category is guarded separately, so a failure here
                            ' is only logged and Refresh below still runs.
                            _JumpList.KnownCategoryToDisplay = JumpListKnownCategoryType.Recent
                            ' Position der JumpList-Menübefehle verändern
                            _JumpList.KnownCategoryOrdinalPosition = 0
                        Catch ex As Exception
                            AppFunctions.ProtokollAppendText("" & ex.Message)
                        End Try
                        ' Aktivieren der JumpList
                        _JumpList.Refresh()

                    Catch ex As Exception
                        AppFunctions.ProtokollAppendText("" & ex.Message)
                    End Try
                End If
            End If

            _DlgStart.SetState(_Resources(3)) ' [LizenzManager wird initialisiert...]
            InitializeLizenz() ' kann MainForm und damit gesamtes Programm beenden!!
            RenraRia.MessageBox.Message.ApplicationIcon = Icon

            Try
                ' Watches the property folder for *.log files. SynchronizingObject = Me makes the
                ' watcher raise its events on this form's UI thread. The inner Finally guarantees
                ' EndInit after BeginInit even if setting a property throws. The empty outer Catch
                ' means that a missing property folder, which makes the FileSystemWatcher
                ' constructor throw, just leaves _LogINIHandler unset.
                _LogINIHandler = New FileSystemWatcher(AppFunctions.PropertyPath(), "*.log")
                With _LogINIHandler
                    .BeginInit()
                    Try
                        .SynchronizingObject = Me
                        .EnableRaisingEvents = True
                    Finally
                        .EndInit()
                    End Try
                End With
            Catch ex As Exception
            End Try

            ' The redirector is switched on first; the controls attached below then take part in
            ' its mouse-wheel redirection.
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Active = True
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(txtSpecialInstructions)
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(lstFavoritesCategory)
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(TreeExif)
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(txtXMP)
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(TreeViewXMP)

            ' Once the splash is owned by this form and no longer TopMost, it stays above the main
            ' form only, not above other windows such as the message boxes shown further down.
            _DlgStart.Owner = Me
            _DlgStart.TopMost = False

            ' Items are added in a fixed order from the resources, so a selected index of these
            ' combo boxes corresponds to this order.
            With tscXMPStyle
                .Items.Clear()
                .Items.Add(_Resources(ResourceIndex.XMPStyleItemClassic))
                .Items.Add(_Resources(ResourceIndex.XMPStyleItemModern))
            End With

            With tscXMPOptimize
                .Items.Clear()
                .Items.Add(_Resources(ResourceIndex.XMPOptimizeItemStandard))
                .Items.Add(_Resources(ResourceIndex.XMPOptimizeItemNoOptimize))
                .Items.Add(_Resources(ResourceIndex.XMPOptimizeItemCR))
                .Items.Add(_Resources(ResourceIndex.XMPOptimizeItemLF))
                .Items.Add(_Resources(ResourceIndex.XMPOptimizeItemSpace))
            End With

            ' Reading Handle forces the window handle to be created now, before the form is shown;
            ' its text form is stored in sHandle.
            sHandle = Me.Handle.ToString

            _DlgStart.SetState(_Resources(4)) ' [Loading Rendering...]

            ' The fully qualified System.Windows.Forms.ToolStripManager is needed because this
            ' class has a field called ToolStripManager that holds a MyToolStripManager. Setting
            ' the shared Renderer applies _MyRenderer to every ToolStrip that uses the manager's
            ' renderer.
            _MyRenderer = New RenraRia.ToolStripRenderer.Vista("Programmsteuerung\tsic24.png")
            System.Windows.Forms.ToolStripManager.Renderer = _MyRenderer

            RenraRia.Dialog.Routinen.ToolStripAction.Active = True
            _DlgStart.SetState(_Resources(1)) ' [Optionen wurden geladen]

            HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

            ' When CheckForWork(30) fails, the licence dialog decides. If it returns False the
            ' process ends at once. If it throws, the splash is released first so the error
            ' message is not hidden, and the process then ends.
            If Not AppFunctions.CheckForWork(30) Then
                Try
                    If Not AppFunctions.LizenzDialog() Then End
                Catch ex As Exception
                    If Not (_DlgStart Is Nothing OrElse _DlgStart.IsDisposed) Then _DlgStart.Ready()
                    RenraRia.MessageBox.Message.Show(ex.Message, _
                                                       "", _
                                                       eIcon.None, eButton.Ok, eButton.None, "")
                    End
                End Try
            End If

            ' Without a valid printer the program cannot continue. A stop message is shown, the
            ' splash is released and the process ends.
            If Not AppFunctions.CheckValidPrinter Then
                RenraRia.MessageBox.Message.Show(_Resources(81), Application.ProductName, eIcon.Stop, eButton.Ok, eButton.None, "")
                If Not (_DlgStart Is Nothing OrElse _DlgStart.IsDisposed) Then _DlgStart.Ready()
                End
            End If

            _DlgStart.SetLicData()

            _DlgStart.SetState(_Resources(5)) ' [Kommandozeile wird ausgewertet...]

            ' Only the first argument selects the mode. sSwitch is the lower-cased text up to the
            ' first ':', while sPar keeps the original case for the part after it. For example,
            ' "-6:Job*" gives sSwitch "-6" and the section text "Job*"; an argument without ':' is
            ' used whole.
            With My.CommandLine.AlternativeCommandLine
                If .Count > 0 Then
                    Dim sPar As String = .Item(0)
                    Dim sSwitch As String = sPar.ToLower
                    If sPar.Contains(":") Then
                        sSwitch = sSwitch.Substring(0, sSwitch.IndexOf(":"c))
                    End If

                    Select Case sSwitch
                        ' Protokollaufzeichnung starten
                        Case "-5"
                            ' Besides switching the protocol on, _FastNoParam = True sends the
                            ' later settings loading into the branch that does not interpret the
                            ' arguments as files.
                            AppFunctions.ProtocolSwitch(True)
                            _FastNoParam = True

                            ' Eigenschaften zurücksetzen
                        Case "-4"
                            ' Resetting the UI: the splash is released first so the message stays
                            ' visible. The section named after this form is created if missing,
                            ' then emptied and saved, and the process ends without building the
                            ' main window.
                            _DlgStart.Ready()
                            Dim ini As INI.FileBase = AppFunctions.PropertyFile()
                            ini.SectionAdd(Me.Name, True)
                            ini.Item(Me.Name, True).Clear()
                            ini.Save(False)
                            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageUIReset), "", eIcon.Information, eButton.Ok, eButton.None, "")
                            End

                            ' Start mit Kopieren von einer Karte
                        Case ",2"
                            ' Copying from a card runs on its own thread with the application
                            ' culture and the highest priority, while this constructor goes on
                            ' building the main window. A "-5" as the second argument switches the
                            ' protocol on before the thread starts.
                            _DlgStart.SetState(_Resources(6)) ' [Kopieren von Karte...]
                            _DlgStart.Hide()

                            If .Count > 1 AndAlso _
                            .Item(1).Equals("-5", StringComparison.OrdinalIgnoreCase) Then _
                            AppFunctions.ProtocolSwitch(True)

                            With New System.Threading.Thread(AddressOf _CopyCard)
                                .CurrentCulture = My.Application.Culture
                                .Priority = System.Threading.ThreadPriority.Highest
                                .Start()
                            End With

                            _FastNoParam = True

                            ' Automatische IPTC-Daten Abarbeitung
                        Case "-6"
                            ' Batch mode. Without ':' the section name stays empty. With ':' the
                            ' rest of the argument is the section. If that text contains '>' or
                            ' '+', the property file must exist and the first section whose name
                            ' matches the text with the VB Like operator replaces it. If no
                            ' section matches, an error is shown and the process ends.
                            Dim sSection As String
                            If sPar.Length = sSwitch.Length Then
                                sSection = ""
                            Else
                                sSection = sPar.Substring(sPar.IndexOf(":"c) + 1)
                                If sSection.Contains(">") OrElse sSection.Contains("+") Then
                                    Dim sIniFile As String = AppFunctions.ExpandPropertyFileName("")
                                    If Not File.Exists(sIniFile) Then
                                        RenraRia.MessageBox.Message.Show(My.CommandLine.Command() & "" & String.Format(_Resources(ResourceIndex.MessageFileNotExists), sIniFile), "", eIcon.Error, eButton.Ok, eButton.None, "")
                                        End
                                    End If

                                    Dim oIni As New INI.FileBase(sIniFile)
                                    Dim bFound As Boolean = False
                                    Dim aSections As INI.Section() = CType(oIni.Sections(VariantType.Array Or VariantType.Object), INI.Section())
                                    Dim sName As String

                                    ' The loop stops at the first match, so when several section
                                    ' names match, the one earliest in the file wins.
                                    For iSection As Integer = 0 To oIni.Count() - 1
                                        With aSections(iSection)
                                            sName = .Name
                                            If sName Like sSection Then
                                                sSection = .Name
                                                bFound = True
                                                Exit For
                                            End If
                                        End With
                                    Next

                                    If Not bFound Then
                                        RenraRia.MessageBox.Message.Show(My.CommandLine.Command() & "" & String.Format(INI.FileBase.ResourceString(INI.FileBase.ResourceIndex.ErrorSectionNotFound), sSection), "", eIcon.Error, eButton.Ok, eButton.None, "")
                                        End
                                    End If
                                End If
                            End If

                            ' Collects the files for the batch from the second argument on. Select
                            ' Case True runs the first Case whose condition is True, so the order
                            ' of the Case lines decides how an argument is handled. In the last
                            ' case an argument is tried as a file first and, only if that fails,
                            ' as a folder whose files are all added.
                            Dim aFiles As New List(Of RenraRia.File.FileInfo)

                            For iArg As Integer = 1 To .Count - 1
                                Dim sArg As String = .Item(iArg)
                                Select Case True
                                    Case sArg.ToLower = "-5"
                                        AppFunctions.ProtocolSwitch(True)

                                    Case sArg.ToLower.StartsWith("")
                                        sArg = sArg.Substring(11)
                                        If File.Exists(sArg) Then
                                            ' Each line of the list file is taken as one path.
                                            ' Lines naming files that do not exist, or for which
                                            ' FileInfo.Create returns Nothing, are skipped without
                                            ' a message.
                                            Dim aLines As String() = File.ReadAllLines(sArg)
                                            For iLine As Integer = 0 To aLines.GetUpperBound(0)
                                                If File.Exists(aLines(iLine)) Then
                                                    Dim oFile As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(aLines(iLine))
                                                    If oFile IsNot Nothing Then aFiles.Add(oFile)
                                                End If
                                            Next
                                        End If

                                    Case sArg.ToLower.StartsWith("")
                                        sArg = sArg.Substring(11)
                                        Dim sSectionName As String = ""
                                        ' When the argument contains "Z", it is split at '[' and
                                        ' ']'. For example, "Z.ini[Fotos]" gives the parts
                                        ' "Z.ini", "Fotos" and "", so the section becomes "Fotos"
                                        ' and the file "Z.ini".
                                        If sArg.Contains("Z") Then
                                            With sArg.Split(New Char() {"["c, "]"c})
                                                sSectionName = CStr(.GetValue(1))
                                                sArg = CStr(.GetValue(0))
                                            End With
                                        End If

                                        If File.Exists(sArg) Then
                                            Dim oListIni As New INI.FileBase(sArg)
                                            ' The list file is used only when it loaded without
                                            ' errors. Its section is marked as INI.Typ.FixFoto
                                            ' before the "H" values are read. Every value that
                                            ' names an existing file is added to the batch.
                                            If oListIni.Error.Count() = 0 Then
                                                Dim oSec As INI.Section = oListIni.Item(sSectionName, True)
                                                oSec.INIType = INI.Typ.FixFoto
                                                Dim aValues As String() = oSec.Values("H")
                                                For iValue As Integer = 0 To aValues.GetUpperBound(0)
                                                    If File.Exists(aValues(iValue)) Then
                                                        Dim oValueFile As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(aValues(iValue))
                                                        If oValueFile IsNot Nothing Then aFiles.Add(oValueFile)
                                                    End If
                                                Next
                                            End If
                                        Else
                                            ' A missing list file only shows a popup; the
                                            ' remaining arguments are still processed.
                                            RenraRia.MessageBox.Message.ShowPopup(20, _Resources(ResourceIndex.CommandLineImageListFileNotFound) & "" & sArg, _Resources(ResourceIndex.CommandLineTitle), eIcon.Exclamation, eButton.Ok, eButton.None, "")
                                        End If

                                    Case Else
                                        Dim oArgFile As RenraRia.File.FileInfo = RenraRia.File.FileInfo.Create(.Item(iArg))
                                        If oArgFile IsNot Nothing Then
                                            aFiles.Add(oArgFile)
                                        Else
                                            Dim oDir As RenraRia.File.DirectoryInfo = RenraRia.File.DirectoryInfo.Create(.Item(iArg))
                                            If oDir IsNot Nothing Then aFiles.AddRange(oDir.GetFiles())
                                        End If
                                End Select
                            Next

                            ' An empty file list shows a popup and ends the process, so the batch
                            ' dialog never starts with zero files.
                            If aFiles.Count = 0 Then
                                RenraRia.MessageBox.Message.ShowPopup(20, _Resources(ResourceIndex.CommandLineNoFilesFound), _Resources(ResourceIndex.CommandLineTitle), eIcon.Information, eButton.Ok, eButton.None, "")
                                End
                            End If

                            Try
                                ' The process dialog runs while this thread pumps messages every
                                ' 100 ms until IsReady is set, and Using disposes it afterwards. A
                                ' NullReferenceException is ignored without a message and any
                                ' other exception is shown. In every case the process ends right
                                ' after, so batch mode never opens the main window.
                                Using dlgProcess As frmProcess = Batch.View.CreateProcessInstance(sSection, aFiles.ToArray)
                                    Do
                                        Application.DoEvents()
                                        System.Threading.Thread.Sleep(100)
                                    Loop Until dlgProcess.IsReady
                                End Using
                            Catch ex As NullReferenceException
                            Catch ex As Exception
                                MsgBox(ex.Message)
                            End Try
                            End

                            ' Aufzeichnung mit Parameter
                        Case "+"
                            ' The arguments after the switch become files or folders; a path that
                            ' matches neither is dropped. If at least one remains, FastDialog is
                            ' shown modally. Abort or Cancel ends the process. Any other result
                            ' loads PictureInfo and sets _FastDirectory when the first item is a
                            ' folder. With no usable items only _FastNoParam is set.
                            _DlgStart.SetState(_Resources(7)) ' [Aufnahme wird vorbereitet...]
                            Dim oList As New List(Of RenraRia.File.FileSystemInfo)

                            For lCount As Integer = 1 To .Count - 1
                                Select Case .Item(lCount).ToLower()
                                    Case "-5"
                                        AppFunctions.ProtocolSwitch(True)
                                    Case Else
                                        Dim oInfo As RenraRia.File.FileSystemInfo = RenraRia.File.FileInfo.Create(.Item(lCount))
                                        If Not (oInfo Is Nothing) Then
                                            oList.Add(oInfo)
                                        Else
                                            oInfo = RenraRia.File.DirectoryInfo.Create(.Item(lCount))
                                            If Not (oInfo Is Nothing) Then
                                                oList.Add(oInfo)
                                            End If
                                        End If
                                End Select
                            Next

                            If oList.Count <> 0 Then
                                _FastDialog = True
                                Try
                                    Using dlg As New FastDialog(oList.ToArray)
                                        _DlgStart.Hide()
                                        Select Case dlg.ShowDialog()
                                            Case DialogResult.Abort, DialogResult.Cancel
                                                End

                                            Case Else
                                                If TypeOf oList(0) Is RenraRia.File.DirectoryInfo Then
                                                    _FastDirectory = True
                                                End If
                                                Me.PictureInfo.LoadData()
                                        End Select
                                    End Using
                                Catch ex As ApplicationException
                                    ' An ApplicationException from the fast dialog is reported to
                                    ' the user, and the process then ends.
                                    RenraRia.MessageBox.Message.Show(Me, ex.Message, "", eIcon.Information, eButton.Ok, eButton.None, "") ' Auswahlliste im Verzeichnis {0} wurde nicht gefunden.
                                    End
                                End Try
                            Else
                                _FastNoParam = True
                            End If

                            oList.Clear()
                    End Select
                End If
            End With

            _DlgStart.SetState(_Resources(8)) ' [Basisdaten des Programms werden gesetzt...]
            ' The title is the product name, "!" and the version. When bit 0 of LicVersion is
            ' clear, a suffix with the number of days since the install date is appended; for
            ' example, LicVersion 2 gets the suffix and LicVersion 3 does not.
            Text = System.Windows.Forms.Application.ProductName & "!" & Application.ProductVersion
            If (AppFunctions.LicVersion And 1) = 0 Then Text &= "<ĥɐ͢ѥԡ" & DateDiff(DateInterval.Day, AppFunctions.InstallDate, Now).ToString
            ' mv_WindowsINIT is the store that later restores the layout of every control added to
            ' it. Both settings branches and the Finally block read its PropertySection, so it
            ' must be created before them.
            mv_WindowsINIT = New RenraRia.Initialization.InitClasses(Me, AppFunctions.PropertyFile(), "WPService", ToolStripManager)

            _DlgStart.SetState(_Resources(9)) ' [Eigenschaften-Klasse wird initialisiert...]
            RenraRia.Camera.LensDataSettings.PropertyFile = AppFunctions.PropertyFile()

            _DlgStart.SetState(_Resources(10)) ' [ContextMenu wird eingebunden...]
            ' A single EditContextMenu instance supplies the same ContextMenuStrip to all the text
            ' and combo inputs listed below.
            mv_ContextMenu = New RenraRia.ContextMenu.EditContextMenu(Nothing)
            With mv_ContextMenu
                txtHeadline.ContextMenuStrip = .ContextMenuStrip
                txtCaptionAbstract.ContextMenuStrip = .ContextMenuStrip
                txtSpecialInstructions.ContextMenuStrip = .ContextMenuStrip
                txtObjectName.ContextMenuStrip = .ContextMenuStrip
                txtcmbCity.ContextMenuStrip = .ContextMenuStrip
                txtcmbSubLocation.ContextMenuStrip = .ContextMenuStrip
                cmbCountryPrimaryLocationName.ContextMenuStrip = .ContextMenuStrip
                txtcmbProvinceState.ContextMenuStrip = .ContextMenuStrip
                txtSupplementalCategories.ContextMenuStrip = .ContextMenuStrip
                txtcmbWriterEditor.ContextMenuStrip = .ContextMenuStrip
                txtcmbCopyrightNotice.ContextMenuStrip = .ContextMenuStrip
                txtcmbCredit.ContextMenuStrip = .ContextMenuStrip
                txtcmbSource.ContextMenuStrip = .ContextMenuStrip
                txtcmbOriginalTransmissionReference.ContextMenuStrip = .ContextMenuStrip
                cmbCaptionAbstractFavorit.ContextMenuStrip = .ContextMenuStrip
                cmbSpecialInstructions.ContextMenuStrip = .ContextMenuStrip
            End With

            ' Export and e-mail are set up only when LicVersion is 0 or LicState is 1; otherwise
            ' the export tab is disposed, which also removes it from the tab control. bFTP becomes
            ' True only when every setup step succeeded. After an exception it stays False, and
            ' every later FTP registration is skipped.
            If ((AppFunctions.LicVersion = 0) OrElse (AppFunctions.LicState = 1)) Then
                _DlgStart.SetState(_Resources(11)) ' [EMail-Versand wird eingebunden...]
                Try
                    Dim sExportFile As String = Path.Combine(AppFunctions.PropertyPath(), "Export.cfg")

                    ' A missing Export.cfg is first created with the INIKey and then opened with
                    ' that same key.
                    If Not (File.Exists(sExportFile)) Then
                        With New INI.File(AppFunctions.INIKey)
                            .Create(sExportFile)
                        End With
                    End If

                    Dim oExportFile As New INI.File(sExportFile, AppFunctions.INIKey)
                    AppFunctions.LoadFTPControl(Me)

                    _FTPControl = AppFunctions.FTPControl
                    _FTPControl.PropertyFile = oExportFile

                    _FTPControl.ToolStrip.Tag = ""
                    _FTPControl.MenuInit()

                    If Not (String.IsNullOrEmpty(AppFunctions.LicEMail)) Then
                        _FTPControl.eMailAddress = AppFunctions.LicEMail
                    End If

                    bFTP = True
                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(Me, ex.Message, "", eIcon.None, eButton.Ok, eButton.None, "")
                End Try
            Else
                TabControl.TabPages("tabExport").Dispose()
            End If

            _DlgStart.SetState(_Resources(12)) ' [ToolStripContainer werden neu angelegt...]

            ' Every tool strip container is registered with the custom manager. The FTP container
            ' is registered only when the export setup succeeded.
            ToolStripManager.RegisterContainer(ToolStripContainer)
            ToolStripManager.RegisterContainer(IPTCToolStripContainer)
            ToolStripManager.RegisterContainer(ExifToolStripContainer)
            ToolStripManager.RegisterContainer(XMPToolStripContainer)
            ToolStripManager.RegisterContainer(ContactToolStripContainer)
            ToolStripManager.RegisterContainer(tsContainerICC)
            ToolStripManager.RegisterContainer(BatchToolStripContainer)
            ToolStripManager.RegisterContainer(SearchToolStripContainer)

            If bFTP Then ToolStripManager.RegisterContainer(_FTPControl.ToolStripContainer)

            _DlgStart.SetState(_Resources(13)) ' [Verzeichnisbaum wird aufgebaut...]

            ' The folder tree gets the property file, the path status field and, when export is
            ' active, the FTP control as a drop target.
            ViewFolder.PropertyFile = AppFunctions.PropertyFile()
            ViewFolder.Status = staPath
            If bFTP Then ViewFolder.DropHandlerAdd(_FTPControl)

            _DlgStart.SetState(_Resources(14)) ' [Datei- und Druckansicht wird initialisiert...]

            ' The file view ties together the list view, the folder tree, the status field and the
            ' progress bar. The connector, batch, search and program-start objects below all take
            ' mv_FileView, so it must be built first.
            mv_FileView = New Thumbnail.View(ViewList, ViewFolder, staFileView, ToolStripProgress)

            If bFTP Then
                mv_FileView.DropHandlerAdd(_FTPControl)
                mv_FileView.MenuHandlerAdd(_FTPControl.ExternContextMenu)
            End If

            mv_FileView.FileGroups = AppFunctions.FileGroups()

            ' Specials for Statuszeile as Contextcontrols
            RenraRia.Dialog.Routinen.Graphics.GenerateBackgroundImageBarOS(CaptionFileView, 0)

            _DlgStart.SetState(_Resources(15)) ' [IPTC-Daten-Eingabefenster wird initialisiert...]
            mv_Verbinder = New clsDateiVerbinder(mv_FileView, TabControl)
            mv_Verbinder.AddStatus(staFile, staDirty)
            mv_Verbinder.AddToolStrip(Toolzeile, ToolIPTC)

            _DlgStart.SetState(_Resources(16)) ' [Batchverarbeitung wird aktiviert...]
            mv_BatchView = New Batch.View(mv_FileView, TabControl.TabPages("tabBatch"), ToolStripBatchWork, ToolStripProgress, staFile)
            mv_SearchView = New Search.Formular(mv_FileView, TabControl.TabPages("tabSearch"), ToolStripSearchWork, ToolStripProgress, staFile)
            ' The same autocomplete control from the connector is handed to the search view and
            ' stored in AppFunctions, so all three share one instance.
            mv_SearchView.SetAutoComplete(mv_Verbinder.AutoCompleteControl())
            AppFunctions.AutoComplete = mv_Verbinder.AutoCompleteControl()

            _DlgStart.SetState(_Resources(17)) ' [Programmstartmenü wird aktiviert...]

            ' The program-start toolbar is created here and joined to the top panel at 648,24. Its
            ' "allowskin" tag is set before clsProgramStart receives it.
            _tsPrograms = New ToolStrip
            _tsPrograms.Name = ""
            _tsPrograms.Tag = "allowskin"
            _tsPrograms.ImageScalingSize = New Size(24, 24)
            _tsPrograms.Padding = New Padding(0, 0, 1, 0)
            ToolStripContainer.TopToolStripPanel.Join(_tsPrograms, 648, 24)

            mv_ProgramStart = New clsProgramStart(AppFunctions.PropertyFile(), _tsPrograms, mv_FileView)

            _DlgStart.SetState(_Resources(18)) ' [Garbage Collector wird aktiviert...]

            ' The thread created at the top starts only now, after the views and the program
            ' toolbar exist.
            mv_Thread.Start()

            _DlgStart.SetState(_Resources(19)) ' [Alte Properties werden geladen...]

            ' The recycle-bin choice is read with the default True and passed on to the file view.
            ' If reading fails, the empty Catch keeps the True set earlier.
            Try
                With AppFunctions.PropertyFile()
                    .SectionAdd(Me.Name, True)
                    With .Item(Me.Name, True)
                        _bEraseToRecycleBin = .KeyExt(Application.ProductName & "DialogModernStartTaskbarFileManipulation", True)
                        mv_FileView.DeleteToRecycleBin = _bEraseToRecycleBin
                    End With
                End With
            Catch
            End Try

            ' Arguments are read as folders or files only when no fast mode was selected above;
            ' otherwise the Else branch just loads the saved layout. Both branches add the same
            ' controls in the same order, so a control added to only one list gets its saved
            ' layout restored in only one start mode.
            If My.CommandLine.AlternativeCommandLine.Count > 0 AndAlso _
                    Not (_FastNoParam OrElse _FastDialog) Then
                _DlgStart.SetState(_Resources(20)) ' [Einstellungen werden geladen...]

                With mv_WindowsINIT
                    'Style Properties
                    .Add(_MyRenderer)
                    .Add(Statuszeile)
                    .Add(Toolzeile)
                    .Add(_tsPrograms)
                    .Add(Menuzeile)

                    .Add(ToolIPTC)
                    .Add(ToolStripExifView)
                    .Add(ToolStripXMPView)
                    .Add(ToolStripContactView)
                    .Add(ToolStripICCProfile)
                    .Add(ToolStripBatchWork)
                    .Add(ToolStripSearchWork)

                    If bFTP Then .Add(_FTPControl.ToolStrip)

                    .Add(SplitMaster)
                    .Add(SplitFile)
                    .Add(IPTCMaster)
                    .Add(ExifSplitContainer)
                    .Add(ExifDetailSplitContainer)
                    .Add(ExifTreeSplitContainer)
                    .Add(XMPSplitContainerMaster)
                    .Add(XMPSubSplitContainer)
                    .Add(SplitBatch)
                    .Add(SeekMaster)

                    .Add(mv_FileView)
                    .Add(txtCaptionAbstract)
                    .Add(txtSpecialInstructions)
                    .Add(Me.PictureInfo)     ' Thumbnail Splitter
                    .Add(grpObject)
                    .Add(grpHerkunft)
                    .Add(grpSeek)
                    .Add(grpSubjectCode)
                    .Add(grpCategory)
                    .Add(grpRights)
                    .Add(ExifMainGrid)
                    .Add(gridICCData)
                    .Add(GridXMP)
                    .Add(tlpIPTCLeft)
                    .Add(tlpIPTCRight)
                    If bFTP Then .Add(_FTPControl)

                    .Add(ToolTip)
                    .Load()
                End With

                _DlgStart.SetState(_Resources(21)) ' [Letzte Ansicht wird geladen...]

                Dim sOrdner As String = Nothing
                ' The first entry of sCmdLine decides what happens. An existing folder is selected
                ' in the tree. An existing file opens the files matching the view pattern.
                ' Anything else closes the form.
                Dim sCmdLine As String() = AnalyseArguments(sOrdner)

                If Directory.Exists(sCmdLine(0)) Then
                    _FastDirectory = True

                    ' The form is shown before Load runs again with the tab control's layout
                    ' suspended, and the argument folder is then selected in the tree.
                    Show()
                    TabControl.SuspendLayout()
                    mv_WindowsINIT.Load()
                    TabControl.ResumeLayout()
                    ViewFolder.SelectPath(sCmdLine(0), False)
                Else
                    If File.Exists(sCmdLine(0)) Then
                        ' Only files matching the file view pattern are kept. If any remain, the
                        ' folder panel is collapsed and _OnlyFilesCollapse records that this
                        ' collapse was made here.
                        sCmdLine = FilterPatternArguments(sCmdLine, mv_FileView.FilePattern)
                        If sCmdLine.Length > 0 Then
                            Show()
                            If Not (SplitFile.Panel1Collapsed = True) Then
                                SplitFile.Panel1Collapsed = True
                                _OnlyFilesCollapse = True
                            End If

                            mv_FileView.CreateItems(sCmdLine, sOrdner)

                        Else
                            Try
                                ' The splash is closed and the loop pumps messages until it is
                                ' really disposed. Setting it to Nothing in Finally makes the
                                ' Finally block at the end skip Ready.
                                If Not (_DlgStart.Disposing OrElse _DlgStart.IsDisposed) AndAlso _DlgStart.Visible Then
                                    _DlgStart.Hide()
                                    _DlgStart.Close()

                                    Do
                                        Application.DoEvents()
                                    Loop Until _DlgStart.IsDisposed
                                End If
                            Catch
                            Finally
                                _DlgStart = Nothing
                            End Try

                            ' The arguments are analysed again. A file named fotoabend.wmd,
                            ' compared without case (for example "FotoAbend.WMD"), has its
                            ' metadata loaded; any other file only shows the message that nothing
                            ' could be loaded.
                            sCmdLine = AnalyseArguments(Nothing)
                            Dim Uebergabe As Boolean = True

                            Select Case Path.GetFileName(sCmdLine(0)).ToLower
                                Case "fotoabend.wmd"
                                    LoadMetaDatenAuto(sCmdLine(0), False)
                                    Uebergabe = False
                            End Select

                            If Uebergabe Then RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNotSupportedFilePassed), "", eIcon.Information, eButton.Ok, eButton.None, "")   ' [Es konnten keine Daten erkannt oder geladen werden.]
                            Try
                                ' _NoSave is set before Close() so this start does not overwrite
                                ' saved settings. Exit Sub then still runs the Finally block.
                                _NoSave = True
                                Close()
                                Exit Sub
                            Catch ex As Exception
                                End
                            End Try
                            End
                        End If

                    Else
                        Try
                            ' Neither a folder nor a file: the splash is closed and the loop waits
                            ' for its disposal. The form is then closed without saving.
                            If Not (_DlgStart Is Nothing OrElse _DlgStart.Disposing OrElse _DlgStart.IsDisposed) AndAlso _DlgStart.Visible Then
                                _DlgStart.Hide()
                                _DlgStart.Close()

                                Do
                                    Application.DoEvents()
                                Loop Until _DlgStart.IsDisposed
                            End If
                        Catch
                        Finally
                            _DlgStart = Nothing
                        End Try
                        Try
                            _NoSave = True
                            Close()
                            Exit Sub
                        Catch
                            End
                        End Try
                    End If
                End If

            Else
                _DlgStart.SetState(_Resources(8)) ' [Basisdaten des Programms werden gesetzt...]

                With mv_WindowsINIT
                    'Style Properties
                    .Add(_MyRenderer)
                    .Add(Statuszeile)
                    .Add(Toolzeile)
                    .Add(_tsPrograms)
                    .Add(Menuzeile)

                    .Add(ToolIPTC)
                    .Add(ToolStripExifView)
                    .Add(ToolStripXMPView)
                    .Add(ToolStripContactView)
                    .Add(ToolStripICCProfile)
                    .Add(ToolStripBatchWork)
                    .Add(ToolStripSearchWork)

                    If bFTP Then .Add(_FTPControl.ToolStrip)

                    .Add(SplitMaster)
                    .Add(SplitFile)
                    .Add(IPTCMaster)
                    .Add(ExifSplitContainer)
                    .Add(ExifDetailSplitContainer)
                    .Add(ExifTreeSplitContainer)
                    .Add(XMPSplitContainerMaster)
                    .Add(XMPSubSplitContainer)
                    .Add(SplitBatch)
                    .Add(SeekMaster)

                    .Add(mv_FileView)
                    .Add(txtCaptionAbstract)
                    .Add(txtSpecialInstructions)
                    .Add(Me.PictureInfo)     ' Thumbnail Splitter
                    .Add(grpObject)
                    .Add(grpHerkunft)
                    .Add(grpSeek)
                    .Add(grpSubjectCode)
                    .Add(grpCategory)
                    .Add(grpRights)
                    .Add(ExifMainGrid)
                    .Add(gridICCData)
                    .Add(GridXMP)
                    .Add(tlpIPTCLeft)
                    .Add(tlpIPTCRight)
                    If bFTP Then .Add(_FTPControl)
                    .Add(ToolTip)
                    .Load()

                End With

                ' The splash message comes after Show(). Suspending and resuming the tab control
                ' and its first page makes their layout run once after the form has become
                ' visible.
                Show()         ' nach laden der properties erst die Anzeige zeigen!
                _DlgStart.SetState(_Resources(21)) ' [Letzte Ansicht wird geladen...]
                TabControl.SuspendLayout()
                TabControl.TabPages(0).SuspendLayout()
                TabControl.TabPages(0).ResumeLayout()
                TabControl.ResumeLayout()
            End If

            ' The "Preview" key names an item in the print button's drop-down. When no item has
            ' that name, Items returns Nothing, the TypeOf test fails and the button keeps its
            ' image and tooltip. When it is a ToolStripMenuItem, the button copies its image and
            ' tooltip and keeps the item in Tag.
            With mv_WindowsINIT.PropertySection
                Dim sTest As String = .KeyExt("Preview", "")
                If Not (String.IsNullOrEmpty(sTest)) Then

                    tsbPrintEx.Tag = tsbPrintEx.DropDown.Items(sTest)
                    If TypeOf (tsbPrintEx.Tag) Is ToolStripMenuItem Then
                        With CType(tsbPrintEx.Tag, ToolStripMenuItem)
                            tsbPrintEx.Image = .Image
                            tsbPrintEx.ToolTipText = .ToolTipText
                        End With
                    End If
                End If
            End With
        Finally
            ' Runs whenever the Try body finishes, exits through Exit Sub or throws. Ready is
            ' skipped only when the splash was already closed and set to Nothing.
            If _DlgStart IsNot Nothing Then _DlgStart.Ready()

            With mnuExpertMode
                .ForeColor = Color.White
                ' Expert mode is read with the default False. When it is on, the button turns
                ' green and every tab from index 2 on is enabled. When it is off, the button turns
                ' maroon, a selected tab above index 1 falls back to index 1, and all tabs from
                ' index 2 on are disabled. For example, with six tabs and tab 4 selected, tab 1
                ' becomes selected and tabs 2 to 5 are disabled.
                .Checked = mv_WindowsINIT.PropertySection.KeyExt(mnuExpertMode.Name, False)
                Select Case .Checked
                    Case True
                        .BackColor = Color.ForestGreen
                        .Text = _Resources(ResourceIndex.ExpertModeOn)

                        For ActualPagePos As Integer = 2 To TabControl.TabCount - 1
                            TabControl.TabPages(ActualPagePos).Enabled = True
                        Next

                    Case Else
                        .BackColor = Color.Maroon
                        .Text = _Resources(ResourceIndex.ExpertModeOff)

                        If TabControl.SelectedIndex > 1 Then TabControl.SelectedIndex = 1

                        ' manually disable the ToolStripButtons.
                        For ActualPagePos As Integer = 2 To TabControl.TabCount - 1
                            TabControl.TabPages(ActualPagePos).Enabled = False
                        Next
                End Select

            End With
        End Try
    End Sub

#End Region

End Class
