' Shows HTML in a browser dialog with print, save-as and close buttons, and wraps that dialog in
' the HTML.Document class. The dialog's one localized string, the save-error message, lives in a
' shared array that is filled when the class is first used. It comes from a language resource
' section if one exists, or else from built-in texts, and the ILocalizationResource methods read,
' replace or reload that array. Document creates a dialog, loads a URI or raw text into its
' Browser and shows it modal or modeless. On Dispose it closes and disposes the dialog unless the
' form was already disposed.
Imports System.IO
Imports RenraRia.MessageBox
Imports RenraRia.Localization

Public Class HTMLShow
    Implements ILocalizationResource

#Region "Localization"
    Public Enum ResourceIndex
        DlgSaveAs
    End Enum
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Indexed by ResourceIndex and filled once by LoadResourceData when the shared fields
    ''' initialize, in declaration order, so _ResourceClassName is set before it is read.
    ''' </summary>
    Private Shared _Resources As String() = LoadResourceData()

    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef Name As String) As String()
        ' Matches on the first two letters, or the whole name if shorter: "az-Latn-AZ" gives "az"
        ' and the az text, while "en-US" gives "en", falls to Case Else and sets Name to an empty
        ' string.
        Select Case If(CultureName.Length < 2, CultureName, CultureName.Substring(0, 2))
            Case "az"
                Name = "az"
                Return {"Xətanı yazmaq üçün düymə"}
            Case Else
                Name = ""
                Return {"Button to save the error"}
        End Select
    End Function
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Merges values from the language resource section over the built-in defaults when a section
    ''' exists for the current culture, and records that culture; otherwise it returns the built-in
    ''' array and, through the ByRef argument, sets _CurrentCultureName to the matched code.
    ''' </summary>
    Private Shared Function LoadResourceData() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim UsingCultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim resSection As INI.Section = _LocalizationBase.LoadResourceDataSection(UsingCultureName, _ResourceClassName)
            If resSection IsNot Nothing Then
                _CurrentCultureName = UsingCultureName
                ' Fill the data of file to the resources
                Return LanguageResourceBase.LoadLocalizationFromSection(resSection, [Enum].GetNames(GetType(ResourceIndex)),
                                                                        GetLocalResources(UsingCultureName, Nothing))
            End If
        End If
        Return GetLocalResources(UsingCultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"az", ""}
    End Function
    Private Shared _CurrentCultureName As String
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Falls back to the application culture only while no culture has been recorded yet.
        Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith("az"), "az", ""))
    End Function
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' Hands out a copy so edits by the caller do not change the shared array.
            Values = _Resources.Clone
        End If
        Return True
    End Function
    ''' <summary>
    ''' Starts from the built-in texts for CultureName and overwrites each entry whose name matches
    ''' a ResourceIndex member; other names are skipped, and Values must have at least as many items
    ''' as Names.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim Res() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim NewRes() As String = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim idx As ResourceIndex
            If [Enum].TryParse(Names(i), idx) Then NewRes(idx) = Values(i)
        Next
        _CurrentCultureName = CultureName
        _Resources = NewRes
        Return True
    End Function
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim resSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
            If resSection IsNot Nothing Then
                ' Fill the data of file to the resources
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(resSection, [Enum].GetNames(GetType(ResourceIndex)),
                                                                              GetLocalResources(CultureName, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        ' Also sets _CurrentCultureName to "az" or an empty string through the ByRef argument.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub

#End Region

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Browser.ShowPrintDialog()
    End Sub

    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        Using sf As New SaveFileDialog
            With sf
                .AddExtension = True
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                If Browser.Url.AbsoluteUri <> "" Then
                    sf.FileName = System.IO.Path.GetFileName(Browser.Url.AbsolutePath)
                End If
                .RestoreDirectory = True
                .AutoUpgradeEnabled = True
                .DefaultExt = "html"
                .Filter = ""
                .CheckFileExists = False
                Select Case .ShowDialog
                    Case DialogResult.OK
                        Try
                            ' Writes the HTML source the browser currently holds, replacing any
                            ' existing file rather than appending.
                            My.Computer.FileSystem.WriteAllText(.FileName, Browser.DocumentText, False)
                        Catch ex As Exception
                            ' The resource text is the format string: {0} is a line break, {1} the
                            ' chosen file name and {2} the exception message.
                            RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.DlgSaveAs),
                                                  Environment.NewLine, .FileName, ex.Message), .Title,
                                                  eIcon.Exclamation, eButton.Ok, eButton.None, "")
                        End Try
                End Select
            End With
        End Using

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
Namespace HTML
    ''' <summary>
    ''' The HTML Document Class.
    ''' </summary>
    Public Class Document
        Implements IDisposable
        ''' <summary> The dialog instance to show documents</summary>
        Private WithEvents _Dlg As New HTMLShow
        ''' <summary>
        ''' Set from the form's Disposed event, since a modeless form is disposed when the user
        ''' closes it; Dispose then skips closing it again.
        ''' </summary>
        Private _bDlgDisposed As Boolean
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ''' <summary>
        ''' Create a new HTML Document Class and show it with <see cref="HTMLShow"/>.
        ''' </summary>
        ''' <param name="Document">The URI to the document</param>
        ''' <param name="Modal">Open this as modal dialog</param>
        Public Sub New(ByVal Document As Uri, Optional ByVal Modal As Boolean = False)
            ' Navigation starts before the form is shown, and when Modal is True the constructor
            ' does not return until the form closes.
            _Dlg.Browser.Navigate(Document)
            _Dlg.Text = _Dlg.Browser.DocumentTitle
            _Dlg.Browser.Update()
            Select Case Modal
                Case True
                    _Dlg.ShowDialog()
                Case Else
                    _Dlg.Show()
            End Select
        End Sub
        ''' <summary>
        ''' Create a new HTML Document Class and show it with <see cref="HTMLShow"/>.
        ''' </summary>
        ''' <param name="DocumentText">The TEXT to the document</param>
        ''' <param name="DocumentTitle">The title to the document</param>
        ''' <param name="Modal">Open this as modal dialog</param>
        Public Sub New(ByVal DocumentText As String,
                       Optional ByVal DocumentTitle As String = Nothing,
                       Optional ByVal Modal As Boolean = False)
            ' An empty or missing title falls back to the title found in the loaded HTML.
            _Dlg.Browser.DocumentText = DocumentText
            _Dlg.Browser.Update()
            If String.IsNullOrEmpty(DocumentTitle) Then
                _Dlg.Text = _Dlg.Browser.DocumentTitle
            Else
                _Dlg.Text = DocumentTitle
            End If
            Select Case Modal
                Case True
                    _Dlg.ShowDialog()
                Case Else
                    _Dlg.Show()
            End Select
        End Sub

        Public ReadOnly Property Disposed() As Boolean
            Get
                Return Me.disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Close and Dispose are each wrapped so a failure in one does not stop the other or
            ' escape Dispose.
            If Not Me.disposedValue Then
                If disposing Then
                    If Not _bDlgDisposed Then
                        Try
                            _Dlg.Close()
                        Catch
                        End Try
                        Try : _Dlg.Dispose() : Catch : End Try
                    End If
                End If
            End If
            ' Marked disposed even when called with disposing False, so later calls do nothing.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
        Private Sub _Dlg_Disposed(sender As Object, e As EventArgs) Handles _Dlg.Disposed
            _bDlgDisposed = True
        End Sub
    End Class
End Namespace
