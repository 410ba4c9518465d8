''' <summary>
''' Die Programmfunktionen, die Teile des Hauptfensters halten: FTP- und
''' Kontakt-Ansicht, Dateigruppen und IPTC-Zeichensätze (Autovervollständigen und IPTC-Favoriten: AppFunctions.Image.vb).
''' </summary>
Partial Public Module AppFunctions

#Region "FTP- und Kontakt-Ansicht"

    Private _FTPControl As Global.FTPControl
    Private _VCardControl As Global.VCardControl

    ''' <summary>Die FTP-Ansicht des Hauptfensters, Nothing solange sie nicht geladen ist.</summary>
    Public ReadOnly Property FTPControl As Global.FTPControl
        Get
            Return _FTPControl
        End Get
    End Property

    ''' <summary>Legt die FTP-Ansicht an und setzt sie in die Registerkarte FTP des Hauptfensters.</summary>
    Public Sub LoadFTPControl(ByVal Owner As frmWPIPTC)
        If _FTPControl IsNot Nothing Then Return
        _FTPControl = New Global.FTPControl()
        _FTPControl.Name = "FTPControl"
        _FTPControl.Dock = DockStyle.Fill
        Owner.TabPageFTP.Controls.Add(_FTPControl)
    End Sub

    Public Sub DisposeFTPControl()
        If _FTPControl Is Nothing Then Return
        _FTPControl.Dispose()
        _FTPControl = Nothing
    End Sub

    ''' <summary>Die Kontakt-Ansicht des Hauptfensters, Nothing solange sie nicht geladen ist.</summary>
    Public ReadOnly Property VCardControl As Global.VCardControl
        Get
            Return _VCardControl
        End Get
    End Property

    ''' <summary>
    ''' Legt die Kontakt-Ansicht an und setzt sie in die Registerkarte Kontakt des Hauptfensters.
    ''' </summary>
    Public Sub LoadVCardControl(ByVal Owner As frmWPIPTC)
        If _VCardControl IsNot Nothing Then Return
        _VCardControl = New Global.VCardControl()
        _VCardControl.Dock = DockStyle.Fill
        Owner.ContactToolStripContainer.ContentPanel.Controls.Add(_VCardControl)
    End Sub

    Public Sub DisposeVCardControl()
        If _VCardControl Is Nothing Then Return
        _VCardControl.Dispose()
        _VCardControl = Nothing
    End Sub

#End Region

#Region "Dateigruppen"

    Private _FileGroups As Global.FileGroups

    ''' <summary>Die Dateigruppen der Dateiansicht, beim ersten Aufruf angelegt und aus den Einstellungen gelesen.</summary>
    Public Function FileGroups() As Global.FileGroups
        If _FileGroups Is Nothing Then _FileGroups = New Global.FileGroups() : _FileGroups.Load(PropertyFile())
        Return _FileGroups
    End Function

#End Region

#Region "IPTC-Zeichensätze"

    Private _IPTCEscapeSequences As EscapeSequence()

    ''' <summary>
    ''' Die Zeichensätze der IPTC-Daten: die in den Einstellungen eingerichteten, sonst die
    ''' Standardzeichensätze.
    ''' </summary>
    Public Function IPTCEscapeSequences() As EscapeSequence()
        If _IPTCEscapeSequences Is Nothing Then
            _IPTCEscapeSequences = PictureInfo.ReadSequences()
            If _IPTCEscapeSequences.Length = 0 Then _IPTCEscapeSequences = RenraRia.Metadata.IPTC.DefaultEscapeSequences()
        End If
        Return _IPTCEscapeSequences
    End Function

    ''' <summary>Liest die IPTC-Zeichensätze beim nächsten Zugriff neu aus den Einstellungen.</summary>
    Public Sub InitiateIPTCEscapeSequences()
        _IPTCEscapeSequences = Nothing
    End Sub

#End Region

End Module
