' Two editor classes bind a WPDateTimePicker and a CheckBox to IPTC tag data through BaseWorks,
' one for the date part and one for the time part. LoadFromIPTC copies the tags in mv_IPTCTags
' into the picker, converting by each tag's value type, and tints the picker MediumAquamarine when
' any tag is an IPTCImportTag. ReadFromDialog turns the picker back into mv_DialogValue, formatted
' for the value type of the tag numbered by mv_TagNr, before the base class takes over; SaveToIPTC
' runs that read first and then the base save. The flag mv_bInternWorks stays set while the class
' itself writes to the picker, so only other changes raised through DataChanged or DataChanging
' mark the editor dirty.
Imports RenraRia.Types

Public Class DateWorks
    Inherits BaseWorks

    ''' <summary>
    ''' Declared WithEvents so the KeyDown, DataChanged and DataChanging handlers below are wired to
    ''' this picker.
    ''' </summary>
    Private WithEvents mv_DateTime As WPDateTimePicker
    '******************************************************
    Public Sub New(TextField As WPDateTimePicker,
                   CheckBox As CheckBox)

        mv_DateTime = TextField
        ' The date editor shows the date spinner and calendar button; TimeWorks shows the time
        ' spinner and GMT box on its own picker instead.
        mv_DateTime.ShowDateSpin = True
        mv_DateTime.ShowMonthCalendarButton = True
        mv_ControlName = mv_DateTime.Name
        mv_CheckBox = CheckBox

        mv_Name = mv_DateTime.Name

    End Sub
    '******************************************************
    Public Overrides Sub LoadFromIPTC(Optional bForceLoad As Boolean = True)

        ' Skips the load when it is not forced and the editor holds unsaved changes, so a
        ' non-forced reload never overwrites them.
        If Not bForceLoad And mv_Dirty Then Exit Sub

        mv_bInternWorks = True
        Dim bFromPic As Boolean = False

        ' Every tag writes to the same picker, so the last tag of type String, Date or UTCDateTime
        ' that converts without error decides what is shown; with an empty array the loop does not
        ' run.
        For iIndex As Integer = 0 To mv_IPTCTags.GetUpperBound(0)
            Dim picParent As IPTCImportTag = TryCast(mv_IPTCTags(iIndex), IPTCImportTag)

            If Not picParent Is Nothing Then
                bFromPic = True

            End If

            Dim tag As IPTCTag = mv_IPTCTags(iIndex)
            Try
                Select Case mv_IPTCTags(iIndex).ValueType
                    Case IPTCValueType.String
                        ' String values go through Text and are parsed by the picker; a failed
                        ' conversion is swallowed by the Catch and the tag is skipped.
                        mv_DateTime.Text = CStr(tag.Value)
                    Case IPTCValueType.Date
                        mv_DateTime.Value = CDate(tag.Value)
                    Case IPTCValueType.UTCDateTime
                        mv_DateTime.Value = CType(tag.Value, UTCDateTime).DateTime
                    Case IPTCValueType.Integer, IPTCValueType.UShort, IPTCValueType.Byte
                        'hier nicht

                End Select
            Catch ex As Exception

            End Try
            tag = Nothing
        Next

        ' The dirty state is reset before the colour is chosen, so the import highlight is kept.
        If mv_Dirty Then Dirty = False
        If bFromPic Then
            mv_DateTime.BackColor = Color.MediumAquamarine
        Else
            mv_DateTime.BackColor = SystemColors.Window
        End If
        ' With no tags at all the picker is blanked; all exceptions from that,
        ' OutOfMemoryException included, are swallowed.
        If mv_IPTCTags.Length = 0 Then
            With mv_DateTime
                Try
                    .Text = String.Empty

                Catch oom_ex As OutOfMemoryException
                Catch ex As Exception
                End Try
            End With
        End If

        ' Cleared last, after every programmatic write, so later changes from outside this class
        ' set Dirty again.
        mv_bInternWorks = False

    End Sub
    '******************************************************
    Public Overrides Sub ReadFromDialog()

        'Read possible new value from Dialog
        ReDim mv_DialogValue(-1)

        With mv_DateTime
            Dim bEmpty As Boolean = .IsDateEmpty
            Select Case bEmpty
                Case True
                Case False
                    ' The output format follows the registered type of the target tag number pair,
                    ' not the type of the tags that were loaded.
                    Select Case IPTCTag.ValueType(mv_TagNr(0), mv_TagNr(1))
                        Case IPTCValueType.Date
                            ReDim mv_DialogValue(0)
                            ' ToShortDateString formats with the current culture's short date
                            ' pattern.
                            mv_DialogValue(0) = .Value.ToShortDateString()
                        Case IPTCValueType.String, IPTCValueType.Binary
                            ReDim mv_DialogValue(0)
                            mv_DialogValue(0) = .Item(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.Standard)
                        Case IPTCValueType.Integer, IPTCValueType.UShort, IPTCValueType.Byte, IPTCValueType.UTCDateTime
                            'Not possible

                    End Select
            End Select
        End With

        ' Called in every case, including an empty picker, where mv_DialogValue is left as a
        ' zero-length array.
        MyBase.ReadFromDialog()

    End Sub
    '******************************************************
    Public Overrides Sub SaveToIPTC()

        'Read from Dialog
        ReadFromDialog()
        'Save to IPTC
        If mv_DateTime.BackColor = Color.MediumAquamarine Then mv_DateTime.BackColor = SystemColors.Window

        ' Setting Dirty to False also pushes False into the picker's own Dirty flag before the
        ' base save runs.
        Dirty = False

        MyBase.SaveToIPTC()

    End Sub
    '******************************************************
    Public Overrides Sub SetValues(Values() As String, Optional ByVal bForce As Boolean = False)

        ' Uses And, not AndAlso, so both operands are evaluated; the value is applied only when
        ' forced or the CheckBox is checked.
        If Not bForce And Not mv_CheckBox.Checked Then Exit Sub

        Try
            With mv_DateTime
                Select Case Values.Length
                    Case 0
                        .Text = String.Empty
                    Case Else
                        ' Only the first value is used; extra entries are ignored.
                        .Text = Values(0)

                End Select

                ' Set only if the text assignment succeeded; any exception, including a Nothing
                ' array, skips it silently.
                Dirty = True

            End With
        Catch ex As Exception

        End Try

    End Sub
    '******************************************************
    Public Overrides Sub Clear()

        ' The base class is cleared first; the picker is then blanked with mv_bInternWorks set, so
        ' its change events do not mark the editor dirty again.
        MyBase.Clear()
        If mv_DateTime.BackColor = Color.MediumAquamarine Then mv_DateTime.BackColor = SystemColors.Window
        mv_bInternWorks = True

        With mv_DateTime
            Try
                .Text = String.Empty

            Catch oom_ex As OutOfMemoryException
            Catch ex As Exception

            End Try
        End With

        If mv_Dirty Then Dirty = False
        mv_bInternWorks = False

    End Sub
    '******************************************************
    Public Overrides Property Dirty As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(value As Boolean)
            ' The picker's own Dirty flag is kept in step with this editor's; a False value also
            ' removes the import highlight before the base property is updated.
            mv_DateTime.Dirty = value
            If Not value Then
                Dim bClr As Boolean = (mv_DateTime.BackColor = Color.MediumAquamarine)
                If bClr Then
                    mv_DateTime.BackColor = SystemColors.Window

                End If
            End If
            MyBase.Dirty = value
        End Set
    End Property
    '******************************************************
    Private Sub mv_DateTime_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_DateTime.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                e.Handled = True
                e.SuppressKeyPress = True
                ' Enter moves focus forward to the next tab stop in the parent, searching nested
                ' controls and without wrapping, and SuppressKeyPress keeps the picker from also
                ' handling the key.
                mv_DateTime.Parent.SelectNextControl(CType(mv_DateTime, Control), True, True, False, False)

        End Select

    End Sub
    '******************************************************
    Private Sub mv_DateTime_DataChanged(sender As Control) Handles mv_DateTime.DataChanged, mv_DateTime.DataChanging

        ' One handler serves both DataChanged and DataChanging; changes made while mv_bInternWorks
        ' is set are not counted as edits.
        If Not mv_bInternWorks Then
            Dirty = True

        End If

    End Sub
    '******************************************************
    Public Overrides Sub BeginUpdate()
        ' Must be paired with EndUpdate, which calls ResumeLayout on the same picker.
        mv_DateTime.SuspendLayout()

    End Sub
    '******************************************************
    Public Overrides Sub EndUpdate()
        mv_DateTime.ResumeLayout()

    End Sub
    '******************************************************
