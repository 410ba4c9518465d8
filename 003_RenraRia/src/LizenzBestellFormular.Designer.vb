<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LizenzBestellFormular
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LizenzBestellFormular))
        Me.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPerson = New System.Windows.Forms.GroupBox()
        Me.tlpPerson = New System.Windows.Forms.TableLayoutPanel()
        Me.labPrivatVsCompany = New System.Windows.Forms.Label()
        Me.cmbUsing = New System.Windows.Forms.ComboBox()
        Me.labNameFirma = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.labFirstNameContactName = New System.Windows.Forms.Label()
        Me.txtFirstName = New System.Windows.Forms.TextBox()
        Me.labStreet = New System.Windows.Forms.Label()
        Me.txtStreet = New System.Windows.Forms.TextBox()
        Me.labPLZ = New System.Windows.Forms.Label()
        Me.txtCountry = New System.Windows.Forms.TextBox()
        Me.txtPLZ = New System.Windows.Forms.TextBox()
        Me.labCity = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.labEMail = New System.Windows.Forms.Label()
        Me.txtEMail = New System.Windows.Forms.TextBox()
        Me.labUSIDCode = New System.Windows.Forms.Label()
        Me.txtUSIDCode = New System.Windows.Forms.TextBox()
        Me.grpPayment = New System.Windows.Forms.GroupBox()
        Me.tlpPayment = New System.Windows.Forms.TableLayoutPanel()
        Me.txtType = New System.Windows.Forms.Label()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.labKontoOwner = New System.Windows.Forms.Label()
        Me.txtKontoOwner = New System.Windows.Forms.TextBox()
        Me.labKontoNr = New System.Windows.Forms.Label()
        Me.txtKontoNr = New System.Windows.Forms.TextBox()
        Me.labBank = New System.Windows.Forms.Label()
        Me.txtBLZ = New System.Windows.Forms.TextBox()
        Me.labBLZ = New System.Windows.Forms.Label()
        Me.txtBank = New System.Windows.Forms.TextBox()
        Me.grpTransport = New System.Windows.Forms.GroupBox()
        Me.tlpVersand = New System.Windows.Forms.TableLayoutPanel()
        Me.labTransport = New System.Windows.Forms.Label()
        Me.cmbTransport = New System.Windows.Forms.ComboBox()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.grpLicenseToBuy = New System.Windows.Forms.GroupBox()
        Me.tlpLicenseToBuy = New System.Windows.Forms.TableLayoutPanel()
        Me.labActualLicense = New System.Windows.Forms.Label()
        Me.txtLicenseVersion = New System.Windows.Forms.TextBox()
        Me.labActualLicenseKey = New System.Windows.Forms.Label()
        Me.txtLicenseCode = New System.Windows.Forms.TextBox()
        Me.chkIxteRio = New System.Windows.Forms.CheckBox()
        Me.chkFTP = New System.Windows.Forms.CheckBox()
        Me.labValue = New System.Windows.Forms.Label()
        Me.txtBestellwert = New System.Windows.Forms.TextBox()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel.SuspendLayout()
        Me.grpPerson.SuspendLayout()
        Me.tlpPerson.SuspendLayout()
        Me.grpPayment.SuspendLayout()
        Me.tlpPayment.SuspendLayout()
        Me.grpTransport.SuspendLayout()
        Me.tlpVersand.SuspendLayout()
        Me.grpLicenseToBuy.SuspendLayout()
        Me.tlpLicenseToBuy.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel
        '
        resources.ApplyResources(Me.TableLayoutPanel, "TableLayoutPanel")
        Me.TableLayoutPanel.Controls.Add(Me.grpPerson, 0, 1)
        Me.TableLayoutPanel.Controls.Add(Me.grpPayment, 0, 2)
        Me.TableLayoutPanel.Controls.Add(Me.grpTransport, 0, 3)
        Me.TableLayoutPanel.Controls.Add(Me.OK_Button, 1, 4)
        Me.TableLayoutPanel.Controls.Add(Me.Cancel_Button, 2, 4)
        Me.TableLayoutPanel.Controls.Add(Me.grpLicenseToBuy, 0, 0)
        Me.TableLayoutPanel.Name = "TableLayoutPanel"
        '
        'grpPerson
        '
        resources.ApplyResources(Me.grpPerson, "grpPerson")
        Me.TableLayoutPanel.SetColumnSpan(Me.grpPerson, 3)
        Me.grpPerson.Controls.Add(Me.tlpPerson)
        Me.grpPerson.Name = "grpPerson"
        Me.grpPerson.TabStop = False
        '
        'tlpPerson
        '
        resources.ApplyResources(Me.tlpPerson, "tlpPerson")
        Me.tlpPerson.Controls.Add(Me.labPrivatVsCompany, 0, 0)
        Me.tlpPerson.Controls.Add(Me.cmbUsing, 1, 0)
        Me.tlpPerson.Controls.Add(Me.labNameFirma, 0, 1)
        Me.tlpPerson.Controls.Add(Me.txtName, 1, 1)
        Me.tlpPerson.Controls.Add(Me.labFirstNameContactName, 0, 2)
        Me.tlpPerson.Controls.Add(Me.txtFirstName, 1, 2)
        Me.tlpPerson.Controls.Add(Me.labStreet, 0, 3)
        Me.tlpPerson.Controls.Add(Me.txtStreet, 1, 3)
        Me.tlpPerson.Controls.Add(Me.labPLZ, 0, 4)
        Me.tlpPerson.Controls.Add(Me.txtCountry, 1, 4)
        Me.tlpPerson.Controls.Add(Me.txtPLZ, 2, 4)
        Me.tlpPerson.Controls.Add(Me.labCity, 3, 4)
        Me.tlpPerson.Controls.Add(Me.txtCity, 4, 4)
        Me.tlpPerson.Controls.Add(Me.labEMail, 0, 5)
        Me.tlpPerson.Controls.Add(Me.txtEMail, 1, 5)
        Me.tlpPerson.Controls.Add(Me.labUSIDCode, 0, 6)
        Me.tlpPerson.Controls.Add(Me.txtUSIDCode, 1, 6)
        Me.tlpPerson.Name = "tlpPerson"
        '
        'labPrivatVsCompany
        '
        resources.ApplyResources(Me.labPrivatVsCompany, "labPrivatVsCompany")
        Me.labPrivatVsCompany.Name = "labPrivatVsCompany"
        '
        'cmbUsing
        '
        Me.cmbUsing.CausesValidation = False
        Me.tlpPerson.SetColumnSpan(Me.cmbUsing, 4)
        resources.ApplyResources(Me.cmbUsing, "cmbUsing")
        Me.cmbUsing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUsing.FormattingEnabled = True
        Me.cmbUsing.Items.AddRange(New Object() {resources.GetString("cmbUsing.Items"), resources.GetString("cmbUsing.Items1")})
        Me.cmbUsing.Name = "cmbUsing"
        Me.ToolTip.SetToolTip(Me.cmbUsing, resources.GetString("cmbUsing.ToolTip"))
        '
        'labNameFirma
        '
        resources.ApplyResources(Me.labNameFirma, "labNameFirma")
        Me.labNameFirma.Name = "labNameFirma"
        '
        'txtName
        '
        Me.txtName.AcceptsReturn = True
        Me.tlpPerson.SetColumnSpan(Me.txtName, 4)
        resources.ApplyResources(Me.txtName, "txtName")
        Me.txtName.Name = "txtName"
        Me.ToolTip.SetToolTip(Me.txtName, resources.GetString("txtName.ToolTip"))
        '
        'labFirstNameContactName
        '
        resources.ApplyResources(Me.labFirstNameContactName, "labFirstNameContactName")
        Me.labFirstNameContactName.Name = "labFirstNameContactName"
        '
        'txtFirstName
        '
        Me.txtFirstName.AcceptsReturn = True
        Me.tlpPerson.SetColumnSpan(Me.txtFirstName, 4)
        resources.ApplyResources(Me.txtFirstName, "txtFirstName")
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Tag = ""
        Me.ToolTip.SetToolTip(Me.txtFirstName, resources.GetString("txtFirstName.ToolTip"))
        '
        'labStreet
        '
        resources.ApplyResources(Me.labStreet, "labStreet")
        Me.labStreet.Name = "labStreet"
        '
        'txtStreet
        '
        Me.txtStreet.AcceptsReturn = True
        Me.tlpPerson.SetColumnSpan(Me.txtStreet, 4)
        resources.ApplyResources(Me.txtStreet, "txtStreet")
        Me.txtStreet.Name = "txtStreet"
        Me.ToolTip.SetToolTip(Me.txtStreet, resources.GetString("txtStreet.ToolTip"))
        '
        'labPLZ
        '
        resources.ApplyResources(Me.labPLZ, "labPLZ")
        Me.labPLZ.Name = "labPLZ"
        '
        'txtCountry
        '
        resources.ApplyResources(Me.txtCountry, "txtCountry")
        Me.txtCountry.Name = "txtCountry"
        Me.ToolTip.SetToolTip(Me.txtCountry, resources.GetString("txtCountry.ToolTip"))
        '
        'txtPLZ
        '
        resources.ApplyResources(Me.txtPLZ, "txtPLZ")
        Me.txtPLZ.Name = "txtPLZ"
        '
        'labCity
        '
        resources.ApplyResources(Me.labCity, "labCity")
        Me.labCity.Name = "labCity"
        '
        'txtCity
        '
        Me.txtCity.AcceptsReturn = True
        resources.ApplyResources(Me.txtCity, "txtCity")
        Me.txtCity.Name = "txtCity"
        Me.ToolTip.SetToolTip(Me.txtCity, resources.GetString("txtCity.ToolTip"))
        '
        'labEMail
        '
        resources.ApplyResources(Me.labEMail, "labEMail")
        Me.labEMail.Name = "labEMail"
        '
        'txtEMail
        '
        Me.txtEMail.AcceptsReturn = True
        Me.tlpPerson.SetColumnSpan(Me.txtEMail, 4)
        resources.ApplyResources(Me.txtEMail, "txtEMail")
        Me.txtEMail.Name = "txtEMail"
        Me.ToolTip.SetToolTip(Me.txtEMail, resources.GetString("txtEMail.ToolTip"))
        '
        'labUSIDCode
        '
        resources.ApplyResources(Me.labUSIDCode, "labUSIDCode")
        Me.labUSIDCode.Name = "labUSIDCode"
        '
        'txtUSIDCode
        '
        Me.txtUSIDCode.AcceptsReturn = True
        Me.tlpPerson.SetColumnSpan(Me.txtUSIDCode, 4)
        resources.ApplyResources(Me.txtUSIDCode, "txtUSIDCode")
        Me.txtUSIDCode.Name = "txtUSIDCode"
        Me.ToolTip.SetToolTip(Me.txtUSIDCode, resources.GetString("txtUSIDCode.ToolTip"))
        '
        'grpPayment
        '
        resources.ApplyResources(Me.grpPayment, "grpPayment")
        Me.TableLayoutPanel.SetColumnSpan(Me.grpPayment, 3)
        Me.grpPayment.Controls.Add(Me.tlpPayment)
        Me.grpPayment.Name = "grpPayment"
        Me.grpPayment.TabStop = False
        '
        'tlpPayment
        '
        resources.ApplyResources(Me.tlpPayment, "tlpPayment")
        Me.tlpPayment.Controls.Add(Me.txtType, 0, 0)
        Me.tlpPayment.Controls.Add(Me.cmbType, 1, 0)
        Me.tlpPayment.Controls.Add(Me.labKontoOwner, 0, 1)
        Me.tlpPayment.Controls.Add(Me.txtKontoOwner, 1, 1)
        Me.tlpPayment.Controls.Add(Me.labKontoNr, 0, 2)
        Me.tlpPayment.Controls.Add(Me.txtKontoNr, 1, 2)
        Me.tlpPayment.Controls.Add(Me.labBank, 0, 3)
        Me.tlpPayment.Controls.Add(Me.txtBLZ, 3, 2)
        Me.tlpPayment.Controls.Add(Me.labBLZ, 2, 2)
        Me.tlpPayment.Controls.Add(Me.txtBank, 1, 3)
        Me.tlpPayment.Name = "tlpPayment"
        '
        'txtType
        '
        resources.ApplyResources(Me.txtType, "txtType")
        Me.txtType.Name = "txtType"
        '
        'cmbType
        '
        Me.cmbType.CausesValidation = False
        Me.tlpPayment.SetColumnSpan(Me.cmbType, 3)
        resources.ApplyResources(Me.cmbType, "cmbType")
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Items.AddRange(New Object() {resources.GetString("cmbType.Items"), resources.GetString("cmbType.Items1")})
        Me.cmbType.Name = "cmbType"
        Me.ToolTip.SetToolTip(Me.cmbType, resources.GetString("cmbType.ToolTip"))
        '
        'labKontoOwner
        '
        resources.ApplyResources(Me.labKontoOwner, "labKontoOwner")
        Me.labKontoOwner.Name = "labKontoOwner"
        '
        'txtKontoOwner
        '
        Me.txtKontoOwner.AcceptsReturn = True
        Me.tlpPayment.SetColumnSpan(Me.txtKontoOwner, 3)
        resources.ApplyResources(Me.txtKontoOwner, "txtKontoOwner")
        Me.txtKontoOwner.Name = "txtKontoOwner"
        Me.ToolTip.SetToolTip(Me.txtKontoOwner, resources.GetString("txtKontoOwner.ToolTip"))
        '
        'labKontoNr
        '
        resources.ApplyResources(Me.labKontoNr, "labKontoNr")
        Me.labKontoNr.Name = "labKontoNr"
        '
        'txtKontoNr
        '
        Me.txtKontoNr.AcceptsReturn = True
        resources.ApplyResources(Me.txtKontoNr, "txtKontoNr")
        Me.txtKontoNr.Name = "txtKontoNr"
        Me.ToolTip.SetToolTip(Me.txtKontoNr, resources.GetString("txtKontoNr.ToolTip"))
        '
        'labBank
        '
        resources.ApplyResources(Me.labBank, "labBank")
        Me.labBank.Name = "labBank"
        '
        'txtBLZ
        '
        Me.txtBLZ.AcceptsReturn = True
        resources.ApplyResources(Me.txtBLZ, "txtBLZ")
        Me.txtBLZ.Name = "txtBLZ"
        Me.ToolTip.SetToolTip(Me.txtBLZ, resources.GetString("txtBLZ.ToolTip"))
        '
        'labBLZ
        '
        resources.ApplyResources(Me.labBLZ, "labBLZ")
        Me.labBLZ.Name = "labBLZ"
        '
        'txtBank
        '
        Me.txtBank.AcceptsReturn = True
        Me.tlpPayment.SetColumnSpan(Me.txtBank, 3)
        resources.ApplyResources(Me.txtBank, "txtBank")
        Me.txtBank.Name = "txtBank"
        Me.ToolTip.SetToolTip(Me.txtBank, resources.GetString("txtBank.ToolTip"))
        '
        'grpTransport
        '
        resources.ApplyResources(Me.grpTransport, "grpTransport")
        Me.TableLayoutPanel.SetColumnSpan(Me.grpTransport, 3)
        Me.grpTransport.Controls.Add(Me.tlpVersand)
        Me.grpTransport.Name = "grpTransport"
        Me.grpTransport.TabStop = False
        '
        'tlpVersand
        '
        resources.ApplyResources(Me.tlpVersand, "tlpVersand")
        Me.tlpVersand.Controls.Add(Me.labTransport, 0, 0)
        Me.tlpVersand.Controls.Add(Me.cmbTransport, 1, 0)
        Me.tlpVersand.Name = "tlpVersand"
        '
        'labTransport
        '
        resources.ApplyResources(Me.labTransport, "labTransport")
        Me.labTransport.Name = "labTransport"
        '
        'cmbTransport
        '
        Me.cmbTransport.CausesValidation = False
        Me.tlpVersand.SetColumnSpan(Me.cmbTransport, 3)
        resources.ApplyResources(Me.cmbTransport, "cmbTransport")
        Me.cmbTransport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTransport.FormattingEnabled = True
        Me.cmbTransport.Items.AddRange(New Object() {resources.GetString("cmbTransport.Items"), resources.GetString("cmbTransport.Items1")})
        Me.cmbTransport.Name = "cmbTransport"
        Me.ToolTip.SetToolTip(Me.cmbTransport, resources.GetString("cmbTransport.ToolTip"))
        '
        'OK_Button
        '
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.ForeColor = System.Drawing.Color.White
        Me.OK_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.OK_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.OK_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.OK_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.CausesValidation = False
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'grpLicenseToBuy
        '
        Me.TableLayoutPanel.SetColumnSpan(Me.grpLicenseToBuy, 3)
        Me.grpLicenseToBuy.Controls.Add(Me.tlpLicenseToBuy)
        resources.ApplyResources(Me.grpLicenseToBuy, "grpLicenseToBuy")
        Me.grpLicenseToBuy.Name = "grpLicenseToBuy"
        Me.grpLicenseToBuy.TabStop = False
        '
        'tlpLicenseToBuy
        '
        resources.ApplyResources(Me.tlpLicenseToBuy, "tlpLicenseToBuy")
        Me.tlpLicenseToBuy.Controls.Add(Me.labActualLicense, 0, 0)
        Me.tlpLicenseToBuy.Controls.Add(Me.txtLicenseVersion, 1, 0)
        Me.tlpLicenseToBuy.Controls.Add(Me.labActualLicenseKey, 0, 1)
        Me.tlpLicenseToBuy.Controls.Add(Me.txtLicenseCode, 1, 1)
        Me.tlpLicenseToBuy.Controls.Add(Me.chkIxteRio, 0, 2)
        Me.tlpLicenseToBuy.Controls.Add(Me.chkFTP, 0, 3)
        Me.tlpLicenseToBuy.Controls.Add(Me.labValue, 0, 4)
        Me.tlpLicenseToBuy.Controls.Add(Me.txtBestellwert, 1, 4)
        Me.tlpLicenseToBuy.Name = "tlpLicenseToBuy"
        '
        'labActualLicense
        '
        resources.ApplyResources(Me.labActualLicense, "labActualLicense")
        Me.labActualLicense.Name = "labActualLicense"
        '
        'txtLicenseVersion
        '
        Me.txtLicenseVersion.AcceptsReturn = True
        resources.ApplyResources(Me.txtLicenseVersion, "txtLicenseVersion")
        Me.txtLicenseVersion.Name = "txtLicenseVersion"
        Me.txtLicenseVersion.ReadOnly = True
        Me.ToolTip.SetToolTip(Me.txtLicenseVersion, resources.GetString("txtLicenseVersion.ToolTip"))
        '
        'labActualLicenseKey
        '
        resources.ApplyResources(Me.labActualLicenseKey, "labActualLicenseKey")
        Me.labActualLicenseKey.Name = "labActualLicenseKey"
        '
        'txtLicenseCode
        '
        Me.txtLicenseCode.AcceptsReturn = True
        resources.ApplyResources(Me.txtLicenseCode, "txtLicenseCode")
        Me.txtLicenseCode.Name = "txtLicenseCode"
        Me.txtLicenseCode.ReadOnly = True
        Me.ToolTip.SetToolTip(Me.txtLicenseCode, resources.GetString("txtLicenseCode.ToolTip"))
        '
        'chkIxteRio
        '
        resources.ApplyResources(Me.chkIxteRio, "chkIxteRio")
        Me.chkIxteRio.Checked = True
        Me.chkIxteRio.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.tlpLicenseToBuy.SetColumnSpan(Me.chkIxteRio, 2)
        Me.chkIxteRio.Name = "chkIxteRio"
        Me.ToolTip.SetToolTip(Me.chkIxteRio, resources.GetString("chkIxteRio.ToolTip"))
        Me.chkIxteRio.UseVisualStyleBackColor = True
        '
        'chkFTP
        '
        resources.ApplyResources(Me.chkFTP, "chkFTP")
        Me.tlpLicenseToBuy.SetColumnSpan(Me.chkFTP, 2)
        Me.chkFTP.Name = "chkFTP"
        Me.ToolTip.SetToolTip(Me.chkFTP, resources.GetString("chkFTP.ToolTip"))
        Me.chkFTP.UseVisualStyleBackColor = True
        '
        'labValue
        '
        resources.ApplyResources(Me.labValue, "labValue")
        Me.labValue.Name = "labValue"
        '
        'txtBestellwert
        '
        Me.txtBestellwert.AcceptsReturn = True
        resources.ApplyResources(Me.txtBestellwert, "txtBestellwert")
        Me.txtBestellwert.Name = "txtBestellwert"
        Me.txtBestellwert.ReadOnly = True
        Me.ToolTip.SetToolTip(Me.txtBestellwert, resources.GetString("txtBestellwert.ToolTip"))
        '
        'LizenzBestellFormular
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.TableLayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LizenzBestellFormular"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel.ResumeLayout(False)
        Me.TableLayoutPanel.PerformLayout()
        Me.grpPerson.ResumeLayout(False)
        Me.grpPerson.PerformLayout()
        Me.tlpPerson.ResumeLayout(False)
        Me.tlpPerson.PerformLayout()
        Me.grpPayment.ResumeLayout(False)
        Me.grpPayment.PerformLayout()
        Me.tlpPayment.ResumeLayout(False)
        Me.tlpPayment.PerformLayout()
        Me.grpTransport.ResumeLayout(False)
        Me.grpTransport.PerformLayout()
        Me.tlpVersand.ResumeLayout(False)
        Me.tlpVersand.PerformLayout()
        Me.grpLicenseToBuy.ResumeLayout(False)
        Me.tlpLicenseToBuy.ResumeLayout(False)
        Me.tlpLicenseToBuy.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents grpPerson As System.Windows.Forms.GroupBox
    Friend WithEvents grpPayment As System.Windows.Forms.GroupBox
    Friend WithEvents tlpPerson As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labPLZ As System.Windows.Forms.Label
    Friend WithEvents labFirstNameContactName As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents labNameFirma As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents labStreet As System.Windows.Forms.Label
    Friend WithEvents txtStreet As System.Windows.Forms.TextBox
    Friend WithEvents labEMail As System.Windows.Forms.Label
    Friend WithEvents txtEMail As System.Windows.Forms.TextBox
    Friend WithEvents labCity As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents tlpPayment As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labKontoOwner As System.Windows.Forms.Label
    Friend WithEvents txtKontoOwner As System.Windows.Forms.TextBox
    Friend WithEvents txtType As System.Windows.Forms.Label
    Friend WithEvents labKontoNr As System.Windows.Forms.Label
    Friend WithEvents txtKontoNr As System.Windows.Forms.TextBox
    Friend WithEvents labBLZ As System.Windows.Forms.Label
    Friend WithEvents txtBLZ As System.Windows.Forms.TextBox
    Friend WithEvents labBank As System.Windows.Forms.Label
    Friend WithEvents txtBank As System.Windows.Forms.TextBox
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents grpTransport As System.Windows.Forms.GroupBox
    Friend WithEvents tlpVersand As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labTransport As System.Windows.Forms.Label
    Friend WithEvents cmbTransport As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents labPrivatVsCompany As Windows.Forms.Label
    Friend WithEvents cmbUsing As Windows.Forms.ComboBox
    Friend WithEvents txtUSIDCode As Windows.Forms.TextBox
    Friend WithEvents labUSIDCode As Windows.Forms.Label
    Friend WithEvents txtPLZ As Windows.Forms.TextBox
    Friend WithEvents grpLicenseToBuy As Windows.Forms.GroupBox
    Friend WithEvents tlpLicenseToBuy As Windows.Forms.TableLayoutPanel
    Friend WithEvents labActualLicenseKey As Windows.Forms.Label
    Friend WithEvents labActualLicense As Windows.Forms.Label
    Friend WithEvents txtLicenseVersion As Windows.Forms.TextBox
    Friend WithEvents txtLicenseCode As Windows.Forms.TextBox
    Friend WithEvents chkIxteRio As Windows.Forms.CheckBox
    Friend WithEvents chkFTP As Windows.Forms.CheckBox
    Friend WithEvents labValue As Windows.Forms.Label
    Friend WithEvents txtBestellwert As Windows.Forms.TextBox
End Class
