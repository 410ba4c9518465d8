Imports System.IO
Imports System.Runtime.InteropServices
Imports RenraRia.Localization

Public NotInheritable Class AboutBox
    Implements ILocalizationResource

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Localization"

    ''' <summary>
    ''' Looks up a text by enum value, which works because every table is kept in ResourceIndex
    ''' order.
    ''' </summary>
    Public Shared Function ResourceString(rs As ResourceIndex) As String
        Return _Resources(rs)
    End Function

    ''' <summary>
    ''' The member order is the array index into each string table, and the member names are the
    ''' keys in a language section, so adding or moving a member needs the same change in both
    ''' built-in tables.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        About
        Version
        LicenseHolder
        LicenseVersion
        AdditionalModule
        Unregistered
        DefinitionFile
        Update
        Signature
        OtherCopyrights
        IPTCRights
        Only
        Days
        EndOfTrialPeriod
    End Enum

    Public Shared Function GetLocalResources(ByVal Name As String, ByRef Culture As String) As String()
        ' Only the first two letters count, so "de-AT" and "de-CH" both get the German table,
        ' while "d", "" or "en-US" get English and set Culture to "".
        Dim cn As String = If(Name.Length < 2, Name, Name.Substring(0, 2))
        Select Case cn
            Case "de"
                Culture = "de"
                Return {"Über",
                    "Version",
                    "Lizenznehmer",
                    "Lizenztyp",
                    "Zusatzmodul",
                    "Nicht registriert",
                    "Definitionsdatei",
                    "Aktualisiert",
                    "Signatur",
                    "Weitere Urheberrechte",
                    "IPTC-Rechte",
                    "Nur",
                    "Tage",
                    "Zeitlich begrenzte Lizenz. Ablauf in"}
            Case Else
                Culture = ""
                Return {"About",
                    "Version",
                    "License holder",
                    "Licence version",
                    "Additional module",
                    "Unregistered",
                    "Definition file",
                    "Update",
                    "Signature",
                    "Other copyrights",
                    "IPTC rights",
                    "Only",
                    "Days",
                    "Time-limited license. Expiry in"}
        End Select
    End Function

    ''' <summary>
    ''' Shared with every AboutBox instance, so a culture switch affects all of them.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared ReadOnly _ResourceClassName As String = ""
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Runs during shared initialization, before any instance exists, so Load can index the table
    ''' at once.
    ''' </summary>
    Private Shared _Resources As String() = _GetResource()

    ''' <summary>
    ''' Prefers a section for the exact application culture and passes the built-in table for that
    ''' culture along with the enum names to the section loader.
    ''' </summary>
    Private Shared Function _GetResource() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim resourceDataSection As INI.Section
        Dim cn As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            resourceDataSection = _LocalizationBase.LoadResourceDataSection(cn, _ResourceClassName)
            If resourceDataSection IsNot Nothing Then
                _CurrentCultureName = cn
                Return LanguageResourceBase.LoadLocalizationFromSection(resourceDataSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cn, Nothing))
            End If
        End If
        ' The ByRef argument stores "de" or "" in _CurrentCultureName, so the built-in path also
        ' leaves the culture name set.
        Return GetLocalResources(cn, _CurrentCultureName)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The culture names that the built-in tables cover, with "" standing for English.
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"de", ""}
    End Function

    ''' <summary>
    ''' Before any culture is stored, the name is derived the same way as the built-in table choice,
    ''' using the "de" prefix.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        Dim cn As String = _CurrentCultureName
        If cn IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("de") Then
            Return "de"
        Else
            Return ""
        End If
    End Function

    Private Function GetCultureData(Culture As String, ByRef Section As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        Section = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            ' Hands out a copy, so the caller can edit Values without changing the live table
            ' until SetCultureData is called.
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    Private Function SetCultureData(Culture As String, Section As String(), Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        ' Set the culture resource. Localization resources are language dependent. 
        ' Use the specified Culture to specify this culture.

        Dim Names = [Enum].GetNames(GetType(ResourceIndex))
        Dim value As ResourceIndex
        ' Starts from the built-in table for Culture, so entries missing from Section keep their
        ' built-in text.
        Dim data As String() = GetLocalResources(Culture, Nothing)

        For n = 0 To Section.GetUpperBound(0)
            ' Only section names that parse as ResourceIndex are applied, and Values must be at
            ' least as long as Section.
            If [Enum].TryParse(Section(n), value) Then data(value) = Values(n)
        Next n
        _CurrentCultureName = Culture
        _Resources = data
        Return True
    End Function

    Private Sub SetCurrentCultureName(value As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim resourceDataSection As INI.Section
        If _LocalizationBase IsNot Nothing Then
            resourceDataSection = _LocalizationBase.LoadResourceDataSection(value, GetResourceClassName())
            If resourceDataSection IsNot Nothing Then
                ' The built-in English table is passed here whatever the requested culture is.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(resourceDataSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = value
                    Return
                End If
            End If
        End If
        ' When no section is found, or loading it yields Nothing, the built-in table is used and
        ' the ByRef argument sets _CurrentCultureName to "de" or "".
        _Resources = GetLocalResources(value, _CurrentCultureName)
    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Created in Load from the client size at that time and used by OnPaint for the whole client
    ''' area.
    ''' </summary>
    Private _AreaBrush As Drawing.Brush

#End Region

#Region "Events"

    Private Sub AboutBox_FormClosed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The exception is swallowed so that disposing works even when Load never created the
        ' brush.
        Try : _AreaBrush.Dispose() : Catch : End Try
        _AreaBrush = Nothing
    End Sub

    Private Sub AboutBox_Load(sender As Object, _EventArgs As EventArgs) Handles Me.Load
        Dim VersionText As String = ""
        ' The pointer size gives the process bitness: 4 bytes gives "x32-Version", 8 bytes gives
        ' "x64-Version".
        Try
            'Version ermitteln
            VersionText = "x" & (8 * Marshal.SizeOf(GetType(IntPtr))).ToString & "-Version"
        Catch
            Debugger.Break()
        End Try

        'Form einrichten
        Dim T As String
        ' Falls back to the assembly name without extension when no title is set, for example
        ' caption "About: MyApp x64-Version".
        If My.Application.Info.Title = "" Then
            T = Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName) & VersionText
        Else
            T = My.Application.Info.Title & VersionText
        End If
        Me.Text = _Resources(0) & ": " & T
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = _Resources(1) & ": " & My.Application.Info.Version.ToString & VersionText
        Me.LabelCopyright.Text = My.Application.Info.Copyright
        Me.LabelCompanyName.Text = My.Application.Info.CompanyName
        With TextBoxDescription
            .Text = My.Application.Info.Description
            .AppendText(Environment.NewLine & Environment.NewLine)
            ' A license version of 0 or less counts as unregistered, and then only that single
            ' word is shown.
            If AppFunctions.LicVersion > 0 Then
                .AppendText(_Resources(2) & ": " & AppFunctions.LicName)
                .AppendText(Environment.NewLine & _Resources(3) & ": " & CStr(AppFunctions.LicVersion))
                ' Bit 1 of the license state adds the additional-module line.
                If (AppFunctions.LicState And 1) <> 0 Then
                    .AppendText(Environment.NewLine)
                    .AppendText(_Resources(4) & ": " & "IxteRio Elevation")
                End If
            Else
                .AppendText(_Resources(5) & "")
            End If
            'Definitionsdatei
            Try
                ' Wrapped in Try, so a failure while reading the definition file leaves whatever
                ' lines were already appended and the rest of the text still follows.
                Dim DF As INI.File = AppFunctions.DefinitionFile()
                If DF IsNot Nothing Then
                    Dim DefFile As INI.Section = DF.Item("", True)
                    .AppendText(Environment.NewLine & Environment.NewLine)
                    .AppendText(_Resources(6) & ":" & Environment.NewLine)
                    .AppendText(_Resources(1) & ": " & DefFile.KeyExt("", "") & Environment.NewLine)
                    .AppendText(_Resources(7) & ": " & DefFile.KeyExt("", "") & Environment.NewLine)
                    .AppendText(_Resources(8) & ": " & DefFile.KeyExt("", "") & Environment.NewLine)
                End If
            Catch
            End Try
            .AppendText(Environment.NewLine)
            .AppendText(_Resources(9) & ":")
            .AppendText(Environment.NewLine)
            .AppendText(_Resources(10))
        End With

        'Fensterfarbe erstellen
        Dim ratio As Single = CSng(Math.Atan(Me.Height / Me.Width))
        ' The angle is Atan(Height/Width), for example about 0.64 for a form 400 wide and 300
        ' high.
        _AreaBrush = New Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.Yellow, Color.Goldenrod, ratio)

    End Sub

    ''' <summary>
    ''' Fills the gradient first and then calls the base class, so Paint handlers draw on top of it.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.FillRectangle(_AreaBrush, Me.ClientRectangle)
        MyBase.OnPaint(e)
    End Sub


    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' If no browser can be started, the address goes to the clipboard and a German message shows
    ''' the exception text.
    ''' </summary>
    Private Sub llabHomepage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llabHomepage.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example")
            llabHomepage.LinkVisited = True
        Catch ex As Exception
            Clipboard.SetText("http://www.vendor.example")
            RenraRia.MessageBox.Message.Show(Me, "Browser konnte nicht gestartet werden, die URL wurde deshalb in die Zwischenablage kopiert." _
                            & vbCrLf & ex.Message, "Programmstart nicht möglich",
                            RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same fallback as the homepage link, this time copying the mail address.
    ''' </summary>
    Private Sub llabeMail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llabeMail.LinkClicked
        Try
            System.Diagnostics.Process.Start("mailto:info@vendor.example")
            llabeMail.LinkVisited = True
        Catch ex As Exception
            Clipboard.SetText("info@vendor.example")
            RenraRia.MessageBox.Message.Show(Me, "Mailclient konnte nicht gestartet werden, die Mailadresse wurde deshalb in die Zwischenablage kopiert." _
                            & vbCrLf & ex.Message, "Programmstart nicht möglich",
                            RenraRia.MessageBox.eIcon.None, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Try
    End Sub

    ''' <summary>
    ''' Hands the license entry over to LicenseInput.Go.
    ''' </summary>
    Private Sub btnLizenz_Click(sender As Object, e As EventArgs) Handles btnLizenz.Click
        LicenseInput.Go()
    End Sub

#End Region

End Class