End Class
''' <summary>
''' Same workflow as DateWorks for the time part, with the UTC offset carried in the picker's
''' TimeZone.
''' </summary>
Public Class TimeWorks
    Inherits BaseWorks

    Private WithEvents mv_Time As WPDateTimePicker
    '******************************************************
    Public Sub New(TextField As WPDateTimePicker,
                   CheckBox As CheckBox)


        mv_Time = TextField
        mv_Time.ShowTimeSpin = True
        mv_Time.ShowGMTComboBox = True
        mv_ControlName = mv_Time.Name
        mv_CheckBox = CheckBox

        mv_Name = mv_Time.Name

    End Sub
    '******************************************************
    Public Overrides Sub LoadFromIPTC(Optional bForceLoad As Boolean = True)

        If Not bForceLoad And mv_Dirty Then Exit Sub

        mv_bInternWorks = True

        ' A tag whose value fails to convert is skipped, and the earlier value stays. The
        ' dirty reset and flag reset below still run.
        Try
            Dim bFromPic As Boolean = False

            For iIndex As Integer = 0 To mv_IPTCTags.GetUpperBound(0)
                Dim picParent As IPTCImportTag = TryCast(mv_IPTCTags(iIndex), IPTCImportTag)

                If Not picParent Is Nothing Then
                    bFromPic = True

                End If

                Dim tag As IPTCTag = mv_IPTCTags(iIndex)
                Try
                Select Case mv_IPTCTags(iIndex).ValueType
                    Case IPTCValueType.String
                        ' A String tag is written through the picker's indexer in the IPTCTime
                        ' format rather than through Text.
                        mv_Time(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime) = CStr(tag.Value)
                    Case IPTCValueType.Date
                        mv_Time.Value = CDate(tag.Value)
                    Case IPTCValueType.UTCDateTime
                        Try

                            ' Value and TimeZone are both taken from the same UTCDateTime object;
                            ' a failed cast is swallowed by the inner Catch and the tag is
                            ' skipped.
                            Dim UTTimeValue As UTCDateTime = CType(tag.Value, UTCDateTime)
                            mv_Time.Value = UTTimeValue.DateTime
                            mv_Time.TimeZone = UTTimeValue.UTC
                            UTTimeValue = Nothing

                        Catch

                        End Try

                    Case IPTCValueType.Integer, IPTCValueType.UShort, IPTCValueType.Byte
                        'Do nothing

                End Select
                Catch ex As Exception

                End Try
                tag = Nothing
            Next

            ' With no tags the IPTCTime item is set to vbNullString so the picker shows no time.
            If mv_IPTCTags.Length = 0 Then mv_Time(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime) = vbNullString

            If mv_Dirty Then Dirty = False
            If bFromPic Then
                mv_Time.BackColor = Color.MediumAquamarine
            Else
                mv_Time.BackColor = SystemColors.Window
            End If

        Catch ex As Exception

        End Try
        ' The reset runs again after the outer Try, so the dirty state is cleared even when an
        ' exception skipped the reset inside it.
        If mv_Dirty Then Dirty = False
        mv_bInternWorks = False

    End Sub
    '******************************************************
    Public Overrides Sub ReadFromDialog()

        'Read possible new value from Dialog
        ReDim mv_DialogValue(-1)

        With mv_Time
            Dim bEmpty As Boolean = .IsTimeEmpty
            Select Case bEmpty
                Case True
                Case False
                    ' Only String and UTCDateTime targets produce a value, both from the picker's
                    ' Text; a Date target leaves mv_DialogValue empty.
                    Select Case IPTCTag.ValueType(mv_TagNr(0), mv_TagNr(1))
                        Case IPTCValueType.Date
                            'Not possible
                        Case IPTCValueType.String
                            ReDim mv_DialogValue(0)
                            mv_DialogValue(0) = .Text
                        Case IPTCValueType.UTCDateTime
                            ReDim mv_DialogValue(0)
                            mv_DialogValue(0) = .Text
                        Case IPTCValueType.Integer, IPTCValueType.UShort, IPTCValueType.Byte
                            'Not possible

                    End Select
            End Select
        End With

        MyBase.ReadFromDialog()

    End Sub
    '******************************************************
    Public Overrides Sub SaveToIPTC()

        'Read from Dialog
        ReadFromDialog()
        'Save to IPTC
        If mv_Time.BackColor = Color.MediumAquamarine Then mv_Time.BackColor = SystemColors.Window

        Dirty = False

        MyBase.SaveToIPTC()

    End Sub
    '******************************************************
    Public Overrides Function GetValues(Optional bForce As Boolean = False) As String()

        ' Returns Nothing when skipped, but an empty array when there is no value, so callers can
        ' tell a skipped field from an empty one.
        If Not bForce AndAlso Not mv_CheckBox.Checked Then Return Nothing
        ReadFromDialog()

        Dim dialogValues() As String = mv_DialogValue
        If dialogValues Is Nothing OrElse mv_DialogValue.Length = 0 Then Return New String(-1) {}
        Dim ret(0) As String
        ' Keeps the characters from index 11 on; for example a 19-character value yields its last
        ' 8. A value shorter than 11 characters makes Substring throw, and nothing here catches
        ' it.
        ret(0) = mv_DialogValue(0).Substring(11)
        Return ret

    End Function
    '******************************************************
    Public Overrides Sub SetValues(Values() As String, Optional ByVal bForce As Boolean = False)

        If Not bForce And Not mv_CheckBox.Checked Then Exit Sub

        With mv_Time
            Select Case Values.Length
                Case 0
                    .Item(RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime) = String.Empty
                Case Else
                    ' Values(0) is parsed by the UTCDateTime constructor; there is no Try here, so
                    ' a parse failure reaches the caller, unlike in DateWorks.SetValues.
                    Dim Time As UTCDateTime = New UTCDateTime(Values(0))
                    mv_Time.Value = Time.DateTime
                    mv_Time.TimeZone = Time.UTC
                    Time = Nothing
            End Select
            ' Runs for both branches, so clearing through SetValues also marks the editor dirty.
            Dirty = True
        End With

    End Sub
    '******************************************************
    Public Overrides Sub Clear()

        MyBase.Clear()
        mv_bInternWorks = True

        Dim bClr As Boolean
        With mv_Time
            ' The import highlight is removed before the text is cleared; mv_bInternWorks keeps
            ' the clear from raising Dirty.
            bClr = (.BackColor = Color.MediumAquamarine)
            If bClr Then
                .BackColor = SystemColors.Window
            End If
            .Text = String.Empty
        End With

        If mv_Dirty Then Dirty = False
        mv_bInternWorks = False

    End Sub
    '******************************************************
    Public Overrides Property Dirty As Boolean
        Get
            Return mv_Dirty
        End Get
        Set(value As Boolean)
            ' Unlike DateWorks, the base property is updated before the picker's own flag and the
            ' highlight.
            MyBase.Dirty = value
            mv_Time.Dirty = value
            If Not value Then
                Dim bClr As Boolean = (mv_Time.BackColor = Color.MediumAquamarine)
                If bClr Then
                    mv_Time.BackColor = SystemColors.Window

                End If
            End If
        End Set
    End Property
    '******************************************************
    Private Sub mv_Time_KeyDown(sender As Object, e As KeyEventArgs) Handles mv_Time.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                e.Handled = True
                e.SuppressKeyPress = True
                ' Same Enter handling as DateWorks, but the sender is used as the starting
                ' control.
                mv_Time.Parent.SelectNextControl(CType(sender, Control), True, True, False, False)

        End Select

    End Sub
    '******************************************************
    Private Sub mv_Time_DataChanged(sender As Control) Handles mv_Time.DataChanged, mv_Time.DataChanging

        ' One handler serves both DataChanged and DataChanging; changes made while mv_bInternWorks
        ' is set are not counted as edits.
        If Not mv_bInternWorks Then
            Dirty = True

        End If

    End Sub
    '******************************************************
    Public Overrides Sub BeginUpdate()
        ' Must be paired with EndUpdate, which calls ResumeLayout on the same picker.
        mv_Time.SuspendLayout()

    End Sub
    '******************************************************
    Public Overrides Sub EndUpdate()
        mv_Time.ResumeLayout()

    End Sub
    '******************************************************
End Class
