Imports System.ComponentModel
Imports RenraRia
Imports RenraRia.Controls
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Localization

Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Label3, Label1, Label2, Label8, Label6, Label10, Label4, Label7, Label5, Label12, Label31, Label30, Label17 As System.Windows.Forms.Label
        Dim Label21, Label22, Label24, Label15, Label11, Label18, Label14, Label9, Label13, Label33, Label34, Label23, Label35 As System.Windows.Forms.Label
        Dim Label16, Label28, Label39, Label29, Label26, Label38, Label20, Label32, Label27, Label25, Label37, Label19, Label36 As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VCardControl))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvSummary = New WPSectionGrid()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.imgSummery = New System.Windows.Forms.PictureBox()
        Me.imgSumLogo = New System.Windows.Forms.PictureBox()
        Me.labUpdate = New System.Windows.Forms.Label()
        Me.labVersion = New System.Windows.Forms.Label()
        Me.btnEMailPersonWork = New System.Windows.Forms.Button()
        Me.txtPersonFirstName = New RenraRia.WPTextBox()
        Me.imgPerson = New System.Windows.Forms.PictureBox()
        Me.txtPersonLastName = New RenraRia.WPTextBox()
        Me.txtPersonAdditionalName = New RenraRia.WPTextBox()
        Me.cmbPersonDescription = New System.Windows.Forms.ComboBox()
        Me.txtPersonTitlePrefix = New RenraRia.WPTextBox()
        Me.txtPersonNickName = New RenraRia.WPTextBox()
        Me.txtPersonEMail = New System.Windows.Forms.TextBox()
        Me.btnEMailPersonAdd = New System.Windows.Forms.Button()
        Me.btnEMailPersonStandard = New System.Windows.Forms.Button()
        Me.btnEMailPersonDel = New System.Windows.Forms.Button()
        Me.dtPersonBirthday = New RenraRia.WPDateTimePicker()
        Me.txtPersonTitlePostfix = New RenraRia.WPTextBox()
        Me.lstPersonEMail = New VelmeLix()
        Me.btnPersonEMailToWork = New ColorButton()
        Me.btnPersonEMailToPrivate = New ColorButton()
        Me.cmbPersonGender = New System.Windows.Forms.ComboBox()
        Me.txtPersonGenderInfo = New RenraRia.WPTextBox()
        Me.txtPersonGroup = New RenraRia.WPTextBox()
        Me.btnPrivateEMailWork = New System.Windows.Forms.Button()
        Me.txtPrivateStreet = New RenraRia.WPTextBox()
        Me.btnPrivateEMailAdd = New System.Windows.Forms.Button()
        Me.btnPrivateEMailStandard = New System.Windows.Forms.Button()
        Me.btnPrivateEMailDel = New System.Windows.Forms.Button()
        Me.lstPrivateEMail = New VelmeLix()
        Me.txtPrivatePostalCode = New RenraRia.WPTextBox()
        Me.txtPrivateCity = New RenraRia.WPTextBox()
        Me.txtPrivateLabel = New RenraRia.WPTextBox()
        Me.txtPrivateEMail = New System.Windows.Forms.TextBox()
        Me.txtPrivateWebSite = New RenraRia.WPTextBox()
        Me.btnPrivateWebSite = New System.Windows.Forms.Button()
        Me.btnPrivateLabelGenerator = New System.Windows.Forms.Button()
        Me.lstPrivateTel = New VelmeLix()
        Me.btnPrivateTelAdd = New System.Windows.Forms.Button()
        Me.btnPrivateTelEdit = New System.Windows.Forms.Button()
        Me.btnPrivateTelStandard = New System.Windows.Forms.Button()
        Me.telPrivateTelDel = New System.Windows.Forms.Button()
        Me.txtPrivateTel = New System.Windows.Forms.TextBox()
        Me.chkPrivateMessageOption = New System.Windows.Forms.CheckBox()
        Me.chkPrivateSpeechOption = New System.Windows.Forms.CheckBox()
        Me.chkPrivateFaxOption = New System.Windows.Forms.CheckBox()
        Me.txtPrivatePostOfficeBox = New RenraRia.WPTextBox()
        Me.txtPrivateAddressAdditionalInfo = New RenraRia.WPTextBox()
        Me.txtPrivateCountry = New RenraRia.WPTextBox()
        Me.txtPrivateState = New RenraRia.WPTextBox()
        Me.btnPrivateTelMove = New ColorButton()
        Me.btnPrivateEMailMove = New ColorButton()
        Me.btnPrivateEMailMoveToPerson = New ColorButton()
        Me.cmbPrivateTelType = New System.Windows.Forms.ComboBox()
        Me.txtWorkCountry = New RenraRia.WPTextBox()
        Me.txtWorkOrganizationName = New RenraRia.WPTextBox()
        Me.txtWorkSection = New RenraRia.WPTextBox()
        Me.txtWorkOffice = New RenraRia.WPTextBox()
        Me.txtWorkPosition = New RenraRia.WPTextBox()
        Me.txtWorkTitle = New RenraRia.WPTextBox()
        Me.txtWorkCity = New RenraRia.WPTextBox()
        Me.txtWorkPostalCode = New RenraRia.WPTextBox()
        Me.txtWorkState = New RenraRia.WPTextBox()
        Me.imgWorkLogo = New System.Windows.Forms.PictureBox()
        Me.txtWorkStreet = New RenraRia.WPTextBox()
        Me.txtWorkPostOfficeBox = New RenraRia.WPTextBox()
        Me.txtWorkAddressAdditionalInfo = New RenraRia.WPTextBox()
        Me.txtWorkParcelLabel = New RenraRia.WPTextBox()
        Me.btnWorkEMailWork = New System.Windows.Forms.Button()
        Me.btnWorkEMailAdd = New System.Windows.Forms.Button()
        Me.btnWorkEMailStandard = New System.Windows.Forms.Button()
        Me.btnWorkEMailDel = New System.Windows.Forms.Button()
        Me.lstWorkEMail = New VelmeLix()
        Me.txtWorkEMail = New System.Windows.Forms.TextBox()
        Me.txtWorkWebSite = New RenraRia.WPTextBox()
        Me.btnWorkWebSite = New System.Windows.Forms.Button()
        Me.lstWorkTel = New VelmeLix()
        Me.btnWorkTelAdd = New System.Windows.Forms.Button()
        Me.btnWorkTelEdit = New System.Windows.Forms.Button()
        Me.btnWorkTelStandard = New System.Windows.Forms.Button()
        Me.telWorkTelDel = New System.Windows.Forms.Button()
        Me.txtWorkTel = New System.Windows.Forms.TextBox()
        Me.cmbWorkTelType = New System.Windows.Forms.ComboBox()
        Me.chkWorkMessageOption = New System.Windows.Forms.CheckBox()
        Me.chkWorkSpeechOption = New System.Windows.Forms.CheckBox()
        Me.chkWorkFaxOption = New System.Windows.Forms.CheckBox()
        Me.txtWorkPostLabel = New RenraRia.WPTextBox()
        Me.btnWorkLabelPostGenerator = New System.Windows.Forms.Button()
        Me.btnWorkParcelLabel = New System.Windows.Forms.Button()
        Me.btnWorkTelMove = New ColorButton()
        Me.btnWorkEMailMove = New ColorButton()
        Me.btnWorkEMailMoveToPerson = New ColorButton()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControlVCard = New AlleTro()
        Me.tpSummery = New WPTabPage()
        Me.tpPerson = New WPTabPage()
        Me.tpPrivate = New WPTabPage()
        Me.tpWorkBase = New WPTabPage()
        Me.tpWorkContact = New WPTabPage()
        Me.tpNote = New WPTabPage()
        Me.txtNote = New RenraRia.WPTextBox()
        Dim TableLayoutPanel9, TableLayoutPanel14 As System.Windows.Forms.TableLayoutPanel
        Dim TableLayoutPanel26 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Label9 = New System.Windows.Forms.Label()
        Label4 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label13 = New System.Windows.Forms.Label()
        Label7 = New System.Windows.Forms.Label()
        Label8 = New System.Windows.Forms.Label()
        Label6 = New System.Windows.Forms.Label()
        Label1 = New System.Windows.Forms.Label()
        Label10 = New System.Windows.Forms.Label()
        Label5 = New System.Windows.Forms.Label()
        TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Label22 = New System.Windows.Forms.Label()
        Label17 = New System.Windows.Forms.Label()
        Label11 = New System.Windows.Forms.Label()
        Label14 = New System.Windows.Forms.Label()
        Label31 = New System.Windows.Forms.Label()
        Label21 = New System.Windows.Forms.Label()
        Label18 = New System.Windows.Forms.Label()
        Label24 = New System.Windows.Forms.Label()
        Label12 = New System.Windows.Forms.Label()
        Label30 = New System.Windows.Forms.Label()
        Label15 = New System.Windows.Forms.Label()
        Dim TableLayoutPanel18 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label23 = New System.Windows.Forms.Label()
        Label16 = New System.Windows.Forms.Label()
        Label32 = New System.Windows.Forms.Label()
        Label28 = New System.Windows.Forms.Label()
        Label29 = New System.Windows.Forms.Label()
        Label19 = New System.Windows.Forms.Label()
        Label26 = New System.Windows.Forms.Label()
        Label34 = New System.Windows.Forms.Label()
        Label27 = New System.Windows.Forms.Label()
        Label25 = New System.Windows.Forms.Label()
        Label20 = New System.Windows.Forms.Label()
        Label33 = New System.Windows.Forms.Label()
        Dim TableLayoutPanel22 As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Label35 = New System.Windows.Forms.Label()
        Label36 = New System.Windows.Forms.Label()
        Label37 = New System.Windows.Forms.Label()
        Label38 = New System.Windows.Forms.Label()
        Label39 = New System.Windows.Forms.Label()
        TableLayoutPanel26.SuspendLayout()
        CType(Me.dgvSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgSummery, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgSumLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel9.SuspendLayout()
        CType(Me.imgPerson, System.ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel14.SuspendLayout()
        TableLayoutPanel18.SuspendLayout()
        CType(Me.imgWorkLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel22.SuspendLayout()
        Me.TabControlVCard.SuspendLayout()
        Me.tpSummery.SuspendLayout()
        Me.tpPerson.SuspendLayout()
        Me.tpPrivate.SuspendLayout()
        Me.tpWorkBase.SuspendLayout()
        Me.tpWorkContact.SuspendLayout()
        Me.tpNote.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel26
        '
        resources.ApplyResources(TableLayoutPanel26, "TableLayoutPanel26")
        TableLayoutPanel26.Controls.Add(Me.dgvSummary, 0, 0)
        TableLayoutPanel26.Controls.Add(Me.imgSummery, 1, 0)
        TableLayoutPanel26.Controls.Add(Me.imgSumLogo, 1, 1)
        TableLayoutPanel26.Controls.Add(Me.labUpdate, 1, 3)
        TableLayoutPanel26.Controls.Add(Me.labVersion, 1, 4)
        TableLayoutPanel26.Name = "TableLayoutPanel26"
        '
        'dgvSummary
        '
        Me.dgvSummary.AllowUserToAddRows = False
        Me.dgvSummary.AllowUserToDeleteRows = False
        Me.dgvSummary.AllowUserToOrderColumns = True
        Me.dgvSummary.AllowUserToResizeColumns = False
        Me.dgvSummary.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvSummary.BackgroundColor = System.Drawing.Color.White
        Me.dgvSummary.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvSummary.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.dgvSummary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSummary.ColumnHeadersVisible = False
        Me.dgvSummary.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colValue})
        resources.ApplyResources(Me.dgvSummary, "dgvSummary")
        Me.dgvSummary.DoInit = False
        Me.dgvSummary.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvSummary.GridColor = System.Drawing.Color.White
        Me.dgvSummary.Name = "dgvSummary"
        Me.dgvSummary.ReadOnly = True
        Me.dgvSummary.RowHeadersVisible = False
        Me.dgvSummary.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        TableLayoutPanel26.SetRowSpan(Me.dgvSummary, 5)
        Me.dgvSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSummary.ShowFocusedCell = False
        Me.dgvSummary.ShowFocusedRow = False
        Me.dgvSummary.ToggleFullRowClick = True
        Me.dgvSummary.UseMouseEvents4Programming = True
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colName.DefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.colName, "colName")
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colValue
        '
        Me.colValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colValue.DefaultCellStyle = DataGridViewCellStyle2
        resources.ApplyResources(Me.colValue, "colValue")
        Me.colValue.Name = "colValue"
        Me.colValue.ReadOnly = True
        Me.colValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'imgSummery
        '
        Me.imgSummery.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.imgSummery, "imgSummery")
        Me.imgSummery.Name = "imgSummery"
        Me.imgSummery.TabStop = False
        '
        'imgSumLogo
        '
        Me.imgSumLogo.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.imgSumLogo, "imgSumLogo")
        Me.imgSumLogo.Name = "imgSumLogo"
        Me.imgSumLogo.TabStop = False
        '
        'labUpdate
        '
        resources.ApplyResources(Me.labUpdate, "labUpdate")
        Me.labUpdate.Name = "labUpdate"
        '
        'labVersion
        '
        resources.ApplyResources(Me.labVersion, "labVersion")
        Me.labVersion.Name = "labVersion"
        '
        'TableLayoutPanel9
        '
        resources.ApplyResources(TableLayoutPanel9, "TableLayoutPanel9")
        TableLayoutPanel9.Controls.Add(Label9, 0, 5)
        TableLayoutPanel9.Controls.Add(Me.btnEMailPersonWork, 2, 14)
        TableLayoutPanel9.Controls.Add(Me.txtPersonFirstName, 1, 1)
        TableLayoutPanel9.Controls.Add(Me.imgPerson, 2, 0)
        TableLayoutPanel9.Controls.Add(Label4, 0, 0)
        TableLayoutPanel9.Controls.Add(Me.txtPersonLastName, 1, 0)
        TableLayoutPanel9.Controls.Add(Label3, 0, 2)
        TableLayoutPanel9.Controls.Add(Me.txtPersonAdditionalName, 1, 2)
        TableLayoutPanel9.Controls.Add(Label2, 0, 3)
        TableLayoutPanel9.Controls.Add(Me.cmbPersonDescription, 1, 3)
        TableLayoutPanel9.Controls.Add(Label13, 0, 4)
        TableLayoutPanel9.Controls.Add(Me.txtPersonTitlePrefix, 1, 4)
        TableLayoutPanel9.Controls.Add(Label7, 0, 6)
        TableLayoutPanel9.Controls.Add(Me.txtPersonNickName, 1, 6)
        TableLayoutPanel9.Controls.Add(Label8, 0, 13)
        TableLayoutPanel9.Controls.Add(Me.txtPersonEMail, 1, 13)
        TableLayoutPanel9.Controls.Add(Label6, 0, 1)
        TableLayoutPanel9.Controls.Add(Me.btnEMailPersonAdd, 2, 13)
        TableLayoutPanel9.Controls.Add(Me.btnEMailPersonStandard, 2, 15)
        TableLayoutPanel9.Controls.Add(Me.btnEMailPersonDel, 2, 16)
        TableLayoutPanel9.Controls.Add(Label1, 0, 9)
        TableLayoutPanel9.Controls.Add(Me.dtPersonBirthday, 1, 9)
        TableLayoutPanel9.Controls.Add(Me.txtPersonTitlePostfix, 1, 5)
        TableLayoutPanel9.Controls.Add(Me.lstPersonEMail, 1, 14)
        TableLayoutPanel9.Controls.Add(Me.btnPersonEMailToWork, 0, 15)
        TableLayoutPanel9.Controls.Add(Me.btnPersonEMailToPrivate, 0, 14)
        TableLayoutPanel9.Controls.Add(Label10, 0, 8)
        TableLayoutPanel9.Controls.Add(Me.cmbPersonGender, 1, 8)
        TableLayoutPanel9.Controls.Add(Me.txtPersonGenderInfo, 2, 8)
        TableLayoutPanel9.Controls.Add(Me.txtPersonGroup, 1, 11)
        TableLayoutPanel9.Controls.Add(Label5, 0, 11)
        TableLayoutPanel9.Name = "TableLayoutPanel9"
        '
        'Label9
        '
        resources.ApplyResources(Label9, "Label9")
        Label9.Name = "Label9"
        '
        'btnEMailPersonWork
        '
        resources.ApplyResources(Me.btnEMailPersonWork, "btnEMailPersonWork")
        Me.btnEMailPersonWork.Name = "btnEMailPersonWork"
        Me.btnEMailPersonWork.UseVisualStyleBackColor = True
        '
        'txtPersonFirstName
        '
        resources.ApplyResources(Me.txtPersonFirstName, "txtPersonFirstName")
        Me.txtPersonFirstName.Dirty = False
        Me.txtPersonFirstName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonFirstName.Name = "txtPersonFirstName"
        '
        'imgPerson
        '
        Me.imgPerson.BackColor = System.Drawing.Color.LightGray
        Me.imgPerson.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.imgPerson, "imgPerson")
        Me.imgPerson.Name = "imgPerson"
        TableLayoutPanel9.SetRowSpan(Me.imgPerson, 5)
        Me.imgPerson.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Label4, "Label4")
        Label4.Name = "Label4"
        '
        'txtPersonLastName
        '
        resources.ApplyResources(Me.txtPersonLastName, "txtPersonLastName")
        Me.txtPersonLastName.Dirty = False
        Me.txtPersonLastName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonLastName.Name = "txtPersonLastName"
        '
        'Label3
        '
        resources.ApplyResources(Label3, "Label3")
        Label3.Name = "Label3"
        '
        'txtPersonAdditionalName
        '
        resources.ApplyResources(Me.txtPersonAdditionalName, "txtPersonAdditionalName")
        Me.txtPersonAdditionalName.Dirty = False
        Me.txtPersonAdditionalName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonAdditionalName.Name = "txtPersonAdditionalName"
        '
        'Label2
        '
        resources.ApplyResources(Label2, "Label2")
        Label2.Name = "Label2"
        '
        'cmbPersonDescription
        '
        resources.ApplyResources(Me.cmbPersonDescription, "cmbPersonDescription")
        Me.cmbPersonDescription.FormattingEnabled = True
        Me.cmbPersonDescription.Name = "cmbPersonDescription"
        '
        'Label13
        '
        resources.ApplyResources(Label13, "Label13")
        Label13.Name = "Label13"
        '
        'txtPersonTitlePrefix
        '
        resources.ApplyResources(Me.txtPersonTitlePrefix, "txtPersonTitlePrefix")
        Me.txtPersonTitlePrefix.Dirty = False
        Me.txtPersonTitlePrefix.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonTitlePrefix.Name = "txtPersonTitlePrefix"
        '
        'Label7
        '
        resources.ApplyResources(Label7, "Label7")
        Label7.Name = "Label7"
        '
        'txtPersonNickName
        '
        resources.ApplyResources(Me.txtPersonNickName, "txtPersonNickName")
        Me.txtPersonNickName.Dirty = False
        Me.txtPersonNickName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonNickName.Name = "txtPersonNickName"
        '
        'Label8
        '
        resources.ApplyResources(Label8, "Label8")
        Label8.Name = "Label8"
        '
        'txtPersonEMail
        '
        resources.ApplyResources(Me.txtPersonEMail, "txtPersonEMail")
        Me.txtPersonEMail.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPersonEMail.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtPersonEMail.Name = "txtPersonEMail"
        '
        'Label6
        '
        resources.ApplyResources(Label6, "Label6")
        Label6.Name = "Label6"
        '
        'btnEMailPersonAdd
        '
        resources.ApplyResources(Me.btnEMailPersonAdd, "btnEMailPersonAdd")
        Me.btnEMailPersonAdd.Name = "btnEMailPersonAdd"
        Me.btnEMailPersonAdd.UseVisualStyleBackColor = True
        '
        'btnEMailPersonStandard
        '
        resources.ApplyResources(Me.btnEMailPersonStandard, "btnEMailPersonStandard")
        Me.btnEMailPersonStandard.Name = "btnEMailPersonStandard"
        Me.btnEMailPersonStandard.UseVisualStyleBackColor = True
        '
        'btnEMailPersonDel
        '
        resources.ApplyResources(Me.btnEMailPersonDel, "btnEMailPersonDel")
        Me.btnEMailPersonDel.Name = "btnEMailPersonDel"
        Me.btnEMailPersonDel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Label1, "Label1")
        Label1.Name = "Label1"
        '
        'dtPersonBirthday
        '
        resources.ApplyResources(Me.dtPersonBirthday, "dtPersonBirthday")
        Me.dtPersonBirthday.BackColor = System.Drawing.SystemColors.Window
        Me.dtPersonBirthday.BaseColor = System.Drawing.SystemColors.ControlText
        Me.dtPersonBirthday.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dtPersonBirthday.Dirty = False
        Me.dtPersonBirthday.MaxDate = New Date(9999, 12, 31, 23, 59, 59, 999)
        Me.dtPersonBirthday.MinDate = New Date(CType(0, Long))
        Me.dtPersonBirthday.Name = "dtPersonBirthday"
        Me.dtPersonBirthday.ShowGMTComboBox = False
        Me.dtPersonBirthday.ShowTimeSpin = False
        Me.dtPersonBirthday.TimeZone = System.TimeSpan.Parse("-12:00:00")
        '
        'txtPersonTitlePostfix
        '
        resources.ApplyResources(Me.txtPersonTitlePostfix, "txtPersonTitlePostfix")
        Me.txtPersonTitlePostfix.Dirty = False
        Me.txtPersonTitlePostfix.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonTitlePostfix.Name = "txtPersonTitlePostfix"
        '
        'lstPersonEMail
        '
        Me.lstPersonEMail.ChangeEditedItemToPreferred = False
        Me.lstPersonEMail.Dirty = False
        resources.ApplyResources(Me.lstPersonEMail, "lstPersonEMail")
        Me.lstPersonEMail.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstPersonEMail.DrawSelectedSeparateLines = True
        Me.lstPersonEMail.Editable = True
        Me.lstPersonEMail.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstPersonEMail.Name = "lstPersonEMail"
        TableLayoutPanel9.SetRowSpan(Me.lstPersonEMail, 4)
        Me.lstPersonEMail.SelectedBackColor = System.Drawing.Color.GreenYellow
        Me.lstPersonEMail.SelectedForeColor = System.Drawing.Color.Black
        Me.lstPersonEMail.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'btnPersonEMailToWork
        '
        Me.btnPersonEMailToWork.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnPersonEMailToWork, "btnPersonEMailToWork")
        Me.btnPersonEMailToWork.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPersonEMailToWork.Name = "btnPersonEMailToWork"
        Me.btnPersonEMailToWork.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPersonEMailToWork.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPersonEMailToWork.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPersonEMailToWork.UseVisualStyleBackColor = False
        '
        'btnPersonEMailToPrivate
        '
        Me.btnPersonEMailToPrivate.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnPersonEMailToPrivate, "btnPersonEMailToPrivate")
        Me.btnPersonEMailToPrivate.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPersonEMailToPrivate.Name = "btnPersonEMailToPrivate"
        Me.btnPersonEMailToPrivate.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPersonEMailToPrivate.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPersonEMailToPrivate.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPersonEMailToPrivate.UseVisualStyleBackColor = False
        '
        'Label10
        '
        resources.ApplyResources(Label10, "Label10")
        Label10.Name = "Label10"
        '
        'cmbPersonGender
        '
        resources.ApplyResources(Me.cmbPersonGender, "cmbPersonGender")
        Me.cmbPersonGender.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPersonGender.FormattingEnabled = True
        Me.cmbPersonGender.Items.AddRange(New Object() {resources.GetString("cmbPersonGender.Items"), resources.GetString("cmbPersonGender.Items1"), resources.GetString("cmbPersonGender.Items2"), resources.GetString("cmbPersonGender.Items3"), resources.GetString("cmbPersonGender.Items4")})
        Me.cmbPersonGender.Name = "cmbPersonGender"
        '
        'txtPersonGenderInfo
        '
        resources.ApplyResources(Me.txtPersonGenderInfo, "txtPersonGenderInfo")
        Me.txtPersonGenderInfo.Dirty = False
        Me.txtPersonGenderInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonGenderInfo.Name = "txtPersonGenderInfo"
        '
        'txtPersonGroup
        '
        resources.ApplyResources(Me.txtPersonGroup, "txtPersonGroup")
        Me.txtPersonGroup.AutoCompleteActiveList = True
        Me.txtPersonGroup.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPersonGroup.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtPersonGroup.Dirty = False
        Me.txtPersonGroup.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPersonGroup.Name = "txtPersonGroup"
        '
        'Label5
        '
        resources.ApplyResources(Label5, "Label5")
        Label5.Name = "Label5"
        '
        'TableLayoutPanel14
        '
        resources.ApplyResources(TableLayoutPanel14, "TableLayoutPanel14")
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailWork, 4, 12)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateStreet, 1, 1)
        TableLayoutPanel14.Controls.Add(Label22, 0, 2)
        TableLayoutPanel14.Controls.Add(Label17, 0, 11)
        TableLayoutPanel14.Controls.Add(Label11, 0, 1)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailAdd, 4, 11)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailStandard, 4, 13)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailDel, 4, 14)
        TableLayoutPanel14.Controls.Add(Label14, 0, 10)
        TableLayoutPanel14.Controls.Add(Me.lstPrivateEMail, 1, 12)
        TableLayoutPanel14.Controls.Add(Me.txtPrivatePostalCode, 1, 2)
        TableLayoutPanel14.Controls.Add(Label31, 2, 2)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateCity, 3, 2)
        TableLayoutPanel14.Controls.Add(Label21, 0, 4)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateLabel, 1, 4)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateEMail, 1, 11)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateWebSite, 1, 10)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateWebSite, 4, 10)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateLabelGenerator, 4, 4)
        TableLayoutPanel14.Controls.Add(Label18, 0, 6)
        TableLayoutPanel14.Controls.Add(Me.lstPrivateTel, 1, 7)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateTelAdd, 4, 6)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateTelEdit, 4, 7)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateTelStandard, 4, 8)
        TableLayoutPanel14.Controls.Add(Me.telPrivateTelDel, 4, 9)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateTel, 1, 6)
        TableLayoutPanel14.Controls.Add(Me.chkPrivateMessageOption, 3, 9)
        TableLayoutPanel14.Controls.Add(Me.chkPrivateSpeechOption, 3, 7)
        TableLayoutPanel14.Controls.Add(Me.chkPrivateFaxOption, 3, 8)
        TableLayoutPanel14.Controls.Add(Label24, 2, 1)
        TableLayoutPanel14.Controls.Add(Me.txtPrivatePostOfficeBox, 3, 1)
        TableLayoutPanel14.Controls.Add(Label12, 0, 0)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateAddressAdditionalInfo, 1, 0)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateCountry, 1, 3)
        TableLayoutPanel14.Controls.Add(Label30, 0, 3)
        TableLayoutPanel14.Controls.Add(Label15, 2, 3)
        TableLayoutPanel14.Controls.Add(Me.txtPrivateState, 3, 3)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateTelMove, 0, 7)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailMove, 0, 12)
        TableLayoutPanel14.Controls.Add(Me.btnPrivateEMailMoveToPerson, 0, 13)
        TableLayoutPanel14.Controls.Add(Me.cmbPrivateTelType, 3, 6)
        TableLayoutPanel14.Name = "TableLayoutPanel14"
        '
        'btnPrivateEMailWork
        '
        resources.ApplyResources(Me.btnPrivateEMailWork, "btnPrivateEMailWork")
        Me.btnPrivateEMailWork.Name = "btnPrivateEMailWork"
        Me.btnPrivateEMailWork.UseVisualStyleBackColor = True
        '
        'txtPrivateStreet
        '
        resources.ApplyResources(Me.txtPrivateStreet, "txtPrivateStreet")
        Me.txtPrivateStreet.Dirty = False
        Me.txtPrivateStreet.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateStreet.Name = "txtPrivateStreet"
        '
        'Label22
        '
        resources.ApplyResources(Label22, "Label22")
        Label22.Name = "Label22"
        '
        'Label17
        '
        resources.ApplyResources(Label17, "Label17")
        Label17.Name = "Label17"
        '
        'Label11
        '
        resources.ApplyResources(Label11, "Label11")
        Label11.Name = "Label11"
        '
        'btnPrivateEMailAdd
        '
        resources.ApplyResources(Me.btnPrivateEMailAdd, "btnPrivateEMailAdd")
        Me.btnPrivateEMailAdd.Name = "btnPrivateEMailAdd"
        Me.btnPrivateEMailAdd.UseVisualStyleBackColor = True
        '
        'btnPrivateEMailStandard
        '
        resources.ApplyResources(Me.btnPrivateEMailStandard, "btnPrivateEMailStandard")
        Me.btnPrivateEMailStandard.Name = "btnPrivateEMailStandard"
        Me.btnPrivateEMailStandard.UseVisualStyleBackColor = True
        '
        'btnPrivateEMailDel
        '
        resources.ApplyResources(Me.btnPrivateEMailDel, "btnPrivateEMailDel")
        Me.btnPrivateEMailDel.Name = "btnPrivateEMailDel"
        Me.btnPrivateEMailDel.UseVisualStyleBackColor = True
        '
        'Label14
        '
        resources.ApplyResources(Label14, "Label14")
        Label14.Name = "Label14"
        '
        'lstPrivateEMail
        '
        Me.lstPrivateEMail.ChangeEditedItemToPreferred = False
        TableLayoutPanel14.SetColumnSpan(Me.lstPrivateEMail, 3)
        Me.lstPrivateEMail.Dirty = False
        resources.ApplyResources(Me.lstPrivateEMail, "lstPrivateEMail")
        Me.lstPrivateEMail.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstPrivateEMail.DrawSelectedSeparateLines = True
        Me.lstPrivateEMail.Editable = True
        Me.lstPrivateEMail.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstPrivateEMail.Name = "lstPrivateEMail"
        TableLayoutPanel14.SetRowSpan(Me.lstPrivateEMail, 3)
        Me.lstPrivateEMail.SelectedBackColor = System.Drawing.Color.SkyBlue
        Me.lstPrivateEMail.SelectedForeColor = System.Drawing.Color.Black
        Me.lstPrivateEMail.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'txtPrivatePostalCode
        '
        resources.ApplyResources(Me.txtPrivatePostalCode, "txtPrivatePostalCode")
        Me.txtPrivatePostalCode.Dirty = False
        Me.txtPrivatePostalCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivatePostalCode.Name = "txtPrivatePostalCode"
        '
        'Label31
        '
        resources.ApplyResources(Label31, "Label31")
        Label31.Name = "Label31"
        '
        'txtPrivateCity
        '
        resources.ApplyResources(Me.txtPrivateCity, "txtPrivateCity")
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateCity, 2)
        Me.txtPrivateCity.Dirty = False
        Me.txtPrivateCity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateCity.Name = "txtPrivateCity"
        '
        'Label21
        '
        resources.ApplyResources(Label21, "Label21")
        Label21.Name = "Label21"
        '
        'txtPrivateLabel
        '
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateLabel, 3)
        Me.txtPrivateLabel.Dirty = False
        resources.ApplyResources(Me.txtPrivateLabel, "txtPrivateLabel")
        Me.txtPrivateLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateLabel.Name = "txtPrivateLabel"
        TableLayoutPanel14.SetRowSpan(Me.txtPrivateLabel, 2)
        '
        'txtPrivateEMail
        '
        resources.ApplyResources(Me.txtPrivateEMail, "txtPrivateEMail")
        Me.txtPrivateEMail.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPrivateEMail.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateEMail, 3)
        Me.txtPrivateEMail.Name = "txtPrivateEMail"
        '
        'txtPrivateWebSite
        '
        resources.ApplyResources(Me.txtPrivateWebSite, "txtPrivateWebSite")
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateWebSite, 3)
        Me.txtPrivateWebSite.Dirty = False
        Me.txtPrivateWebSite.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateWebSite.Name = "txtPrivateWebSite"
        '
        'btnPrivateWebSite
        '
        resources.ApplyResources(Me.btnPrivateWebSite, "btnPrivateWebSite")
        Me.btnPrivateWebSite.Name = "btnPrivateWebSite"
        Me.btnPrivateWebSite.UseVisualStyleBackColor = True
        '
        'btnPrivateLabelGenerator
        '
        resources.ApplyResources(Me.btnPrivateLabelGenerator, "btnPrivateLabelGenerator")
        Me.btnPrivateLabelGenerator.Name = "btnPrivateLabelGenerator"
        Me.btnPrivateLabelGenerator.UseVisualStyleBackColor = True
        '
        'Label18
        '
        resources.ApplyResources(Label18, "Label18")
        Label18.Name = "Label18"
        '
        'lstPrivateTel
        '
        Me.lstPrivateTel.ChangeEditedItemToPreferred = False
        TableLayoutPanel14.SetColumnSpan(Me.lstPrivateTel, 2)
        Me.lstPrivateTel.Dirty = False
        resources.ApplyResources(Me.lstPrivateTel, "lstPrivateTel")
        Me.lstPrivateTel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstPrivateTel.DrawSelectedSeparateLines = True
        Me.lstPrivateTel.Editable = True
        Me.lstPrivateTel.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstPrivateTel.Name = "lstPrivateTel"
        Me.lstPrivateTel.OnlyOncePreferredItem = False
        TableLayoutPanel14.SetRowSpan(Me.lstPrivateTel, 3)
        Me.lstPrivateTel.SelectedBackColor = System.Drawing.Color.SkyBlue
        Me.lstPrivateTel.SelectedForeColor = System.Drawing.Color.Black
        Me.lstPrivateTel.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'btnPrivateTelAdd
        '
        resources.ApplyResources(Me.btnPrivateTelAdd, "btnPrivateTelAdd")
        Me.btnPrivateTelAdd.Name = "btnPrivateTelAdd"
        Me.btnPrivateTelAdd.UseVisualStyleBackColor = True
        '
        'btnPrivateTelEdit
        '
        resources.ApplyResources(Me.btnPrivateTelEdit, "btnPrivateTelEdit")
        Me.btnPrivateTelEdit.Name = "btnPrivateTelEdit"
        Me.btnPrivateTelEdit.UseVisualStyleBackColor = True
        '
        'btnPrivateTelStandard
        '
        resources.ApplyResources(Me.btnPrivateTelStandard, "btnPrivateTelStandard")
        Me.btnPrivateTelStandard.Name = "btnPrivateTelStandard"
        Me.btnPrivateTelStandard.UseVisualStyleBackColor = True
        '
        'telPrivateTelDel
        '
        resources.ApplyResources(Me.telPrivateTelDel, "telPrivateTelDel")
        Me.telPrivateTelDel.Name = "telPrivateTelDel"
        Me.telPrivateTelDel.UseVisualStyleBackColor = True
        '
        'txtPrivateTel
        '
        resources.ApplyResources(Me.txtPrivateTel, "txtPrivateTel")
        Me.txtPrivateTel.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPrivateTel.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateTel, 2)
        Me.txtPrivateTel.Name = "txtPrivateTel"
        '
        'chkPrivateMessageOption
        '
        resources.ApplyResources(Me.chkPrivateMessageOption, "chkPrivateMessageOption")
        Me.chkPrivateMessageOption.Name = "chkPrivateMessageOption"
        Me.chkPrivateMessageOption.UseVisualStyleBackColor = True
        '
        'chkPrivateSpeechOption
        '
        resources.ApplyResources(Me.chkPrivateSpeechOption, "chkPrivateSpeechOption")
        Me.chkPrivateSpeechOption.Name = "chkPrivateSpeechOption"
        Me.chkPrivateSpeechOption.UseVisualStyleBackColor = True
        '
        'chkPrivateFaxOption
        '
        resources.ApplyResources(Me.chkPrivateFaxOption, "chkPrivateFaxOption")
        Me.chkPrivateFaxOption.Name = "chkPrivateFaxOption"
        Me.chkPrivateFaxOption.UseVisualStyleBackColor = True
        '
        'Label24
        '
        resources.ApplyResources(Label24, "Label24")
        Label24.Name = "Label24"
        '
        'txtPrivatePostOfficeBox
        '
        resources.ApplyResources(Me.txtPrivatePostOfficeBox, "txtPrivatePostOfficeBox")
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivatePostOfficeBox, 2)
        Me.txtPrivatePostOfficeBox.Dirty = False
        Me.txtPrivatePostOfficeBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivatePostOfficeBox.Name = "txtPrivatePostOfficeBox"
        '
        'Label12
        '
        resources.ApplyResources(Label12, "Label12")
        Label12.Name = "Label12"
        '
        'txtPrivateAddressAdditionalInfo
        '
        resources.ApplyResources(Me.txtPrivateAddressAdditionalInfo, "txtPrivateAddressAdditionalInfo")
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateAddressAdditionalInfo, 4)
        Me.txtPrivateAddressAdditionalInfo.Dirty = False
        Me.txtPrivateAddressAdditionalInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateAddressAdditionalInfo.Name = "txtPrivateAddressAdditionalInfo"
        '
        'txtPrivateCountry
        '
        resources.ApplyResources(Me.txtPrivateCountry, "txtPrivateCountry")
        Me.txtPrivateCountry.AutoCompleteActiveList = True
        Me.txtPrivateCountry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPrivateCountry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtPrivateCountry.Dirty = False
        Me.txtPrivateCountry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateCountry.Name = "txtPrivateCountry"
        '
        'Label30
        '
        resources.ApplyResources(Label30, "Label30")
        Label30.Name = "Label30"
        '
        'Label15
        '
        resources.ApplyResources(Label15, "Label15")
        Label15.Name = "Label15"
        '
        'txtPrivateState
        '
        resources.ApplyResources(Me.txtPrivateState, "txtPrivateState")
        Me.txtPrivateState.AutoCompleteActiveList = True
        Me.txtPrivateState.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtPrivateState.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel14.SetColumnSpan(Me.txtPrivateState, 2)
        Me.txtPrivateState.Dirty = False
        Me.txtPrivateState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPrivateState.Name = "txtPrivateState"
        '
        'btnPrivateTelMove
        '
        Me.btnPrivateTelMove.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnPrivateTelMove, "btnPrivateTelMove")
        Me.btnPrivateTelMove.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPrivateTelMove.Name = "btnPrivateTelMove"
        Me.btnPrivateTelMove.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPrivateTelMove.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPrivateTelMove.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPrivateTelMove.UseVisualStyleBackColor = False
        '
        'btnPrivateEMailMove
        '
        Me.btnPrivateEMailMove.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnPrivateEMailMove, "btnPrivateEMailMove")
        Me.btnPrivateEMailMove.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPrivateEMailMove.Name = "btnPrivateEMailMove"
        Me.btnPrivateEMailMove.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPrivateEMailMove.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPrivateEMailMove.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPrivateEMailMove.UseVisualStyleBackColor = False
        '
        'btnPrivateEMailMoveToPerson
        '
        Me.btnPrivateEMailMoveToPerson.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnPrivateEMailMoveToPerson, "btnPrivateEMailMoveToPerson")
        Me.btnPrivateEMailMoveToPerson.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPrivateEMailMoveToPerson.Name = "btnPrivateEMailMoveToPerson"
        Me.btnPrivateEMailMoveToPerson.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPrivateEMailMoveToPerson.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPrivateEMailMoveToPerson.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPrivateEMailMoveToPerson.UseVisualStyleBackColor = False
        '
        'cmbPrivateTelType
        '
        resources.ApplyResources(Me.cmbPrivateTelType, "cmbPrivateTelType")
        Me.cmbPrivateTelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrivateTelType.FormattingEnabled = True
        Me.cmbPrivateTelType.Items.AddRange(New Object() {resources.GetString("cmbPrivateTelType.Items"), resources.GetString("cmbPrivateTelType.Items1"), resources.GetString("cmbPrivateTelType.Items2"), resources.GetString("cmbPrivateTelType.Items3"), resources.GetString("cmbPrivateTelType.Items4"), resources.GetString("cmbPrivateTelType.Items5"), resources.GetString("cmbPrivateTelType.Items6"), resources.GetString("cmbPrivateTelType.Items7"), resources.GetString("cmbPrivateTelType.Items8"), resources.GetString("cmbPrivateTelType.Items9")})
        Me.cmbPrivateTelType.Name = "cmbPrivateTelType"
        '
        'TableLayoutPanel18
        '
        resources.ApplyResources(TableLayoutPanel18, "TableLayoutPanel18")
        TableLayoutPanel18.Controls.Add(Label23, 0, 11)
        TableLayoutPanel18.Controls.Add(Me.txtWorkCountry, 1, 11)
        TableLayoutPanel18.Controls.Add(Label16, 0, 0)
        TableLayoutPanel18.Controls.Add(Me.txtWorkOrganizationName, 1, 0)
        TableLayoutPanel18.Controls.Add(Label32, 0, 2)
        TableLayoutPanel18.Controls.Add(Me.txtWorkSection, 1, 2)
        TableLayoutPanel18.Controls.Add(Label28, 0, 1)
        TableLayoutPanel18.Controls.Add(Me.txtWorkOffice, 1, 1)
        TableLayoutPanel18.Controls.Add(Label29, 0, 5)
        TableLayoutPanel18.Controls.Add(Me.txtWorkPosition, 1, 5)
        TableLayoutPanel18.Controls.Add(Label19, 0, 4)
        TableLayoutPanel18.Controls.Add(Me.txtWorkTitle, 1, 4)
        TableLayoutPanel18.Controls.Add(Label26, 0, 9)
        TableLayoutPanel18.Controls.Add(Label34, 2, 9)
        TableLayoutPanel18.Controls.Add(Me.txtWorkCity, 3, 9)
        TableLayoutPanel18.Controls.Add(Me.txtWorkPostalCode, 1, 9)
        TableLayoutPanel18.Controls.Add(Label27, 0, 12)
        TableLayoutPanel18.Controls.Add(Me.txtWorkState, 1, 12)
        TableLayoutPanel18.Controls.Add(Me.imgWorkLogo, 4, 0)
        TableLayoutPanel18.Controls.Add(Me.txtWorkStreet, 1, 8)
        TableLayoutPanel18.Controls.Add(Label25, 0, 8)
        TableLayoutPanel18.Controls.Add(Label20, 2, 8)
        TableLayoutPanel18.Controls.Add(Me.txtWorkPostOfficeBox, 3, 8)
        TableLayoutPanel18.Controls.Add(Label33, 0, 7)
        TableLayoutPanel18.Controls.Add(Me.txtWorkAddressAdditionalInfo, 1, 7)
        TableLayoutPanel18.Name = "TableLayoutPanel18"
        '
        'Label23
        '
        resources.ApplyResources(Label23, "Label23")
        Label23.Name = "Label23"
        '
        'txtWorkCountry
        '
        resources.ApplyResources(Me.txtWorkCountry, "txtWorkCountry")
        Me.txtWorkCountry.AutoCompleteActiveList = True
        Me.txtWorkCountry.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtWorkCountry.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkCountry, 3)
        Me.txtWorkCountry.Dirty = False
        Me.txtWorkCountry.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkCountry.Name = "txtWorkCountry"
        '
        'Label16
        '
        resources.ApplyResources(Label16, "Label16")
        Label16.Name = "Label16"
        '
        'txtWorkOrganizationName
        '
        resources.ApplyResources(Me.txtWorkOrganizationName, "txtWorkOrganizationName")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkOrganizationName, 3)
        Me.txtWorkOrganizationName.Dirty = False
        Me.txtWorkOrganizationName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkOrganizationName.Name = "txtWorkOrganizationName"
        '
        'Label32
        '
        resources.ApplyResources(Label32, "Label32")
        Label32.Name = "Label32"
        '
        'txtWorkSection
        '
        resources.ApplyResources(Me.txtWorkSection, "txtWorkSection")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkSection, 3)
        Me.txtWorkSection.Dirty = False
        Me.txtWorkSection.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkSection.Name = "txtWorkSection"
        '
        'Label28
        '
        resources.ApplyResources(Label28, "Label28")
        Label28.Name = "Label28"
        '
        'txtWorkOffice
        '
        resources.ApplyResources(Me.txtWorkOffice, "txtWorkOffice")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkOffice, 3)
        Me.txtWorkOffice.Dirty = False
        Me.txtWorkOffice.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkOffice.Name = "txtWorkOffice"
        '
        'Label29
        '
        resources.ApplyResources(Label29, "Label29")
        Label29.Name = "Label29"
        '
        'txtWorkPosition
        '
        resources.ApplyResources(Me.txtWorkPosition, "txtWorkPosition")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkPosition, 3)
        Me.txtWorkPosition.Dirty = False
        Me.txtWorkPosition.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkPosition.Name = "txtWorkPosition"
        '
        'Label19
        '
        resources.ApplyResources(Label19, "Label19")
        Label19.Name = "Label19"
        '
        'txtWorkTitle
        '
        resources.ApplyResources(Me.txtWorkTitle, "txtWorkTitle")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkTitle, 3)
        Me.txtWorkTitle.Dirty = False
        Me.txtWorkTitle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkTitle.Name = "txtWorkTitle"
        '
        'Label26
        '
        resources.ApplyResources(Label26, "Label26")
        Label26.Name = "Label26"
        '
        'Label34
        '
        resources.ApplyResources(Label34, "Label34")
        Label34.Name = "Label34"
        '
        'txtWorkCity
        '
        resources.ApplyResources(Me.txtWorkCity, "txtWorkCity")
        Me.txtWorkCity.Dirty = False
        Me.txtWorkCity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkCity.Name = "txtWorkCity"
        '
        'txtWorkPostalCode
        '
        resources.ApplyResources(Me.txtWorkPostalCode, "txtWorkPostalCode")
        Me.txtWorkPostalCode.Dirty = False
        Me.txtWorkPostalCode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkPostalCode.Name = "txtWorkPostalCode"
        '
        'Label27
        '
        resources.ApplyResources(Label27, "Label27")
        Label27.Name = "Label27"
        '
        'txtWorkState
        '
        resources.ApplyResources(Me.txtWorkState, "txtWorkState")
        Me.txtWorkState.AutoCompleteActiveList = True
        Me.txtWorkState.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtWorkState.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkState, 3)
        Me.txtWorkState.Dirty = False
        Me.txtWorkState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkState.Name = "txtWorkState"
        '
        'imgWorkLogo
        '
        Me.imgWorkLogo.BackColor = System.Drawing.Color.LightGray
        Me.imgWorkLogo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.imgWorkLogo, "imgWorkLogo")
        Me.imgWorkLogo.Name = "imgWorkLogo"
        TableLayoutPanel18.SetRowSpan(Me.imgWorkLogo, 6)
        Me.imgWorkLogo.TabStop = False
        '
        'txtWorkStreet
        '
        resources.ApplyResources(Me.txtWorkStreet, "txtWorkStreet")
        Me.txtWorkStreet.Dirty = False
        Me.txtWorkStreet.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkStreet.Name = "txtWorkStreet"
        '
        'Label25
        '
        resources.ApplyResources(Label25, "Label25")
        Label25.Name = "Label25"
        '
        'Label20
        '
        resources.ApplyResources(Label20, "Label20")
        Label20.Name = "Label20"
        '
        'txtWorkPostOfficeBox
        '
        resources.ApplyResources(Me.txtWorkPostOfficeBox, "txtWorkPostOfficeBox")
        Me.txtWorkPostOfficeBox.Dirty = False
        Me.txtWorkPostOfficeBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkPostOfficeBox.Name = "txtWorkPostOfficeBox"
        '
        'Label33
        '
        resources.ApplyResources(Label33, "Label33")
        Label33.Name = "Label33"
        '
        'txtWorkAddressAdditionalInfo
        '
        resources.ApplyResources(Me.txtWorkAddressAdditionalInfo, "txtWorkAddressAdditionalInfo")
        TableLayoutPanel18.SetColumnSpan(Me.txtWorkAddressAdditionalInfo, 3)
        Me.txtWorkAddressAdditionalInfo.Dirty = False
        Me.txtWorkAddressAdditionalInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkAddressAdditionalInfo.Name = "txtWorkAddressAdditionalInfo"
        '
        'TableLayoutPanel22
        '
        resources.ApplyResources(TableLayoutPanel22, "TableLayoutPanel22")
        TableLayoutPanel22.Controls.Add(Me.txtWorkParcelLabel, 1, 2)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailWork, 4, 12)
        TableLayoutPanel22.Controls.Add(Label35, 0, 11)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailAdd, 4, 11)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailStandard, 4, 13)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailDel, 4, 14)
        TableLayoutPanel22.Controls.Add(Label36, 0, 10)
        TableLayoutPanel22.Controls.Add(Me.lstWorkEMail, 1, 12)
        TableLayoutPanel22.Controls.Add(Me.txtWorkEMail, 1, 11)
        TableLayoutPanel22.Controls.Add(Me.txtWorkWebSite, 1, 10)
        TableLayoutPanel22.Controls.Add(Me.btnWorkWebSite, 4, 10)
        TableLayoutPanel22.Controls.Add(Label37, 0, 5)
        TableLayoutPanel22.Controls.Add(Me.lstWorkTel, 1, 6)
        TableLayoutPanel22.Controls.Add(Me.btnWorkTelAdd, 4, 5)
        TableLayoutPanel22.Controls.Add(Me.btnWorkTelEdit, 4, 6)
        TableLayoutPanel22.Controls.Add(Me.btnWorkTelStandard, 4, 7)
        TableLayoutPanel22.Controls.Add(Me.telWorkTelDel, 4, 8)
        TableLayoutPanel22.Controls.Add(Me.txtWorkTel, 1, 5)
        TableLayoutPanel22.Controls.Add(Me.cmbWorkTelType, 3, 5)
        TableLayoutPanel22.Controls.Add(Me.chkWorkMessageOption, 3, 8)
        TableLayoutPanel22.Controls.Add(Me.chkWorkSpeechOption, 3, 6)
        TableLayoutPanel22.Controls.Add(Me.chkWorkFaxOption, 3, 7)
        TableLayoutPanel22.Controls.Add(Label38, 0, 0)
        TableLayoutPanel22.Controls.Add(Me.txtWorkPostLabel, 1, 0)
        TableLayoutPanel22.Controls.Add(Me.btnWorkLabelPostGenerator, 4, 0)
        TableLayoutPanel22.Controls.Add(Label39, 0, 2)
        TableLayoutPanel22.Controls.Add(Me.btnWorkParcelLabel, 4, 2)
        TableLayoutPanel22.Controls.Add(Me.btnWorkTelMove, 0, 6)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailMove, 0, 12)
        TableLayoutPanel22.Controls.Add(Me.btnWorkEMailMoveToPerson, 0, 13)
        TableLayoutPanel22.Name = "TableLayoutPanel22"
        '
        'txtWorkParcelLabel
        '
        TableLayoutPanel22.SetColumnSpan(Me.txtWorkParcelLabel, 3)
        Me.txtWorkParcelLabel.Dirty = False
        resources.ApplyResources(Me.txtWorkParcelLabel, "txtWorkParcelLabel")
        Me.txtWorkParcelLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkParcelLabel.Name = "txtWorkParcelLabel"
        TableLayoutPanel22.SetRowSpan(Me.txtWorkParcelLabel, 2)
        '
        'btnWorkEMailWork
        '
        resources.ApplyResources(Me.btnWorkEMailWork, "btnWorkEMailWork")
        Me.btnWorkEMailWork.Name = "btnWorkEMailWork"
        Me.btnWorkEMailWork.UseVisualStyleBackColor = True
        '
        'Label35
        '
        resources.ApplyResources(Label35, "Label35")
        Label35.Name = "Label35"
        '
        'btnWorkEMailAdd
        '
        resources.ApplyResources(Me.btnWorkEMailAdd, "btnWorkEMailAdd")
        Me.btnWorkEMailAdd.Name = "btnWorkEMailAdd"
        Me.btnWorkEMailAdd.UseVisualStyleBackColor = True
        '
        'btnWorkEMailStandard
        '
        resources.ApplyResources(Me.btnWorkEMailStandard, "btnWorkEMailStandard")
        Me.btnWorkEMailStandard.Name = "btnWorkEMailStandard"
        Me.btnWorkEMailStandard.UseVisualStyleBackColor = True
        '
        'btnWorkEMailDel
        '
        resources.ApplyResources(Me.btnWorkEMailDel, "btnWorkEMailDel")
        Me.btnWorkEMailDel.Name = "btnWorkEMailDel"
        Me.btnWorkEMailDel.UseVisualStyleBackColor = True
        '
        'Label36
        '
        resources.ApplyResources(Label36, "Label36")
        Label36.Name = "Label36"
        '
        'lstWorkEMail
        '
        Me.lstWorkEMail.ChangeEditedItemToPreferred = False
        TableLayoutPanel22.SetColumnSpan(Me.lstWorkEMail, 3)
        Me.lstWorkEMail.Dirty = False
        resources.ApplyResources(Me.lstWorkEMail, "lstWorkEMail")
        Me.lstWorkEMail.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstWorkEMail.DrawSelectedSeparateLines = True
        Me.lstWorkEMail.Editable = True
        Me.lstWorkEMail.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstWorkEMail.Name = "lstWorkEMail"
        TableLayoutPanel22.SetRowSpan(Me.lstWorkEMail, 3)
        Me.lstWorkEMail.SelectedBackColor = System.Drawing.Color.Yellow
        Me.lstWorkEMail.SelectedForeColor = System.Drawing.Color.Black
        Me.lstWorkEMail.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'txtWorkEMail
        '
        resources.ApplyResources(Me.txtWorkEMail, "txtWorkEMail")
        Me.txtWorkEMail.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtWorkEMail.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel22.SetColumnSpan(Me.txtWorkEMail, 3)
        Me.txtWorkEMail.Name = "txtWorkEMail"
        '
        'txtWorkWebSite
        '
        resources.ApplyResources(Me.txtWorkWebSite, "txtWorkWebSite")
        TableLayoutPanel22.SetColumnSpan(Me.txtWorkWebSite, 3)
        Me.txtWorkWebSite.Dirty = False
        Me.txtWorkWebSite.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkWebSite.Name = "txtWorkWebSite"
        '
        'btnWorkWebSite
        '
        resources.ApplyResources(Me.btnWorkWebSite, "btnWorkWebSite")
        Me.btnWorkWebSite.Name = "btnWorkWebSite"
        Me.btnWorkWebSite.UseVisualStyleBackColor = True
        '
        'Label37
        '
        resources.ApplyResources(Label37, "Label37")
        Label37.Name = "Label37"
        '
        'lstWorkTel
        '
        Me.lstWorkTel.ChangeEditedItemToPreferred = False
        TableLayoutPanel22.SetColumnSpan(Me.lstWorkTel, 2)
        Me.lstWorkTel.Dirty = False
        resources.ApplyResources(Me.lstWorkTel, "lstWorkTel")
        Me.lstWorkTel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstWorkTel.DrawSelectedSeparateLines = True
        Me.lstWorkTel.Editable = True
        Me.lstWorkTel.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstWorkTel.Name = "lstWorkTel"
        Me.lstWorkTel.OnlyOncePreferredItem = False
        TableLayoutPanel22.SetRowSpan(Me.lstWorkTel, 3)
        Me.lstWorkTel.SelectedBackColor = System.Drawing.Color.Yellow
        Me.lstWorkTel.SelectedForeColor = System.Drawing.Color.Black
        Me.lstWorkTel.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'btnWorkTelAdd
        '
        resources.ApplyResources(Me.btnWorkTelAdd, "btnWorkTelAdd")
        Me.btnWorkTelAdd.Name = "btnWorkTelAdd"
        Me.btnWorkTelAdd.UseVisualStyleBackColor = True
        '
        'btnWorkTelEdit
        '
        resources.ApplyResources(Me.btnWorkTelEdit, "btnWorkTelEdit")
        Me.btnWorkTelEdit.Name = "btnWorkTelEdit"
        Me.btnWorkTelEdit.UseVisualStyleBackColor = True
        '
        'btnWorkTelStandard
        '
        resources.ApplyResources(Me.btnWorkTelStandard, "btnWorkTelStandard")
        Me.btnWorkTelStandard.Name = "btnWorkTelStandard"
        Me.btnWorkTelStandard.UseVisualStyleBackColor = True
        '
        'telWorkTelDel
        '
        resources.ApplyResources(Me.telWorkTelDel, "telWorkTelDel")
        Me.telWorkTelDel.Name = "telWorkTelDel"
        Me.telWorkTelDel.UseVisualStyleBackColor = True
        '
        'txtWorkTel
        '
        resources.ApplyResources(Me.txtWorkTel, "txtWorkTel")
        Me.txtWorkTel.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtWorkTel.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        TableLayoutPanel22.SetColumnSpan(Me.txtWorkTel, 2)
        Me.txtWorkTel.Name = "txtWorkTel"
        '
        'cmbWorkTelType
        '
        resources.ApplyResources(Me.cmbWorkTelType, "cmbWorkTelType")
        Me.cmbWorkTelType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWorkTelType.FormattingEnabled = True
        Me.cmbWorkTelType.Items.AddRange(New Object() {resources.GetString("cmbWorkTelType.Items"), resources.GetString("cmbWorkTelType.Items1"), resources.GetString("cmbWorkTelType.Items2"), resources.GetString("cmbWorkTelType.Items3"), resources.GetString("cmbWorkTelType.Items4"), resources.GetString("cmbWorkTelType.Items5"), resources.GetString("cmbWorkTelType.Items6"), resources.GetString("cmbWorkTelType.Items7"), resources.GetString("cmbWorkTelType.Items8"), resources.GetString("cmbWorkTelType.Items9")})
        Me.cmbWorkTelType.Name = "cmbWorkTelType"
        '
        'chkWorkMessageOption
        '
        resources.ApplyResources(Me.chkWorkMessageOption, "chkWorkMessageOption")
        Me.chkWorkMessageOption.Name = "chkWorkMessageOption"
        Me.chkWorkMessageOption.UseVisualStyleBackColor = True
        '
        'chkWorkSpeechOption
        '
        resources.ApplyResources(Me.chkWorkSpeechOption, "chkWorkSpeechOption")
        Me.chkWorkSpeechOption.Name = "chkWorkSpeechOption"
        Me.chkWorkSpeechOption.UseVisualStyleBackColor = True
        '
        'chkWorkFaxOption
        '
        resources.ApplyResources(Me.chkWorkFaxOption, "chkWorkFaxOption")
        Me.chkWorkFaxOption.Name = "chkWorkFaxOption"
        Me.chkWorkFaxOption.UseVisualStyleBackColor = True
        '
        'Label38
        '
        resources.ApplyResources(Label38, "Label38")
        Label38.Name = "Label38"
        '
        'txtWorkPostLabel
        '
        TableLayoutPanel22.SetColumnSpan(Me.txtWorkPostLabel, 3)
        Me.txtWorkPostLabel.Dirty = False
        resources.ApplyResources(Me.txtWorkPostLabel, "txtWorkPostLabel")
        Me.txtWorkPostLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWorkPostLabel.Name = "txtWorkPostLabel"
        TableLayoutPanel22.SetRowSpan(Me.txtWorkPostLabel, 2)
        '
        'btnWorkLabelPostGenerator
        '
        resources.ApplyResources(Me.btnWorkLabelPostGenerator, "btnWorkLabelPostGenerator")
        Me.btnWorkLabelPostGenerator.Name = "btnWorkLabelPostGenerator"
        Me.btnWorkLabelPostGenerator.UseVisualStyleBackColor = True
        '
        'Label39
        '
        resources.ApplyResources(Label39, "Label39")
        Label39.Name = "Label39"
        '
        'btnWorkParcelLabel
        '
        resources.ApplyResources(Me.btnWorkParcelLabel, "btnWorkParcelLabel")
        Me.btnWorkParcelLabel.Name = "btnWorkParcelLabel"
        Me.btnWorkParcelLabel.UseVisualStyleBackColor = True
        '
        'btnWorkTelMove
        '
        Me.btnWorkTelMove.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnWorkTelMove, "btnWorkTelMove")
        Me.btnWorkTelMove.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWorkTelMove.Name = "btnWorkTelMove"
        Me.btnWorkTelMove.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnWorkTelMove.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWorkTelMove.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWorkTelMove.UseVisualStyleBackColor = False
        '
        'btnWorkEMailMove
        '
        Me.btnWorkEMailMove.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnWorkEMailMove, "btnWorkEMailMove")
        Me.btnWorkEMailMove.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWorkEMailMove.Name = "btnWorkEMailMove"
        Me.btnWorkEMailMove.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnWorkEMailMove.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWorkEMailMove.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWorkEMailMove.UseVisualStyleBackColor = False
        '
        'btnWorkEMailMoveToPerson
        '
        Me.btnWorkEMailMoveToPerson.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.btnWorkEMailMoveToPerson, "btnWorkEMailMoveToPerson")
        Me.btnWorkEMailMoveToPerson.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWorkEMailMoveToPerson.Name = "btnWorkEMailMoveToPerson"
        Me.btnWorkEMailMoveToPerson.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnWorkEMailMoveToPerson.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWorkEMailMoveToPerson.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWorkEMailMoveToPerson.UseVisualStyleBackColor = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle3
        resources.ApplyResources(Me.DataGridViewTextBoxColumn1, "DataGridViewTextBoxColumn1")
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle4
        resources.ApplyResources(Me.DataGridViewTextBoxColumn2, "DataGridViewTextBoxColumn2")
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TabControlVCard
        '
        Me.TabControlVCard.ContentDrawing.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControlVCard.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabControlVCard.Controls.Add(Me.tpSummery)
        Me.TabControlVCard.Controls.Add(Me.tpPerson)
        Me.TabControlVCard.Controls.Add(Me.tpPrivate)
        Me.TabControlVCard.Controls.Add(Me.tpWorkBase)
        Me.TabControlVCard.Controls.Add(Me.tpWorkContact)
        Me.TabControlVCard.Controls.Add(Me.tpNote)
        resources.ApplyResources(Me.TabControlVCard, "TabControlVCard")
        Me.TabControlVCard.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControlVCard.Name = "TabControlVCard"
        Me.TabControlVCard.SelectedIndex = 0
        Me.TabControlVCard.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpSummery
        '
        Me.tpSummery.BackColor = System.Drawing.Color.White
        Me.tpSummery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpSummery.Controls.Add(TableLayoutPanel26)
        resources.ApplyResources(Me.tpSummery, "tpSummery")
        Me.tpSummery.Name = "tpSummery"
        Me.tpSummery.TabColor = System.Drawing.Color.White
        Me.tpSummery.TabColorSelected = System.Drawing.Color.White
        Me.tpSummery.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpSummery.TabForeColor = System.Drawing.Color.Black
        Me.tpSummery.Tag = ""
        Me.tpSummery.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpSummery.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpPerson
        '
        Me.tpPerson.BackColor = System.Drawing.Color.White
        Me.tpPerson.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPerson.Controls.Add(TableLayoutPanel9)
        resources.ApplyResources(Me.tpPerson, "tpPerson")
        Me.tpPerson.Name = "tpPerson"
        Me.tpPerson.TabColor = System.Drawing.Color.GreenYellow
        Me.tpPerson.TabColorSelected = System.Drawing.Color.GreenYellow
        Me.tpPerson.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpPerson.TabForeColor = System.Drawing.Color.Black
        Me.tpPerson.Tag = ""
        Me.tpPerson.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpPerson.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpPrivate
        '
        Me.tpPrivate.BackColor = System.Drawing.Color.White
        Me.tpPrivate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPrivate.Controls.Add(TableLayoutPanel14)
        resources.ApplyResources(Me.tpPrivate, "tpPrivate")
        Me.tpPrivate.Name = "tpPrivate"
        Me.tpPrivate.TabColor = System.Drawing.Color.SkyBlue
        Me.tpPrivate.TabColorSelected = System.Drawing.Color.SkyBlue
        Me.tpPrivate.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpPrivate.TabForeColor = System.Drawing.Color.Black
        Me.tpPrivate.Tag = ""
        Me.tpPrivate.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpPrivate.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpWorkBase
        '
        Me.tpWorkBase.BackColor = System.Drawing.Color.White
        Me.tpWorkBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpWorkBase.Controls.Add(TableLayoutPanel18)
        resources.ApplyResources(Me.tpWorkBase, "tpWorkBase")
        Me.tpWorkBase.Name = "tpWorkBase"
        Me.tpWorkBase.TabColor = System.Drawing.Color.Orange
        Me.tpWorkBase.TabColorSelected = System.Drawing.Color.Orange
        Me.tpWorkBase.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpWorkBase.TabForeColor = System.Drawing.Color.Black
        Me.tpWorkBase.Tag = ""
        Me.tpWorkBase.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpWorkBase.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpWorkContact
        '
        Me.tpWorkContact.BackColor = System.Drawing.Color.White
        Me.tpWorkContact.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpWorkContact.Controls.Add(TableLayoutPanel22)
        resources.ApplyResources(Me.tpWorkContact, "tpWorkContact")
        Me.tpWorkContact.Name = "tpWorkContact"
        Me.tpWorkContact.TabColor = System.Drawing.Color.Yellow
        Me.tpWorkContact.TabColorSelected = System.Drawing.Color.Yellow
        Me.tpWorkContact.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpWorkContact.TabForeColor = System.Drawing.Color.Black
        Me.tpWorkContact.Tag = ""
        Me.tpWorkContact.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpWorkContact.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tpNote
        '
        Me.tpNote.BackColor = System.Drawing.Color.White
        Me.tpNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpNote.Controls.Add(Me.txtNote)
        resources.ApplyResources(Me.tpNote, "tpNote")
        Me.tpNote.Name = "tpNote"
        Me.tpNote.TabColor = System.Drawing.Color.Silver
        Me.tpNote.TabColorSelected = System.Drawing.Color.Silver
        Me.tpNote.TabFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpNote.TabForeColor = System.Drawing.Color.Black
        Me.tpNote.Tag = ""
        Me.tpNote.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tpNote.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'txtNote
        '
        Me.txtNote.AcceptsReturn = True
        Me.txtNote.AcceptsTab = True
        Me.txtNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNote.Dirty = False
        resources.ApplyResources(Me.txtNote, "txtNote")
        Me.txtNote.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNote.HideSelection = False
        Me.txtNote.Name = "txtNote"
        '
        'VCardControl
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControlVCard)
        MyBase.Name = "VCardControl"
        TableLayoutPanel26.ResumeLayout(False)
        TableLayoutPanel26.PerformLayout()
        CType(Me.dgvSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgSummery, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgSumLogo, System.ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel9.ResumeLayout(False)
        TableLayoutPanel9.PerformLayout()
        CType(Me.imgPerson, System.ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel14.ResumeLayout(False)
        TableLayoutPanel14.PerformLayout()
        TableLayoutPanel18.ResumeLayout(False)
        TableLayoutPanel18.PerformLayout()
        CType(Me.imgWorkLogo, System.ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel22.ResumeLayout(False)
        TableLayoutPanel22.PerformLayout()
        Me.TabControlVCard.ResumeLayout(False)
        Me.tpSummery.ResumeLayout(False)
        Me.tpPerson.ResumeLayout(False)
        Me.tpPrivate.ResumeLayout(False)
        Me.tpWorkBase.ResumeLayout(False)
        Me.tpWorkContact.ResumeLayout(False)
        Me.tpNote.ResumeLayout(False)
        Me.tpNote.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
