Namespace RenraRia.Dialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileActionDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileActionDialog))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpDetails = New System.Windows.Forms.TableLayoutPanel()
        Me.flpStatus = New System.Windows.Forms.FlowLayoutPanel()
        Me.staCount = New System.Windows.Forms.Label()
        Me.labElements = New System.Windows.Forms.Label()
        Me.staSourceDir = New System.Windows.Forms.Label()
        Me.labTo = New System.Windows.Forms.Label()
        Me.staDestDir = New System.Windows.Forms.Label()
        Me.staAction = New System.Windows.Forms.Label()
        Me.tlpProgress = New System.Windows.Forms.TableLayoutPanel()
        Me.txtName = New System.Windows.Forms.Label()
        Me.txtRestElemente = New System.Windows.Forms.Label()
        Me.txtRestDauer = New System.Windows.Forms.Label()
        Me.staPercent = New System.Windows.Forms.Label()
        Me.btnPAUSE_CONTINUE = New ColorButton()
        Me.pbStatus = New WPProgress()
        Me.btnCANCEL = New ColorButton()
        Me.tlpReplaceOrIgnore = New System.Windows.Forms.TableLayoutPanel()
        Me.staStatement = New System.Windows.Forms.Label()
        Me.btnReplace = New ColorButton()
        Me.btnIgnore = New ColorButton()
        Me.btnChoice = New ColorButton()
        Me.tlpWindowSize = New System.Windows.Forms.TableLayoutPanel()
        Me.btnWindowSize = New ColorButton()
        Me.labDetails = New System.Windows.Forms.Label()
        Me.tlpMaster.SuspendLayout()
        Me.tlpDetails.SuspendLayout()
        Me.flpStatus.SuspendLayout()
        Me.tlpProgress.SuspendLayout()
        Me.tlpReplaceOrIgnore.SuspendLayout()
        Me.tlpWindowSize.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        Me.tlpMaster.BackColor = System.Drawing.Color.White
        Me.tlpMaster.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.tlpMaster.ColumnCount = 1
        Me.tlpMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.Controls.Add(Me.tlpDetails, 0, 0)
        Me.tlpMaster.Controls.Add(Me.tlpWindowSize, 0, 1)
        Me.tlpMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMaster.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tlpMaster.Location = New System.Drawing.Point(0, 0)
        Me.tlpMaster.Name = ""
        Me.tlpMaster.RowCount = 2
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.tlpMaster.Size = New System.Drawing.Size(444, 256)
        Me.tlpMaster.TabIndex = 0
        '
        'tlpDetails
        '
        Me.tlpDetails.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpDetails.AutoSize = True
        Me.tlpDetails.ColumnCount = 1
        Me.tlpDetails.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDetails.Controls.Add(Me.flpStatus, 0, 0)
        Me.tlpDetails.Controls.Add(Me.tlpProgress, 0, 1)
        Me.tlpDetails.Controls.Add(Me.tlpReplaceOrIgnore, 0, 2)
        Me.tlpDetails.Location = New System.Drawing.Point(23, 1)
        Me.tlpDetails.Margin = New System.Windows.Forms.Padding(22, 0, 25, 0)
        Me.tlpDetails.Name = ""
        Me.tlpDetails.RowCount = 3
        Me.tlpDetails.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDetails.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDetails.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDetails.Size = New System.Drawing.Size(395, 209)
        Me.tlpDetails.TabIndex = 0
        '
        'flpStatus
        '
        Me.flpStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpStatus.AutoSize = True
        Me.flpStatus.Controls.Add(Me.staCount)
        Me.flpStatus.Controls.Add(Me.labElements)
        Me.flpStatus.Controls.Add(Me.staSourceDir)
        Me.flpStatus.Controls.Add(Me.labTo)
        Me.flpStatus.Controls.Add(Me.staDestDir)
        Me.flpStatus.Controls.Add(Me.staAction)
        Me.flpStatus.Location = New System.Drawing.Point(0, 0)
        Me.flpStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.flpStatus.Name = ""
        Me.flpStatus.Size = New System.Drawing.Size(395, 1)
        Me.flpStatus.TabIndex = 1
        '
        'staCount
        '
        Me.staCount.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staCount.AutoSize = True
        Me.staCount.Location = New System.Drawing.Point(0, 0)
        Me.staCount.Margin = New System.Windows.Forms.Padding(0)
        Me.staCount.Name = ""
        Me.staCount.Size = New System.Drawing.Size(13, 13)
        Me.staCount.TabIndex = 0
        Me.staCount.Text = ""
        '
        'labElements
        '
        Me.labElements.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labElements.AutoSize = True
        Me.labElements.Location = New System.Drawing.Point(13, 0)
        Me.labElements.Margin = New System.Windows.Forms.Padding(0)
        Me.labElements.Name = ""
        Me.labElements.Size = New System.Drawing.Size(110, 13)
        Me.labElements.TabIndex = 0
        Me.labElements.Text = ""
        '
        'staSourceDir
        '
        Me.staSourceDir.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staSourceDir.AutoSize = True
        Me.staSourceDir.BackColor = System.Drawing.Color.White
        Me.staSourceDir.ForeColor = System.Drawing.Color.RoyalBlue
        Me.staSourceDir.Location = New System.Drawing.Point(123, 0)
        Me.staSourceDir.Margin = New System.Windows.Forms.Padding(0)
        Me.staSourceDir.Name = ""
        Me.staSourceDir.Size = New System.Drawing.Size(61, 13)
        Me.staSourceDir.TabIndex = 0
        Me.staSourceDir.Text = ""
        '
        'labTo
        '
        Me.labTo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labTo.AutoSize = True
        Me.labTo.Location = New System.Drawing.Point(184, 0)
        Me.labTo.Margin = New System.Windows.Forms.Padding(0)
        Me.labTo.Name = ""
        Me.labTo.Size = New System.Drawing.Size(31, 13)
        Me.labTo.TabIndex = 0
        Me.labTo.Text = ""
        '
        'staDestDir
        '
        Me.staDestDir.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staDestDir.AutoSize = True
        Me.staDestDir.BackColor = System.Drawing.Color.White
        Me.staDestDir.ForeColor = System.Drawing.Color.RoyalBlue
        Me.staDestDir.Location = New System.Drawing.Point(215, 0)
        Me.staDestDir.Margin = New System.Windows.Forms.Padding(0)
        Me.staDestDir.Name = ""
        Me.staDestDir.Size = New System.Drawing.Size(61, 13)
        Me.staDestDir.TabIndex = 0
        Me.staDestDir.Text = ""
        '
        'staAction
        '
        Me.staAction.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staAction.AutoSize = True
        Me.staAction.Location = New System.Drawing.Point(276, 0)
        Me.staAction.Margin = New System.Windows.Forms.Padding(0)
        Me.staAction.Name = ""
        Me.staAction.Size = New System.Drawing.Size(39, 13)
        Me.staAction.TabIndex = 0
        Me.staAction.Text = ""
        '
        'tlpProgress
        '
        Me.tlpProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpProgress.AutoSize = True
        Me.tlpProgress.ColumnCount = 3
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpProgress.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpProgress.Controls.Add(Me.txtName, 0, 2)
        Me.tlpProgress.Controls.Add(Me.txtRestElemente, 0, 4)
        Me.tlpProgress.Controls.Add(Me.txtRestDauer, 0, 3)
        Me.tlpProgress.Controls.Add(Me.staPercent, 0, 0)
        Me.tlpProgress.Controls.Add(Me.btnPAUSE_CONTINUE, 1, 0)
        Me.tlpProgress.Controls.Add(Me.pbStatus, 0, 1)
        Me.tlpProgress.Controls.Add(Me.btnCANCEL, 2, 0)
        Me.tlpProgress.Location = New System.Drawing.Point(0, -119)
        Me.tlpProgress.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpProgress.Name = ""
        Me.tlpProgress.RowCount = 5
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpProgress.Size = New System.Drawing.Size(395, 170)
        Me.tlpProgress.TabIndex = 4
        '
        'txtName
        '
        Me.txtName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.AutoEllipsis = True
        Me.tlpProgress.SetColumnSpan(Me.txtName, 3)
        Me.txtName.Location = New System.Drawing.Point(0, 121)
        Me.txtName.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.txtName.Name = ""
        Me.txtName.Size = New System.Drawing.Size(395, 13)
        Me.txtName.TabIndex = 0
        Me.txtName.Text = ""
        '
        'txtRestElemente
        '
        Me.txtRestElemente.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtRestElemente.AutoSize = True
        Me.tlpProgress.SetColumnSpan(Me.txtRestElemente, 3)
        Me.txtRestElemente.Location = New System.Drawing.Point(0, 155)
        Me.txtRestElemente.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.txtRestElemente.Name = ""
        Me.txtRestElemente.Size = New System.Drawing.Size(162, 13)
        Me.txtRestElemente.TabIndex = 0
        Me.txtRestElemente.Text = ""
        '
        'txtRestDauer
        '
        Me.txtRestDauer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtRestDauer.AutoSize = True
        Me.tlpProgress.SetColumnSpan(Me.txtRestDauer, 3)
        Me.txtRestDauer.Location = New System.Drawing.Point(0, 138)
        Me.txtRestDauer.Margin = New System.Windows.Forms.Padding(0, 2, 0, 2)
        Me.txtRestDauer.Name = ""
        Me.txtRestDauer.Size = New System.Drawing.Size(123, 13)
        Me.txtRestDauer.TabIndex = 0
        Me.txtRestDauer.Text = ""
        '
        'staPercent
        '
        Me.staPercent.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staPercent.AutoSize = True
        Me.staPercent.Font = New System.Drawing.Font("", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staPercent.Location = New System.Drawing.Point(0, 3)
        Me.staPercent.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.staPercent.Name = ""
        Me.staPercent.Size = New System.Drawing.Size(166, 18)
        Me.staPercent.TabIndex = 0
        Me.staPercent.Text = ""
        '
        'btnPAUSE_CONTINUE
        '
        Me.btnPAUSE_CONTINUE.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnPAUSE_CONTINUE.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnPAUSE_CONTINUE.Font = New System.Drawing.Font("", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnPAUSE_CONTINUE.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnPAUSE_CONTINUE.Image = Nothing
        Me.btnPAUSE_CONTINUE.Location = New System.Drawing.Point(326, 4)
        Me.btnPAUSE_CONTINUE.Name = ""
        Me.btnPAUSE_CONTINUE.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnPAUSE_CONTINUE.Size = New System.Drawing.Size(16, 16)
        Me.btnPAUSE_CONTINUE.TabIndex = 2
        Me.btnPAUSE_CONTINUE.Tag = ""
        Me.btnPAUSE_CONTINUE.Text = ""
        Me.btnPAUSE_CONTINUE.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnPAUSE_CONTINUE.UserResize = New System.Drawing.Size(0, 0)
        Me.btnPAUSE_CONTINUE.UseVisualStyleBackColor = False
        '
        'pbStatus
        '
        Me.pbStatus.Action = WPProgress.ProgressAction.Run
        Me.pbStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbStatus.BackColor = System.Drawing.SystemColors.Control
        Me.pbStatus.ColorError = System.Drawing.Color.Red
        Me.pbStatus.ColorRun = System.Drawing.Color.Green
        Me.pbStatus.ColorWait = System.Drawing.Color.Yellow
        Me.tlpProgress.SetColumnSpan(Me.pbStatus, 3)
        Me.pbStatus.DrawPercent = False
        Me.pbStatus.DrawSpeed = True
        Me.pbStatus.DrawValue = False
        Me.pbStatus.FileProgressValue = CType(0, Long)
        Me.pbStatus.Location = New System.Drawing.Point(3, 34)
        Me.pbStatus.Margin = New System.Windows.Forms.Padding(3, 10, 0, 10)
        Me.pbStatus.Name = ""
        Me.pbStatus.Size = New System.Drawing.Size(392, 75)
        Me.pbStatus.TabIndex = 3
        Me.pbStatus.ViewType = WPProgress.ProgressType.FileTransport
        '
        'btnCANCEL
        '
        Me.btnCANCEL.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnCANCEL.ButtonStyle = ColorButton.ColorButtonStyle.UserControl
        Me.btnCANCEL.Font = New System.Drawing.Font("", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.btnCANCEL.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnCANCEL.Image = Nothing
        Me.btnCANCEL.Location = New System.Drawing.Point(376, 4)
        Me.btnCANCEL.Name = ""
        Me.btnCANCEL.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnCANCEL.Size = New System.Drawing.Size(16, 16)
        Me.btnCANCEL.TabIndex = 2
        Me.btnCANCEL.Tag = ""
        Me.btnCANCEL.Text = ""
        Me.btnCANCEL.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnCANCEL.UserResize = New System.Drawing.Size(0, 0)
        Me.btnCANCEL.UseVisualStyleBackColor = False
        '
        'tlpReplaceOrIgnore
        '
        Me.tlpReplaceOrIgnore.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpReplaceOrIgnore.AutoSize = True
        Me.tlpReplaceOrIgnore.ColumnCount = 1
        Me.tlpReplaceOrIgnore.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 395.0!))
        Me.tlpReplaceOrIgnore.Controls.Add(Me.staStatement, 0, 0)
        Me.tlpReplaceOrIgnore.Controls.Add(Me.btnReplace, 0, 1)
        Me.tlpReplaceOrIgnore.Controls.Add(Me.btnIgnore, 0, 2)
        Me.tlpReplaceOrIgnore.Controls.Add(Me.btnChoice, 0, 3)
        Me.tlpReplaceOrIgnore.Location = New System.Drawing.Point(0, 51)
        Me.tlpReplaceOrIgnore.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpReplaceOrIgnore.Name = ""
        Me.tlpReplaceOrIgnore.RowCount = 4
        Me.tlpReplaceOrIgnore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpReplaceOrIgnore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpReplaceOrIgnore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpReplaceOrIgnore.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tlpReplaceOrIgnore.Size = New System.Drawing.Size(395, 158)
        Me.tlpReplaceOrIgnore.TabIndex = 5
        Me.tlpReplaceOrIgnore.Visible = False
        '
        'staStatement
        '
        Me.staStatement.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.staStatement.AutoSize = True
        Me.staStatement.Font = New System.Drawing.Font("", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staStatement.Location = New System.Drawing.Point(0, 10)
        Me.staStatement.Margin = New System.Windows.Forms.Padding(0, 10, 0, 10)
        Me.staStatement.Name = ""
        Me.staStatement.Size = New System.Drawing.Size(369, 18)
        Me.staStatement.TabIndex = 0
        Me.staStatement.Text = ""
        '
        'btnReplace
        '
        Me.btnReplace.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReplace.ButtonStyle = ColorButton.ColorButtonStyle.Flat
        Me.btnReplace.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnReplace.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnReplace.Font = New System.Drawing.Font("", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReplace.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnReplace.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.btnReplace.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReplace.Location = New System.Drawing.Point(0, 38)
        Me.btnReplace.Margin = New System.Windows.Forms.Padding(0)
        Me.btnReplace.Name = ""
        Me.btnReplace.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnReplace.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnReplace.Size = New System.Drawing.Size(395, 40)
        Me.btnReplace.TabIndex = 1
        Me.btnReplace.Text = ""
        Me.btnReplace.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReplace.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnReplace.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnReplace.UserResize = New System.Drawing.Size(0, 0)
        Me.btnReplace.UseVisualStyleBackColor = False
        '
        'btnIgnore
        '
        Me.btnIgnore.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIgnore.ButtonStyle = ColorButton.ColorButtonStyle.Flat
        Me.btnIgnore.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnIgnore.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnIgnore.Font = New System.Drawing.Font("", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIgnore.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnIgnore.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.btnIgnore.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIgnore.Location = New System.Drawing.Point(0, 78)
        Me.btnIgnore.Margin = New System.Windows.Forms.Padding(0)
        Me.btnIgnore.Name = ""
        Me.btnIgnore.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnIgnore.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnIgnore.Size = New System.Drawing.Size(395, 40)
        Me.btnIgnore.TabIndex = 1
        Me.btnIgnore.Text = ""
        Me.btnIgnore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIgnore.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnIgnore.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnIgnore.UserResize = New System.Drawing.Size(0, 0)
        Me.btnIgnore.UseVisualStyleBackColor = False
        '
        'btnChoice
        '
        Me.btnChoice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChoice.ButtonStyle = ColorButton.ColorButtonStyle.Flat
        Me.btnChoice.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnChoice.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(229, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnChoice.Font = New System.Drawing.Font("", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChoice.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnChoice.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.btnChoice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnChoice.Location = New System.Drawing.Point(0, 118)
        Me.btnChoice.Margin = New System.Windows.Forms.Padding(0)
        Me.btnChoice.Name = ""
        Me.btnChoice.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.btnChoice.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnChoice.Size = New System.Drawing.Size(395, 40)
        Me.btnChoice.TabIndex = 1
        Me.btnChoice.Text = ""
        Me.btnChoice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnChoice.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnChoice.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnChoice.UserResize = New System.Drawing.Size(0, 0)
        Me.btnChoice.UseVisualStyleBackColor = False
        '
        'tlpWindowSize
        '
        Me.tlpWindowSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpWindowSize.AutoSize = True
        Me.tlpWindowSize.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpWindowSize.ColumnCount = 2
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpWindowSize.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpWindowSize.Controls.Add(Me.btnWindowSize, 0, 0)
        Me.tlpWindowSize.Controls.Add(Me.labDetails, 1, 0)
        Me.tlpWindowSize.Location = New System.Drawing.Point(26, 222)
        Me.tlpWindowSize.Margin = New System.Windows.Forms.Padding(25, 3, 25, 3)
        Me.tlpWindowSize.Name = ""
        Me.tlpWindowSize.RowCount = 1
        Me.tlpWindowSize.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpWindowSize.Size = New System.Drawing.Size(392, 21)
        Me.tlpWindowSize.TabIndex = 1
        '
        'btnWindowSize
        '
        Me.btnWindowSize.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnWindowSize.ButtonStyle = ColorButton.ColorButtonStyle.Modern
        Me.btnWindowSize.Font = New System.Drawing.Font("", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnWindowSize.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnWindowSize.Image = Nothing
        Me.btnWindowSize.Location = New System.Drawing.Point(1, 1)
        Me.btnWindowSize.Margin = New System.Windows.Forms.Padding(1)
        Me.btnWindowSize.Name = ""
        Me.btnWindowSize.Padding = New System.Windows.Forms.Padding(1, 0, 0, 1)
        Me.btnWindowSize.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnWindowSize.Radius = 9
        Me.btnWindowSize.Size = New System.Drawing.Size(19, 19)
        Me.btnWindowSize.TabIndex = 0
        Me.btnWindowSize.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnWindowSize.UserResize = New System.Drawing.Size(0, 0)
        Me.btnWindowSize.UseVisualStyleBackColor = False
        '
        'labDetails
        '
        Me.labDetails.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.labDetails.AutoSize = True
        Me.labDetails.Location = New System.Drawing.Point(24, 4)
        Me.labDetails.Name = ""
        Me.labDetails.Size = New System.Drawing.Size(143, 13)
        Me.labDetails.TabIndex = 1
        Me.labDetails.Text = ""
        '
        'FileActionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(444, 256)
        Me.Controls.Add(Me.tlpMaster)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject(""), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(460, 295)
        Me.MinimumSize = New System.Drawing.Size(460, 173)
        Me.Name = ""
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = ""
        Me.Text = ""
        Me.tlpMaster.ResumeLayout(False)
        Me.tlpMaster.PerformLayout()
        Me.tlpDetails.ResumeLayout(False)
        Me.tlpDetails.PerformLayout()
        Me.flpStatus.ResumeLayout(False)
        Me.flpStatus.PerformLayout()
        Me.tlpProgress.ResumeLayout(False)
        Me.tlpProgress.PerformLayout()
        Me.tlpReplaceOrIgnore.ResumeLayout(False)
        Me.tlpReplaceOrIgnore.PerformLayout()
        Me.tlpWindowSize.ResumeLayout(False)
        Me.tlpWindowSize.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpDetails As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labElements As System.Windows.Forms.Label
    Friend WithEvents staSourceDir As System.Windows.Forms.Label
    Friend WithEvents labTo As System.Windows.Forms.Label
    Friend WithEvents staDestDir As System.Windows.Forms.Label
    Friend WithEvents staAction As System.Windows.Forms.Label
    Friend WithEvents flpStatus As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents staCount As System.Windows.Forms.Label
    Friend WithEvents tlpWindowSize As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnWindowSize As ColorButton
    Friend WithEvents labDetails As System.Windows.Forms.Label
    Friend WithEvents staPercent As System.Windows.Forms.Label
    Friend WithEvents btnPAUSE_CONTINUE As ColorButton
    Friend WithEvents btnCANCEL As ColorButton
    Friend WithEvents txtName As System.Windows.Forms.Label
    Friend WithEvents txtRestDauer As System.Windows.Forms.Label
    Friend WithEvents txtRestElemente As System.Windows.Forms.Label
    Public WithEvents pbStatus As WPProgress
    Friend WithEvents tlpProgress As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpReplaceOrIgnore As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents staStatement As System.Windows.Forms.Label
    Friend WithEvents btnReplace As ColorButton
    Friend WithEvents btnIgnore As ColorButton
    Friend WithEvents btnChoice As ColorButton
End Class
End Namespace
