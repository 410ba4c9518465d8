Imports RenraRia.Dialog.Routinen.Graphics

Partial Public Class frmProcess
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Members take implicit values from zero in declaration order, so OutPutStart is 0 and
    ''' BylineTitleEmptyValue is 30. Inserting or reordering a member shifts the value of every
    ''' member after it.
    ''' </summary>
    Public Enum ResourceIndex
        OutPutStart
        OutPutErrorCharSetNotDefinied
        OutPutNoJob
        OutPutStop
        OutPutFileCannotBeLoad
        OutPutFileTypeNotSupported
        InvokeAbort
        InvokeReady
        ErrorFieldNotSupported
        ErrorTimeTranslation
        ErrorDataTranslation
        ErrorUnknownByteOrder
        ErrorInvalidTransferType
        ErrorNoValidLensLabeling
        ErrorWrongArgumentCount
        ErrorRational
        ErrorNoNumber
        ErrorDataTypIncompatibleToField
        LensFocalLengthExposureBinder
        SubRefValueNotValidEmpty
        SubRefIPRLengthInvalid
        SubRefWrongDataLengthCode
        SubRefCodeNotNumeric
        SubRefNoValidValue
        VeryHigh
        High
        Normal
        Low
        VeryLow
        ByLineEmptyValue
        BylineTitleEmptyValue
    End Enum

    ''' <summary>
    ''' Flattens an error into one line and passes it to the string overload of Ausgabe. The line
    ''' holds the numeric code shown by its Batch.ErrorCode name, then the description, the creator
    ''' and the cause, joined with no separator.
    ''' </summary>
    Private Sub Ausgabe(errorItem As ErrorSingle)
        Ausgabe("" & CType(errorItem.Number, Batch.ErrorCode).ToString() & "" & errorItem.Description & "" & errorItem.Creator & "" & errorItem.Cause.ToString() & "")
    End Sub

    ''' <summary>
    ''' Rebuilds mv_Sequences from the IPTC section of mv_INIProperty. When that object is Nothing
    ''' or the section is absent, mv_Sequences keeps whatever value it already had.
    ''' </summary>
    Private Sub LoadSequences()
        If mv_INIProperty IsNot Nothing AndAlso mv_INIProperty.SectionExists(My.Resources.IniSecIPTC) Then
            Dim section As INI.Section = mv_INIProperty.Item(My.Resources.IniSecIPTC, True)
            Dim keys As INI.Key() = section.KeyFind(My.Resources.IniKeyEscSeq, False)
            ' With no matching keys the upper bound is -1, so the array below is created empty and
            ' the loop does not run.
            Dim upper As Integer = keys.GetUpperBound(0)
            mv_Sequences = New EscapeSequence(upper) {}
            For index As Integer = 0 To upper
                ' The name of each sequence key, with the escape-sequence marker removed, is used
                ' to find its companion keys. At least three must be found, and values(0) must be
                ' numeric, or the indexing or CInt throws.
                Dim values As INI.Key() = section.KeyFind(Replace(keys(index).Name, My.Resources.IniKeyEscSeq, ""), False)
                mv_Sequences(index) = New EscapeSequence(values(2).Value, values(1).Value, CInt(values(0).Value), GetSequenceCode(keys(index).Value))
            Next
        End If
    End Sub

    'Calculate Sequence-Code
    Private Function GetSequenceCode(value As String) As String
        ' An empty or Nothing value gives an empty string rather than a lone ESC. Otherwise
        ' "2/5,4/7" becomes ESC followed by one character per item, read as high/low nibbles:
        ' 2*16+5 = 37 and 4*16+7 = 71, giving ESC, "%", "G".
        If String.IsNullOrEmpty(value) Then
            Return ""
        End If
        Dim codes As String() = value.Split(","c)
        Dim result As New System.Text.StringBuilder()
        result.Append(Chr(27))
        For index As Integer = 0 To codes.GetUpperBound(0)
            ' Every item needs a slash, since without one parts(1) is out of range and throws. Val
            ' reads non-numeric text as 0.
            Dim parts As String() = Split(codes(index), "/")
            result.Append(Chr(CInt(Val(parts(0)) * 16 + Val(parts(1)))))
        Next
        Return result.ToString()
    End Function


    Public Delegate Sub InvokeWithNoParam()
    Public Delegate Sub InvokeProgressValue(value As Integer)
    Public Delegate Sub InvokeEnableControl(obj As Object, value As Boolean)
    Public Delegate Sub InvokeAusgabe(Text As String)
    Public Delegate Sub ReadyEventHandler()

    ''' <summary>
    ''' Clears the wait flag and enables Pause in place of Start, so these two buttons are always in
    ''' opposite states. A failing taskbar call is swallowed so the click still completes.
    ''' </summary>
    Private Sub TSB_Start_Click(sender As Object, e As EventArgs) Handles TSB_Start.Click
        mv_Wait = False
        TSB_Start.Enabled = False
        TSC_Pause.Enabled = True
        If _tbm IsNot Nothing Then
            Try
                _tbm.SetProgressState(Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Normal, Me.Handle)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the Start handler: it sets the wait flag, swaps the two buttons back and shows the
    ''' paused taskbar state.
    ''' </summary>
    Private Sub TSC_Pause_Click(sender As Object, e As EventArgs) Handles TSC_Pause.Click
        mv_Wait = True
        TSB_Start.Enabled = True
        TSC_Pause.Enabled = False
        If _tbm IsNot Nothing Then
            Try
                _tbm.SetProgressState(Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.Paused, Me.Handle)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the stop flag and disables all three buttons, so none of these handlers can enable a
    ''' button again after a stop.
    ''' </summary>
    Private Sub TSC_Stop_Click(sender As Object, e As EventArgs) Handles TSC_Stop.Click
        mv_Stop = True
        TSB_Start.Enabled = False
        TSC_Pause.Enabled = False
        TSC_Stop.Enabled = False
        If _tbm IsNot Nothing Then
            Try
                _tbm.SetProgressState(Microsoft.WindowsAPICodePack.Taskbar.TaskbarProgressBarState.NoProgress, Me.Handle)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The combo index is cast straight to ThreadPriority (0 Lowest to 4 Highest), so the list
    ''' order must match; index 2 selects Normal. The change is ignored while mv_Thread is Nothing.
    ''' </summary>
    Private Sub TSC_Speed_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TSC_Speed.SelectedIndexChanged
        If mv_Thread IsNot Nothing Then
            mv_Thread.Priority = CType(TSC_Speed.SelectedIndex, Threading.ThreadPriority)
        End If
    End Sub

    Private Sub frmProcess_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ToolStrip.Tag = ""
        GenerateBackgroundImageBarOS(ToolStrip, 0)
        StatusStrip.Tag = ""
        GenerateBackgroundImageBarOS(StatusStrip, 0)
    End Sub

    ''' <summary>
    ''' KeyData must equal Ctrl+A exactly, so Ctrl+Shift+A is not handled.
    ''' </summary>
    Private Sub txtAusgabe_KeyDown(sender As Object, e As KeyEventArgs) Handles txtAusgabe.KeyDown
        Select Case e.KeyData
            Case Keys.Control Or Keys.A
                txtAusgabe.SelectAll()
        End Select
    End Sub

End Class
