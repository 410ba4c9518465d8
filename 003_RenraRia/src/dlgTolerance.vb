''' <summary>
''' A modal dialog edits a time span of 0 to 24 hours, held in a date/time picker as an offset from
''' Date.MinValue. The constructor and Tolerance setter load the span. OK stores the picker's time
''' of day, while Cancel keeps the start value, and the Tolerance getter picks between them by
''' DialogResult.
''' </summary>
Public Class dlgTolerance
    Protected _StartValue As TimeSpan
    Protected _ResultValue As TimeSpan

    Public Sub New(ByVal Tolerance As TimeSpan)

        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        timeToleranz.MinDate = Date.MinValue
        ' Values of 24 hours or more fall outside this range when assigned to the picker's Value.
        timeToleranz.MaxDate = Date.MinValue.AddHours(24)

        _StartValue = Tolerance
        _ResultValue = _StartValue
        timeToleranz.Value = Date.MinValue + Tolerance

    End Sub
    Private Sub OK_button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        ' TimeOfDay drops the day part, so a picker set to exactly MinDate plus 24 hours reads
        ' back as zero.
        _ResultValue = timeToleranz.Value.TimeOfDay
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property Tolerance As TimeSpan
        Get
            Select Case Me.DialogResult
                Case DialogResult.OK
                    Return _ResultValue
                Case DialogResult.Cancel
                    Return _StartValue
            End Select
            ' While DialogResult is still None, the live picker value is returned.
            If Not timeToleranz.IsDisposed Then
                Return timeToleranz.Value.TimeOfDay
            End If
            Return _StartValue
        End Get
        Set
            _StartValue = Value
            If Not timeToleranz.IsDisposed Then
                timeToleranz.Value = Date.MinValue + Value
            End If
        End Set
    End Property
End Class
