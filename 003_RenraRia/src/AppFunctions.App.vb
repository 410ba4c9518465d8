Imports System.Globalization

''' <summary>
''' Die Programmfunktionen, die das Hauptfenster und seine Dialoge aufrufen: Einstellungsdatei und
''' Programmpfade, Hilfe, Definitionsdatei, Lizenz und Testzeit, Drucker, Exif-Zeichensatz.
''' </summary>
Partial Public Module AppFunctions

#Region "Einstellungen"

    ''' <summary>Name der Einstellungsdatei im Einstellungsordner.</summary>
    Private Const PROPERTYFILENAME As String = "Test.wpm"
    ''' <summary>Verknüpfung im Einstellungsordner auf eine Einstellungsdatei in einem anderen Ordner.</summary>
    Private Const PROPERTYLINKNAME As String = "IxteRio.lnk"
    ''' <summary>Name der Exif-Definitionsdatei im Einstellungsordner.</summary>
    Private Const DEFINITIONFILENAME As String = "Definition.ini"

    ''' <summary>Name der Werkzeugleiste der Exif-Ansicht des Hauptfensters.</summary>
    Public Const TOOLSTRIPNAME As String = "ToolStripExifView"

    Private _PropertyFile As INI.FileBase
    Private _DefinitionFile As INI.File

    ''' <summary>
    ''' Der Ordner der Einstellungen: neben dem Programm, wenn es von einem Wechseldatenträger
    ''' läuft, sonst ein eigener Ordner unter den Anwendungsdaten des Benutzers.
    ''' </summary>
    Public Function PropertyPath() As String
        Dim AppPath As String = My.Application.Info.DirectoryPath
        Dim Result As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.AssemblyName)
        Try
            Select Case My.Computer.FileSystem.GetDriveInfo(AppPath).DriveType
                Case IO.DriveType.Removable
                    Result = AppPath
                Case IO.DriveType.NoRootDirectory
                    Return ""
            End Select
        Catch
            ' Laufwerk nicht bestimmbar: die Anwendungsdaten gelten
        End Try
        If Not IO.Directory.Exists(Result) Then IO.Directory.CreateDirectory(Result)
        Return Result
    End Function

    ''' <summary>
    ''' Die Einstellungsdatei des Programms; beim ersten Aufruf geöffnet, wenn nötig angelegt. Liegt
    ''' im Einstellungsordner eine Verknüpfung, gilt die Datei, auf die sie zeigt.
    ''' </summary>
    Public Function PropertyFile() As INI.FileBase
        If _PropertyFile Is Nothing Then
            Dim Folder As String = PropertyPath()
            Dim FileName As String = IO.Path.Combine(Folder, PROPERTYFILENAME)
            Dim LinkName As String = IO.Path.Combine(Folder, PROPERTYLINKNAME)
            If IO.File.Exists(LinkName) Then
                Using Link As New ShellLink(LinkName)
                    If IO.File.Exists(Link.Target) Then FileName = Link.Target
                End Using
            End If
            If Not IO.File.Exists(FileName) Then
                Dim NewFile As New INI.FileBase()
                NewFile.Create(FileName)
            End If
            _PropertyFile = New INI.FileBase(FileName)
        End If
        Return _PropertyFile
    End Function

    ''' <summary>
    ''' Öffnet die Einstellungsdatei beim nächsten Zugriff neu, etwa nachdem sie in einen anderen
    ''' Ordner verlegt wurde.
    ''' </summary>
    Public Sub INIReLoad()
        _PropertyFile = Nothing
    End Sub

    ''' <summary>Ein Dateiname relativ zum Einstellungsordner als voller Pfad.</summary>
    Public Function ExpandPropertyFileName(ByVal FileName As String) As String
        Return IO.Path.Combine(PropertyPath(), FileName.TrimStart("\"c, "/"c))
    End Function

    ''' <summary>Die Hilfedatei des Programms (für HelpProvider.HelpNamespace).</summary>
    Public Function HelpProvider() As String
        Return IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & ".chm")
    End Function

    ''' <summary>
    ''' Die Exif-Definitionsdatei im Einstellungsordner, Nothing solange keine eingerichtet ist.
    ''' </summary>
    Public Function DefinitionFile() As INI.File
        If _DefinitionFile Is Nothing Then
            Dim FileName As String = IO.Path.Combine(PropertyPath(), DEFINITIONFILENAME)
            If IO.File.Exists(FileName) Then _DefinitionFile = New INI.File(FileName, INIKey)
        End If
        Return _DefinitionFile
    End Function

#End Region

#Region "Lizenz und Testzeit"

    Private Const LICENCESECTION As String = "Lizenz"
    Private Const INSTALLDATEKEY As String = "Installationsdatum"
    Private Const INSTALLDATEFORMAT As String = "yyyy-MM-dd"

    ''' <summary>Der Lizenznehmer.</summary>
    Public ReadOnly Property LicName As String
        Get
            Return WPLicens.Licence.Name
        End Get
    End Property

    ''' <summary>Die E-Mail-Adresse des Lizenznehmers.</summary>
    Public ReadOnly Property LicEMail As String
        Get
            Return WPLicens.Licence.EMail
        End Get
    End Property

    ''' <summary>Die Lizenzversion; 0 ohne Lizenz.</summary>
    Public ReadOnly Property LicVersion As Integer
        Get
            Return WPLicens.Licence.Version
        End Get
    End Property

    ''' <summary>Die Zusatzmodule der Lizenz (Bit 0: Zusatzmodul).</summary>
    Public ReadOnly Property LicState As Integer
        Get
            Return WPLicens.Licence.State
        End Get
    End Property

    ''' <summary>
    ''' Der Tag des ersten Starts, von dem an die Testzeit läuft. Beim ersten Start wird er in der
    ''' Einstellungsdatei festgehalten; ein Eintrag, der kein Datum ist, zählt als abgelaufen.
    ''' </summary>
    Public ReadOnly Property InstallDate As Date
        Get
            Dim Settings As INI.FileBase = PropertyFile()
            If Not Settings.SectionExists(LICENCESECTION) Then Settings.SectionAdd(LICENCESECTION, True)
            With Settings.Item(LICENCESECTION, True)
                Dim Value As String = .KeyExt(INSTALLDATEKEY, "")
                If Value.Length = 0 Then
                    .Key(INSTALLDATEKEY) = Date.Today.ToString(INSTALLDATEFORMAT, CultureInfo.InvariantCulture)
                    Settings.Save(False)
                    Return Date.Today
                End If
                Dim Result As Date
                If Date.TryParseExact(Value, INSTALLDATEFORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, Result) Then Return Result
                Return Date.MinValue
            End With
        End Get
    End Property

    ''' <summary>
    ''' True, solange das Programm arbeiten darf: mit einer Lizenz, sonst innerhalb der Testzeit von
    ''' Days Tagen ab dem ersten Start.
    ''' </summary>
    Public Function CheckForWork(ByVal Days As Integer) As Boolean
        If LicVersion > 0 Then Return True
        Dim Used As Long = DateDiff(DateInterval.Day, InstallDate, Date.Today)
        Return Used >= 0 AndAlso Used <= Days
    End Function

    ''' <summary>
    ''' Zeigt den Dialog zur Eingabe des Lizenzschlüssels und gibt True zurück, wenn der
    ''' eingegebene Schlüssel angenommen wurde.
    ''' </summary>
    Public Function LizenzDialog() As Boolean
        Using Dialog As New dlgLizenz(InstallDate)
            If Dialog.ShowDialog() <> DialogResult.OK Then Return False
            Return WPLicens.Licence.Register(Dialog.txtRegName.Text, Dialog.txtEMail.Text, Dialog.txtKey.Text)
        End Using
    End Function

#End Region

#Region "Drucker, Mail, Exif"

    ''' <summary>True, wenn ein gültiger Standarddrucker eingerichtet ist.</summary>
    Public Function CheckValidPrinter() As Boolean
        Try
            Return New Global.System.Drawing.Printing.PrinterSettings().IsValid
        Catch
            Return False
        End Try
    End Function

    ''' <summary>Die Bitbreite des Mailprogramms, das die Mail übernimmt (die des laufenden Prozesses).</summary>
    Public ReadOnly Property MailClientBitWidth As Integer
        Get
            Return 8 * IntPtr.Size
        End Get
    End Property

    ''' <summary>Zeichensatz, in dem Exif-Texte geschrieben werden.</summary>
    Public Enum ExifCharSet
        System
        UTF8
    End Enum

    ''' <summary>Der Zeichensatz, in dem Exif-Texte geschrieben werden (Schalter UTF8 im Hauptfenster).</summary>
    Public Property ExifWriteSupport As ExifCharSet = ExifCharSet.System

#End Region

End Module
