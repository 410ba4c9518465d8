Imports System.Threading
Imports Microsoft.WindowsAPICodePack.Taskbar


Partial Public Class frmProcess
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource


#Region "Localization"

#Region "ILocalizationResource"

    ''' <summary>
    ''' Returns the built-in fallback string table, keyed on the first two letters of the culture
    ''' name; Strings.Left returns the whole string when it is shorter. Both branches return 31
    ''' empty strings and set CultureSet to "", so the result does not depend on Culture.
    ''' SetCultureData indexes this array by ResourceIndex values, so it needs a slot for every enum
    ''' value.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal Culture As String, ByRef CultureSet As String) As String()
        Dim mCultureName As String = Strings.Left(Culture, 2)
        Dim Res() As String
        Select Case mCultureName
            Case ""
                Res = New String() {"", "", "", "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "", "",
                                    ""}
                CultureSet = ""

            Case Else
                Res = New String() {"", "", "", "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "", "",
                                    "", "", "", "", "", "", "", "", "", "",
                                    ""}
                CultureSet = ""
        End Select
        Return Res
    End Function

    ''' <summary>
    ''' Resource keys are the names of the ResourceIndex members in value order. The same list is
    ''' used to read INI sections and to match names in SetCultureData.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function
#End Region

    ''' <summary>
    ''' Loads the table for the application's current culture. It fetches the shared
    ''' LanguageResource, asks it for this class's INI section, and merges that section over the
    ''' built-in defaults. With no localization base or no section, it returns the defaults, and the
    ''' ByRef argument writes CultureSet ("") into _CurrentCultureName.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource

        Dim DataSection As INI.Section
        Dim CultureName As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then
            DataSection = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If DataSection IsNot Nothing Then
                _CurrentCultureName = CultureName
                ' Passing Nothing for the ByRef CultureSet discards what GetLocalResources writes
                ' back, so only the culture name recorded just above is kept.
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(DataSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Reports two culture names, and both are "".
    ''' </summary>
    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Dim Cultures(1) As String
        Cultures(0) = ""
        Cultures(1) = ""
        Return Cultures
    End Function

    ''' <summary>
    ''' Returns the culture recorded by the last successful load or set. Before that, both remaining
    ''' branches return "", whatever the application culture is.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("") Then Return ""
        Return ""
    End Function

    ''' <summary>
    ''' Returns the resource names with either the built-in table, when nothing is loaded yet, or a
    ''' clone of _Resources. Because of the clone, a caller that edits the returned Values array
    ''' cannot change the form's live table. The result is always True.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Resources() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Resources = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim CultureSet As String
            ' CultureSet is a local that only receives the ByRef output and is never read.
            Values = GetLocalResources(GetCurrentCultureName, CultureSet)
        Else
            Dim arr As Object = _Resources.Clone
            Values = DirectCast(arr, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the table from the defaults, then copies each value whose name parses as a
    ''' ResourceIndex member into the slot at that member's value. Unknown names are skipped, and
    ''' members that are not supplied keep their defaults. Values must have at least as many entries
    ''' as Resources.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Resources() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim Index() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim idx As ResourceIndex
        Dim Res() As String = GetLocalResources(CultureName, Nothing)
        For cnt As Integer = 0 To Resources.GetUpperBound(0)
            If [Enum].TryParse(Resources(cnt), idx) Then Res(idx) = Values(cnt)
        Next
        ' The culture name and the new table are stored even when no supplied name matched a
        ' member.
        _CurrentCultureName = CultureName
        _Resources = Res
        Return True
    End Function

    ''' <summary>
    ''' Switches culture by loading that culture's INI section over the "" defaults, and accepts
    ''' only a non-Nothing result. Otherwise it uses the built-in table, and the ByRef argument sets
    ''' _CurrentCultureName to "".
    ''' </summary>
    Private Sub SetCurrentCultureName(CultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        Dim DataSection As INI.Section
        If _LocalizationBase IsNot Nothing Then
            DataSection = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
            If DataSection IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(DataSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region


#Region "Properties"

    Public ReadOnly Property IsReady As Boolean
        Get
            Return _Ready
        End Get
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' Only raises mv_Stop. Processing ends when a loop that polls this flag notices it, not inside
    ''' this call.
    ''' </summary>
    Public Sub [Stop]()
        mv_Stop = True
    End Sub
    ''' <summary>
    ''' Runs after the form has closed and drops the references the form holds (error list, INI
    ''' properties, sequences, taskbar manager) so they can be collected.
    ''' </summary>
    Private Sub frmProcess_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        [Error].Clear()
        mv_INIProperty = Nothing
        ReDim mv_Sequences(-1)
        mv_Sequences = Nothing
        _tbm = Nothing
    End Sub

    ''' <summary>
    ''' Sets the stop flag, then blocks the UI thread for 200 ms so a worker that polls mv_Stop has
    ''' a short window to see it before the close goes on. The close is never cancelled here.
    ''' </summary>
    Private Sub frmProcess_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mv_Stop = True
        Thread.Sleep(200)
    End Sub

    ''' <summary>
    ''' Closes the form from any thread by passing CloseForm through Invoke. Exceptions, for example
    ''' when the window handle no longer exists, are swallowed so that a caller that finishes late
    ''' does not fail.
    ''' </summary>
    Public Sub SaveClose()
        Try
            Invoke(New InvokeWithNoParam(AddressOf CloseForm))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CloseForm()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the value onto the Windows taskbar button, with Progress.Maximum as the total. The
    ''' value must lie within the bar's Minimum..Maximum, or the progress bar setter throws. Taskbar
    ''' failures are ignored so they never stop processing.
    ''' </summary>
    Private Sub UpdateProgress(value As Integer)
        Progress.Value = value
        If _tbm IsNot Nothing Then
            Try
                _tbm.SetProgressValue(value, Progress.Maximum, Me.Handle)
            Catch
            End Try
        End If
    End Sub
    Private Sub UpdateStatus(Text As String)
        Status.Text = Text
    End Sub

    ''' <summary>
    ''' Enables or disables a control or tool strip item. A ToolStripProgressBar is shown or hidden
    ''' instead, and the taskbar progress is switched to Normal or NoProgress to match. The
    ''' ToolStripProgressBar test must stay ahead of the ToolStripItem test: the progress bar is
    ''' itself a ToolStripItem and would otherwise only be enabled.
    ''' </summary>
    Private Sub SetItemState(obj As Object, value As Boolean)
        If TypeOf obj Is Control Then
            DirectCast(obj, Control).Enabled = value
        ElseIf TypeOf obj Is ToolStripProgressBar Then
            DirectCast(obj, ToolStripProgressBar).Visible = value
            Try
                If value AndAlso _tbm IsNot Nothing Then
                    _tbm.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
                Else
                    _tbm.SetProgressState(TaskbarProgressBarState.NoProgress, Me.Handle)
                End If
            Catch
            End Try
        ElseIf TypeOf obj Is ToolStripItem Then
            DirectCast(obj, ToolStripItem).Enabled = value
        End If
    End Sub

    ''' <summary>
    ''' Identifies an escape sequence by its Windows code page number; 65001 is UTF-8. The three
    ''' functions below test 28591, 28605 and 10000 in the same way.
    ''' </summary>
    Private Function IsUtf8Sequence(ByVal Sequence As EscapeSequence) As Boolean
        Return Sequence.CodePage.Equals(65001)
    End Function

    Private Function IsLatin1Sequence(ByVal Sequence As EscapeSequence) As Boolean
        Return Sequence.CodePage.Equals(28591)
    End Function

    Private Function IsLatin9Sequence(ByVal Sequence As EscapeSequence) As Boolean
        Return Sequence.CodePage.Equals(28605)
    End Function

    Private Function IsMacRomanSequence(ByVal Sequence As EscapeSequence) As Boolean
        Return Sequence.CodePage.Equals(10000)
    End Function

    ''' <summary>
    ''' Applies one batch item to one IPTC variable. The first call for a variable loads its current
    ''' values into orgValues, copies them into newValues and sets IsLoaded. Later items for the
    ''' same variable then keep editing newValues, while orgValues holds the original state for
    ''' comparison.
    ''' </summary>
    Private Sub ApplyBatchItem(ByVal CurItem As Batch.BatchListItem, ByVal tagTIFF As RenraRia.Picture.Tiff, ByVal tagIPTC As IPTC, ByVal tagXMP As RenraRia.Picture.XMP.Document, ByVal XConv() As RenraRia.Picture.XMP.ConvertFrom, ByRef IsLoaded As Boolean, ByRef orgValues() As String, ByRef newValues() As String)
        If Not IsLoaded Then
            orgValues = TranslateIPTC2String(tagIPTC, CurItem.IPTCVariable, -1)
            If orgValues IsNot Nothing Then
                ReDim newValues(orgValues.GetUpperBound(0))
                Array.Copy(orgValues, newValues, orgValues.Length)
            Else
                ReDim newValues(-1)
            End If
            IsLoaded = True
        End If

        If TypeOf CurItem Is Batch.Transfer Then
            With DirectCast(CurItem, Batch.Transfer)
                Select Case .Direction
                    Case Batch.Direction.NoAction

                    Case Batch.Direction.ToExif
                        If newValues.Length > 0 Then
                            ' EXIF receives all the values as one string, joined with line feeds.
                            TranslateString2Exif(tagTIFF, .EXIF, String.Join(vbLf, newValues))
                        End If
                    Case Batch.Direction.ToIPTC
                        Dim ExifText As String = TranslateExif2String(tagTIFF, .EXIF, -1)
                        If ExifText Is Nothing Then Exit Sub
                        ' A semicolon takes priority over a comma: "a;b,c" gives {"a", "b,c"},
                        ' while "a,b" gives {"a", "b"}.
                        If ExifText.Contains(";") Then
                            Me.AddToStringArray(newValues, ExifText.Split(";"c))
                        ElseIf ExifText.Contains(",") Then
                            Me.AddToStringArray(newValues, ExifText.Split(","c))
                        Else
                            Me.AddToStringArray(newValues, {ExifText})
                        End If
                End Select
            End With

        ElseIf TypeOf CurItem Is Batch.ValueSet Then
            Dim Val As String = ReplaceTagVars(DirectCast(CurItem, Batch.ValueSet).Value, tagTIFF, tagIPTC, "")
            ' Filter keeps the entries that contain Val anywhere, ignoring case. A kept entry of
            ' the same length as Val is an equal entry, so Val is appended only when no equal
            ' value exists. For example, {"Sunset","sun"} with Val "Sun" keeps both entries; "sun"
            ' has length 3, so nothing is added.
            Dim nVals() As String = Filter(newValues, Val, True, CompareMethod.Text)
            If nVals Is Nothing Then Exit Sub
            Dim found As Boolean = True
            If nVals.Length > 0 Then
                For Cnt As Integer = 0 To nVals.GetUpperBound(0)
                    If nVals(Cnt).Length = Val.Length Then
                        found = False
                    End If
                Next
            End If
            If found = True Then
                ' ReDim Preserve to Length grows the array by one slot, which receives Val.
                ReDim Preserve newValues(newValues.Length)
                newValues(newValues.GetUpperBound(0)) = Val
            End If
            nVals = Nothing
        ElseIf TypeOf CurItem Is Batch.ValueReplace Then
            ' The search runs against orgValues, the state before this batch run, so a value added
            ' only by an earlier item does not trigger a replacement. The removal and the addition
            ' still act on newValues.
            If StringArrayContains(orgValues, DirectCast(CurItem, Batch.ValueReplace).SearchValue) Then
                RemoveFromStringArray(newValues, DirectCast(CurItem, Batch.ValueReplace).SearchValue)
                Me.AddToStringArray(newValues, {DirectCast(CurItem, Batch.ValueReplace).ReplaceValue})
            End If
        ElseIf TypeOf CurItem Is Batch.TransferXMP Then
            With DirectCast(CurItem, Batch.TransferXMP)
                Select Case .Parameter.Action
                    Case Batch.XMPAction.FromXMP
                        ' XMPString has the form section:key. The part before the first colon
                        ' picks the XMP section, and the part after it names the key whose values
                        ' are appended.
                        Dim s() As String = .Parameter.XMPString.Split(":"c)
                        If tagXMP.XMPItems.SectionExists(s(0)) Then
                            With tagXMP.XMPItems(s(0), True)
                                Me.AddToStringArray(newValues, .KeyArray(s(1)))
                            End With
                        End If
                    Case Batch.XMPAction.ToXMP, Batch.XMPAction.Delete
                        XMPTransfer(tagIPTC, tagTIFF, tagXMP, XConv, DirectCast(CurItem, Batch.TransferXMP))
                End Select
            End With
        End If
    End Sub
#End Region
End Class
