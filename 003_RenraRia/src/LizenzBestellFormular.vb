' Drives a license order dialog in which the buyer fills in person, payment and transport details
' in sequence, and localizes its label and message texts. A shared string array indexed by
' ResourceIndex holds these texts; it is filled once when the type is first used and replaced
' through the ILocalizationResource members when the culture changes. Leave handlers colour each
' text box green or dark red, and TestPerson and TestPayment read those colours back to decide
' whether to enable the next group box. The OK button is enabled only when both tests pass.
' Validating handlers cancel focus changes and show a message for empty or malformed input.
Imports System.ComponentModel

Public Class LizenzBestellFormular
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Taken from the localization framework on first load and reused whenever the culture is
    ''' switched; when it is Nothing, only the built-in default texts are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _CurrentCultureName As String
    ''' <summary>
    ''' Stays False until the Shown handler has finished, so TestPerson and TestPayment return False
    ''' and change nothing while the form is still being set up.
    ''' </summary>
    Private _bShown As Boolean = False

    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Runs LoadResources during shared initialization; it must stay declared after
    ''' _ResourceClassName, because shared fields initialize in declaration order and LoadResources
    ''' reads that name.
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' Returns the built-in default texts, nine entries in ResourceIndex order, choosing between
    ''' two sets by the first two characters of cultureName, and reports the chosen culture through
    ''' the ByRef argument. cultureName must have at least two characters, or Substring throws.
    ''' </summary>
    Public Shared Function GetLocalResources(cultureName As String, ByRef currentCultureName As String) As String()
        Dim resources As String()
        If cultureName.Substring(0, 2) = "" Then
            resources = New String() {"", "", "", "", "", "", "", "", ""}
            currentCultureName = ""
        Else
            resources = New String() {"", "", "", "", "", "", "", "", ""}
            currentCultureName = ""
        End If
        Return resources
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Looks up a localization section for the application culture; if one exists, values found
    ''' there override the defaults by enum name and the culture is recorded. Otherwise the defaults
    ''' are returned and GetLocalResources writes _CurrentCultureName through its ByRef argument.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim section As INI.Section
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = cultureName
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
            End If
        End If
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    ''' <summary>
    ''' Falls back to a value chosen from the application culture's prefix while no culture has been
    ''' recorded yet.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("") Then
                Return ""
            Else
                Return ""
            End If
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' Hands out a clone so that a caller editing Values does not alter the texts the form is
    ''' displaying; names always follow ResourceIndex order, so names(i) labels Values(i).
    ''' </summary>
    Private Function GetCultureData(cultureName As String, ByRef names As String(), ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources IsNot Nothing Then
            Values = DirectCast(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the defaults for cultureName and overwrites only the entries whose names parse
    ''' as ResourceIndex members; unknown names are skipped. Values must have at least as many
    ''' entries as names. The new array replaces _Resources, but visible labels change only at the
    ''' next cmbUsing selection.
    ''' </summary>
    Private Function SetCultureData(cultureName As String, names As String(), Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim resources As String() = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To names.GetUpperBound(0)
            Dim index As ResourceIndex
            If [Enum].TryParse(Of ResourceIndex)(names(i), index) Then
                resources(index) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = resources
        Return True
    End Function

    Private Sub SetCurrentCultureName(cultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If section IsNot Nothing Then
                ' The section's values are laid over a fresh default array, so any entry the
                ' section lacks keeps its default text.
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        ' Used when there is no localization base or no section for cultureName; GetLocalResources
        ' sets _CurrentCultureName through its ByRef argument.
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to 0 raises cmbUsing_SelectedIndexChanged, which fills the name
    ''' labels. _bShown is set last, so the tests stay inert until the form is visible and a
    ''' selection exists.
    ''' </summary>
    Private Sub LizenzBestellFormular_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim index As Integer = cmbUsing.SelectedIndex
        Select Case index
            Case -1
                cmbUsing.SelectedIndex = 0
        End Select
        cmbUsing.Select()
        _bShown = True
    End Sub

    ''' <summary>
    ''' Hides the form rather than closing it, so the caller can still read the entered fields after
    ''' ShowDialog returns.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Index 0 disables the US-ID field and uses the person-name label texts (entries 0 and 1).
    ''' Index 1 enables it and uses the company texts (entries 2 and 3). Any other index leaves the
    ''' controls unchanged.
    ''' </summary>
    Private Sub cmbUsing_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUsing.SelectedIndexChanged
        Select Case DirectCast(sender, ComboBox).SelectedIndex
            Case 0
                labUSIDCode.Enabled = False
                txtUSIDCode.Enabled = False
                labNameFirma.Text = _Resources(0)
                labFirstNameContactName.Text = _Resources(1)
            Case 1
                labUSIDCode.Enabled = True
                txtUSIDCode.Enabled = True
                labNameFirma.Text = _Resources(2)
                labFirstNameContactName.Text = _Resources(3)
        End Select
    End Sub

    Private Sub grpPerson_Leave(sender As Object, e As EventArgs) Handles grpPerson.Leave
        TestPerson()
    End Sub

    ''' <summary>
    ''' Walks the controls of the first child of grpPerson, which must be a TableLayoutPanel. Any
    ''' enabled TextBox or NumericUpDown whose background is not green makes the group invalid. A
    ''' valid group enables grpPayment, preselects the first payment type and moves focus there; an
    ''' invalid group disables payment again.
    ''' </summary>
    Public Function TestPerson() As Boolean
        If Not _bShown Then Return False
        Dim bValid As Boolean = True

        If grpPerson.Controls.Count > 0 Then
            Dim tlp As Windows.Forms.TableLayoutPanel = grpPerson.Controls(0)
            Dim ctrl As Control
            For Each ctrl In tlp.Controls
                If TypeOf ctrl Is TextBox OrElse TypeOf ctrl Is NumericUpDown Then
                    If ctrl.Enabled And ctrl.BackColor <> Color.Green Then
                        ' The US-ID box never blocks the group, whatever its colour.
                        If ctrl IsNot txtUSIDCode Then
                            If ctrl Is txtCountry Then
                                Dim language As String = My.Application.Culture.Name
                                ' A country box that is not green is tolerated only when the
                                ' culture name ends in "AT", compared case-insensitively; for
                                ' example "de-AT" passes and "de-DE" fails.
                                If language.Substring(language.Length - 2, 2).Equals("AT", StringComparison.InvariantCultureIgnoreCase) Then
                                    language = Nothing
                                Else
                                    bValid = False
                                    Exit For
                                End If
                            Else
                                bValid = False
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next ctrl
            If bValid Then
                grpPayment.Enabled = True
                If cmbType.SelectedIndex = -1 Then
                    cmbType.SelectedIndex = 0
                End If
                cmbType.Select()
            Else
                grpPayment.Enabled = False
            End If
            tlp = Nothing
        End If

        Return bValid
    End Function

    ''' <summary>
    ''' Marks the box's validity by colour, which is the state TestPerson reads, so this must run
    ''' before the test is called.
    ''' </summary>
    Private Sub TextBox_Leave(sender As Object, e As EventArgs) Handles txtCountry.Leave, txtFirstName.Leave, txtName.Leave, txtPLZ.Leave, txtStreet.Leave, txtCity.Leave
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            tb.BackColor = Color.DarkRed
            tb.ForeColor = Color.Yellow
        Else
            tb.BackColor = Color.Green
            tb.ForeColor = Color.White
        End If
        tb = Nothing
        TestPerson()
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the empty box until something is typed; the message text comes
    ''' from entry 4.
    ''' </summary>
    Private Sub TextBox_Validating(sender As Object, e As CancelEventArgs) Handles txtCountry.Validating, txtFirstName.Validating, txtName.Validating, txtStreet.Validating, txtCity.Validating
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            e.Cancel = True
            RenraRia.MessageBox.Message.Show(_Resources(4), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If
        tb = Nothing
    End Sub

    Private Sub txtPLZ_Validating(sender As Object, e As CancelEventArgs) Handles txtPLZ.Validating
        Dim tb As TextBox = DirectCast(sender, TextBox)
        ' The box must be non-empty and its trimmed text must pass IsNumeric, so " 1234 " passes
        ' and "12a4" fails with the entry 5 message.
        If String.IsNullOrEmpty(tb.Text) OrElse Not IsNumeric(tb.Text.Trim) Then
            e.Cancel = True
            RenraRia.MessageBox.Message.Show(_Resources(5), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If
        tb = Nothing
    End Sub

    Private Sub txtPLZ_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPLZ.KeyPress
        Dim tb As TextBox = DirectCast(sender, TextBox)
        ' Lets only the digits 0 to 9 (codes 48 to 57) and backspace (8) through; every other key
        ' is swallowed.
        Select Case AscW(e.KeyChar)
            Case 48 To 57
            Case 8
            Case Else
                e.Handled = True
        End Select
        tb = Nothing
    End Sub

    Private Sub txtEMail_Leave(sender As Object, e As EventArgs) Handles txtEMail.Leave
        Try
            Dim tb As TextBox = DirectCast(sender, TextBox)
            Dim bValid As Boolean = False
            If Not String.IsNullOrEmpty(tb.Text) Then
                Dim sValues() As String
                Try
                    sValues = Split(tb.Text, "@")
                    If sValues.Length = 2 Then
                        If Split(sValues(1), ".").Length = 2 Then bValid = True
                    End If
                Catch ex As Exception
                End Try
            End If
            If Not bValid Then
                tb.BackColor = Color.DarkRed
                tb.ForeColor = Color.Yellow
                Exit Try
            End If
            tb.BackColor = Color.Green
            tb.ForeColor = Color.White
            tb = Nothing
        Finally
            TestPerson()
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same address rule as txtEMail_Leave and holds focus with the entry 6 message
    ''' when the rule fails.
    ''' </summary>
    Private Sub txtEMail_Validating(sender As Object, e As CancelEventArgs) Handles txtEMail.Validating
        Dim tb As TextBox = DirectCast(sender, TextBox)
        Dim bValid As Boolean = False
        If Not String.IsNullOrEmpty(tb.Text) Then
            Dim sValues() As String
            Try
                sValues = Split(tb.Text, "@")
                If sValues.Length = 2 Then
                    If Split(sValues(1), ".").Length = 2 Then bValid = True
                End If
            Catch ex As Exception
            End Try
        End If
        If Not bValid Then
            e.Cancel = True
            RenraRia.MessageBox.Message.Show(_Resources(6), "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If
        tb = Nothing
    End Sub

    ''' <summary>
    ''' Index 0 disables all four bank fields and index 1 enables them. Because TestPayment skips
    ''' disabled boxes, index 0 lets the payment group pass without bank data.
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbType.SelectedIndexChanged
        Dim sender_ As ComboBox = DirectCast(sender, ComboBox)
        Select Case sender_.SelectedIndex
            Case 0
                labKontoOwner.Enabled = False
                txtKontoOwner.Enabled = False
                labKontoNr.Enabled = False
                txtKontoNr.Enabled = False
                labBLZ.Enabled = False
                txtBLZ.Enabled = False
                labBank.Enabled = False
                txtBank.Enabled = False
            Case 1
                labKontoOwner.Enabled = True
                txtKontoOwner.Enabled = True
                labKontoNr.Enabled = True
                txtKontoNr.Enabled = True
                labBLZ.Enabled = True
                txtBLZ.Enabled = True
                labBank.Enabled = True
                txtBank.Enabled = True
        End Select
        sender_ = Nothing
        TestPayment()
    End Sub

    Private Sub grpPayment_Leave(sender As Object, e As EventArgs) Handles grpPayment.Leave
        TestPayment()
    End Sub

    ''' <summary>
    ''' Checks every enabled TextBox in the first child of grpPayment for a green background.
    ''' Success enables grpTransport and preselects the first transport entry; focus moves to
    ''' cmbTransport only while the US-ID box is disabled. Enabling or disabling grpTransport raises
    ''' cmbTransport's EnabledChanged, which updates the OK button.
    ''' </summary>
    Public Function TestPayment() As Boolean
        If Not _bShown Then Return False
        Dim bValid As Boolean = True

        If grpPayment.Controls.Count > 0 Then
            Dim tlp As Windows.Forms.TableLayoutPanel = grpPayment.Controls(0)
            Dim ctrl As Control
            For Each ctrl In tlp.Controls
                If TypeOf ctrl Is TextBox Then
                    If ctrl.Enabled And ctrl.BackColor <> Color.Green Then
                        bValid = False
                        Exit For
                    End If
                End If
            Next ctrl
            If bValid Then
                grpTransport.Enabled = True
                If cmbTransport.SelectedIndex = -1 Then
                    cmbTransport.SelectedIndex = 0
                End If
                If Not txtUSIDCode.Enabled Then
                    cmbTransport.Select()
                End If
            Else
                grpTransport.Enabled = False
            End If
            tlp = Nothing
        End If

        Return bValid
    End Function

    Private Sub txtKontoNr_Leave(sender As Object, e As EventArgs) Handles txtKontoNr.Leave
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            tb.ForeColor = Color.Yellow
            tb.BackColor = Color.DarkRed
        Else
            ' Green only when ValidateIBAN accepts the text; the colour is what TestPayment
            ' evaluates.
            If ValidateIBAN(tb.Text) Then
                tb.ForeColor = Color.White
                tb.BackColor = Color.Green
            Else
                tb.ForeColor = Color.Yellow
                tb.BackColor = Color.DarkRed
            End If
        End If
        TestPayment()
        tb = Nothing
    End Sub

    Private Sub txtBLZ_Leave(sender As Object, e As EventArgs) Handles txtBLZ.Leave
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            tb.ForeColor = Color.Yellow
            tb.BackColor = Color.DarkRed
        Else
            ' Checks without showing a message; messages are left to the Validating handler.
            If ValidateSwift(tb.Text, False) Then
                tb.ForeColor = Color.White
                tb.BackColor = Color.Green
            Else
                tb.ForeColor = Color.Yellow
                tb.BackColor = Color.DarkRed
            End If
        End If
        TestPayment()
        tb = Nothing
    End Sub

    Private Sub txtKontoNr_Validating(sender As Object, e As CancelEventArgs) Handles txtKontoNr.Validating
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            e.Cancel = True
            RenraRia.MessageBox.Message.Show("", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        Else
            ' Only the empty case holds focus; an account number that fails the IBAN check shows a
            ' message while focus may still move on.
            If Not ValidateIBAN(tb.Text) Then
                RenraRia.MessageBox.Message.Show("Die Kontonummer ist ungültig", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            End If
        End If
        tb = Nothing
    End Sub

    Private Sub txtBLZ_Validating(sender As Object, e As CancelEventArgs) Handles txtBLZ.Validating
        If Not ValidateSwift(DirectCast(sender, TextBox).Text, True) Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' An empty code is accepted only when the account number starts with "1000". Otherwise the
    ''' code must be 8 or 11 characters of A to Z and 0 to 9. When the account number is longer than
    ''' two characters, its first two characters must equal characters five and six of the BIC box,
    ''' which in the BIC format hold the country code that also opens an IBAN.
    ''' </summary>
    Public Function ValidateSwift(textBox_Text As String, Optional bShowMessage As Boolean = True) As Boolean
        If String.IsNullOrEmpty(textBox_Text) Then
            If txtKontoNr.TextLength > 0 AndAlso txtKontoNr.Text.StartsWith("1000") Then
                Return True
            End If
            If bShowMessage Then
                RenraRia.MessageBox.Message.Show(Me, "Beamthéinformatiounen falsch oder onvullstänneg", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            End If
            Return False
        End If
        If (textBox_Text.Length = 11 OrElse textBox_Text.Length = 8) AndAlso TestAlpha(textBox_Text) Then
            If txtKontoNr.TextLength > 2 Then
                If txtKontoNr.Text.Substring(0, 2) <> txtBLZ.Text.Substring(4, 2) Then
                    If bShowMessage Then
                        RenraRia.MessageBox.Message.Show(Me, "", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                    End If
                    Return False
                End If
            End If
            Return True
        Else
            If bShowMessage Then
                RenraRia.MessageBox.Message.Show(Me, "", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validates an IBAN internationally
    ''' </summary>
    ''' <param name="strInput">IBAN value to validate</param>
    ''' <returns>True if valid, False otherwise</returns>
    Public Shared Function ValidateIBAN(strInput As String) As Boolean
        If String.IsNullOrEmpty(strInput) Then
            Return False
        End If
        ' Spaces, dots, hyphens and slashes are removed first; the cleaned length must then lie
        ' between 18 and 34.
        Dim strIBAN As String = strInput.Replace(" ", "").Replace(".", "").Replace("-", "").Replace("/", "")
        If strIBAN.Length < 18 Then
            Return False
        End If
        If strIBAN.Length <= 34 = False Then
            Return False
        End If
        ' Moves the first four characters to the end and turns each letter into two digits (A is
        ' 65 minus 55, so 10, and Z becomes 35). Characters outside 0 to 9 and A to Z add nothing
        ' to the digit string.
        strIBAN = strIBAN.Substring(4, strIBAN.Length - 4) & strIBAN.Substring(0, 4)
        Dim digits As New System.Text.StringBuilder()
        For i As Integer = 0 To (strIBAN.Length - 1)
            Select Case strIBAN.Chars(i)
                Case "0"c To "9"c
                    digits.Append(strIBAN.Chars(i))
                Case "A"c To "Z"c
                    digits.Append((Asc(strIBAN.Chars(i)) - 55).ToString())
            End Select
        Next i
        ' Computes the number mod 97 in pieces that fit in a Long. Each remainder is prefixed to
        ' the next digits so that the piece is at most nine digits. For 370400440532013000131489:
        ' 370400440 mod 97 = 23; 235320130 mod 97 = 70; 700013148 mod 97 = 38; only one digit is
        ' left, so 389 mod 97 = 1. The loop exits once no digits remain.
        Dim index As Integer = 0
        Dim diff As Integer = 9
        Dim value As Long = CLng(digits.ToString(index, diff))
        index += 9
        Dim remainder As Long
        Dim remainderStr As String
        Do
            remainder = value Mod 97
            remainderStr = remainder.ToString()

            diff = 9 - remainderStr.Length
            If (index + diff) > digits.Length Then
                diff = digits.Length - index
                If diff <= 0 Then Exit Do
            End If
            value = CLng(remainderStr & digits.ToString(index, diff))
            index += diff
        Loop
        ' Return re-mainder of value mod 97 as required
        Return (remainder.Equals(1L))
    End Function

    ''' <summary>
    ''' An empty string counts as valid, and lowercase letters fail; the KeyPress handler uppercases
    ''' input before it reaches this check.
    ''' </summary>
    Public Function TestAlpha(strInput As String) As Boolean
        If String.IsNullOrEmpty(strInput) Then
            Return True
        End If
        For i As Integer = 0 To strInput.Length - 1
            Select Case strInput.Chars(i)
                Case "A"c To "Z"c
                Case "0"c To "9"c
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shared by the account owner and bank name boxes; any non-empty text is marked green.
    ''' </summary>
    Private Sub txtBank_Leave(sender As Object, e As EventArgs) Handles txtKontoOwner.Leave, txtBank.Leave
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            tb.ForeColor = Color.Yellow
            tb.BackColor = Color.DarkRed
        Else
            tb.ForeColor = Color.White
            tb.BackColor = Color.Green
        End If
        TestPayment()
        tb = Nothing
    End Sub

    Private Sub txtBank_Validating(sender As Object, e As CancelEventArgs) Handles txtKontoOwner.Validating, txtBank.Validating
        Dim tb As TextBox = DirectCast(sender, TextBox)
        If String.IsNullOrEmpty(tb.Text) Then
            e.Cancel = True
            RenraRia.MessageBox.Message.Show("", "", RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
            Exit Sub
        End If
        tb = Nothing
    End Sub

    Private Sub txtBLZ_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtKontoNr.KeyPress, txtBLZ.KeyPress
        Dim tb As TextBox = DirectCast(sender, TextBox)
        ' Digits, space, backspace and uppercase letters pass unchanged. Lowercase letters are
        ' shifted down by 32, so "a" (97) becomes "A" (65), and all other keys are swallowed.
        Select Case AscW(e.KeyChar)
            Case 48 To 57
            Case 32
            Case 8
            Case 65 To 90
            Case 97 To 122
                e.KeyChar = Chr(Asc(e.KeyChar) - 32)
            Case Else
                e.Handled = True
        End Select
        tb = Nothing
    End Sub

    ''' <summary>
    ''' Both tests also run their side effects of enabling groups and moving focus; with And,
    ''' TestPayment runs even when TestPerson fails.
    ''' </summary>
    Private Sub txtTransport_EnabledChanged(sender As Object, e As EventArgs) Handles cmbTransport.EnabledChanged
        If TestPerson() And TestPayment() Then
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The order total is the sum of the Tag values of the checked boxes, formatted with two
    ''' decimals, followed by suffix text entry 7 or 8. For example, checked Tags of 49 and 10 give
    ''' "59.00" plus the suffix. IIf evaluates both branches, so each Tag is converted even when its
    ''' box is unchecked. A NullReferenceException leaves the total unchanged.
    ''' </summary>
    Private Sub chkIxteRio_CheckedChanged(sender As Object, e As EventArgs) Handles chkIxteRio.CheckedChanged, chkFTP.CheckedChanged
        Try
            Dim preis As String
            If chkIxteRio.Text.Contains("IxteRio") Then
                preis = _Resources(7)
            Else
                preis = _Resources(8)
            End If
            txtBestellwert.Text = (CDbl(IIf(chkIxteRio.Checked, CDbl(chkIxteRio.Tag), 0.0)) + CDbl(IIf(chkFTP.Checked, CDbl(chkFTP.Tag), 0.0))).ToString("0.00") & preis
        Catch ex As NullReferenceException
        End Try
    End Sub

    ''' <summary>
    ''' The member names are the keys read from localization sections, and the values are positions
    ''' in the resource arrays. Every array built in GetLocalResources must have one entry per
    ''' member in this order.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        DlgUsingLastName = 0
        DlgUsingFirstName = 1
        DlgUsingCompany = 2
        DlgUsingCompanyContact = 3
        MsgBoxErrorFieldMustBeCorrectData = 4
        MsgBoxErrorPostalCodeNumbers = 5
        MsgBoxErrorEMailAddress = 6
        PaymentExtension = 7
        PaymentExtensionWithOutMwSt = 8
    End Enum

End Class
