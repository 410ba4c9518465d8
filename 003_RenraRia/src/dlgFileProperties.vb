' Designer part of a dialog form that builds two tabs and an OK, Cancel and Apply button row,
' taking texts, sizes and positions from the form's resources. The first tab is a two-column table
' where column 0 holds captions and column 1 holds value labels or the four attribute checkboxes
' in rows 11 to 14, with bordered separator labels spanning both columns. The second tab holds a
' read-only, non-sortable two-column grid. Layout stays suspended until every control is
' configured, then resumes once.
Imports RenraRia.Localization

''' <summary>
''' Zeigt Infos über ein Element an.
''' </summary>
Partial Public Class dlgFileProperties
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base cleanup run even if disposing the container throws; the
        ' container is released only when disposing is True, not on a finalizer call.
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgFileProperties))
        Me.tlpMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New ColorButton()
        Me.Cancel_Button = New ColorButton()
        Me.TabControl = New AlleTro()
        Me.tabMisc = New WPTabPage()
        Me.tlpMisc = New System.Windows.Forms.TableLayoutPanel()
        Me.labSep2 = New System.Windows.Forms.Label()
        Me.staSize = New System.Windows.Forms.Label()
        Me.labSize = New System.Windows.Forms.Label()
        Me.staPath = New System.Windows.Forms.Label()
        Me.labPath = New System.Windows.Forms.Label()
        Me.staType = New System.Windows.Forms.Label()
        Me.imgIcon = New System.Windows.Forms.PictureBox()
        Me.staSelectionInfo = New System.Windows.Forms.Label()
        Me.labSep1 = New System.Windows.Forms.Label()
        Me.labTyp = New System.Windows.Forms.Label()
        Me.labDataSize = New System.Windows.Forms.Label()
        Me.staDataSize = New System.Windows.Forms.Label()
        Me.labAttributes = New System.Windows.Forms.Label()
        Me.chkArchive = New System.Windows.Forms.CheckBox()
        Me.chkReadOnly = New System.Windows.Forms.CheckBox()
        Me.chkHidden = New System.Windows.Forms.CheckBox()
        Me.chkIndexed = New System.Windows.Forms.CheckBox()
        Me.labSep3 = New System.Windows.Forms.Label()
        Me.labFileCreated = New System.Windows.Forms.Label()
        Me.staFileCreated = New System.Windows.Forms.Label()
        Me.labFileChanged = New System.Windows.Forms.Label()
        Me.staFileChanged = New System.Windows.Forms.Label()
        Me.labFileLastAccess = New System.Windows.Forms.Label()
        Me.staFileLastAccess = New System.Windows.Forms.Label()
        Me.tabDetails = New WPTabPage()
        Me.tlpDetails = New System.Windows.Forms.TableLayoutPanel()
        Me.grdDetails = New WPSectionGrid()
        Me.colProperty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnApply = New ColorButton()
        Me.tlpMaster.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tabMisc.SuspendLayout()
        Me.tlpMisc.SuspendLayout()
        CType(Me.imgIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDetails.SuspendLayout()
        Me.tlpDetails.SuspendLayout()
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMaster
        '
        resources.ApplyResources(Me.tlpMaster, "tlpMaster")
        Me.tlpMaster.Controls.Add(Me.OK_Button, 1, 1)
        Me.tlpMaster.Controls.Add(Me.Cancel_Button, 2, 1)
        Me.tlpMaster.Controls.Add(Me.TabControl, 0, 0)
        Me.tlpMaster.Controls.Add(Me.btnApply, 3, 1)
        Me.tlpMaster.Name = "tlpMaster"
        '
        'OK_Button
        '
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackColor = System.Drawing.Color.ForestGreen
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
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackColor = System.Drawing.Color.Maroon
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.ForeColor = System.Drawing.Color.White
        Me.Cancel_Button.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.Cancel_Button.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.Cancel_Button.UserOffset = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UserResize = New System.Drawing.Size(0, 0)
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.tlpMaster.SetColumnSpan(Me.TabControl, 4)
        Me.TabControl.ContentDrawing.Font = New System.Drawing.Font(resources.GetString("TabControl.ContentDrawing.Font"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl.ContentDrawing.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.TabControl.Controls.Add(Me.tabMisc)
        Me.TabControl.Controls.Add(Me.tabDetails)
        Me.TabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl.HotTrack = True
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tabMisc
        '
        resources.ApplyResources(Me.tabMisc, "tabMisc")
        Me.tabMisc.BackColor = System.Drawing.Color.White
        Me.tabMisc.Controls.Add(Me.tlpMisc)
        Me.tabMisc.Name = "tabMisc"
        Me.tabMisc.TabColor = System.Drawing.Color.White
        Me.tabMisc.TabColorSelected = System.Drawing.Color.White
        Me.tabMisc.TabFont = New System.Drawing.Font(resources.GetString("tabMisc.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMisc.TabForeColor = System.Drawing.Color.Black
        Me.tabMisc.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        Me.tabMisc.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
        '
        'tlpMisc
        '
        resources.ApplyResources(Me.tlpMisc, "tlpMisc")
        Me.tlpMisc.Controls.Add(Me.labSep2, 0, 6)
        Me.tlpMisc.Controls.Add(Me.staSize, 1, 4)
        Me.tlpMisc.Controls.Add(Me.labSize, 0, 4)
        Me.tlpMisc.Controls.Add(Me.staPath, 1, 3)
        Me.tlpMisc.Controls.Add(Me.labPath, 0, 3)
        Me.tlpMisc.Controls.Add(Me.staType, 1, 2)
        Me.tlpMisc.Controls.Add(Me.imgIcon, 0, 0)
        Me.tlpMisc.Controls.Add(Me.staSelectionInfo, 1, 0)
        Me.tlpMisc.Controls.Add(Me.labSep1, 0, 1)
        Me.tlpMisc.Controls.Add(Me.labTyp, 0, 2)
        Me.tlpMisc.Controls.Add(Me.labDataSize, 0, 5)
        Me.tlpMisc.Controls.Add(Me.staDataSize, 1, 5)
        Me.tlpMisc.Controls.Add(Me.labAttributes, 0, 11)
        Me.tlpMisc.Controls.Add(Me.chkArchive, 1, 11)
        Me.tlpMisc.Controls.Add(Me.chkReadOnly, 1, 12)
        Me.tlpMisc.Controls.Add(Me.chkHidden, 1, 13)
        Me.tlpMisc.Controls.Add(Me.chkIndexed, 1, 14)
        Me.tlpMisc.Controls.Add(Me.labSep3, 0, 10)
        Me.tlpMisc.Controls.Add(Me.labFileCreated, 0, 7)
        Me.tlpMisc.Controls.Add(Me.staFileCreated, 1, 7)
        Me.tlpMisc.Controls.Add(Me.labFileChanged, 0, 8)
        Me.tlpMisc.Controls.Add(Me.staFileChanged, 1, 8)
        Me.tlpMisc.Controls.Add(Me.labFileLastAccess, 0, 9)
        Me.tlpMisc.Controls.Add(Me.staFileLastAccess, 1, 9)
        Me.tlpMisc.Name = "tlpMisc"
        '
        'labSep2
        '
        resources.ApplyResources(Me.labSep2, "labSep2")
        Me.labSep2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMisc.SetColumnSpan(Me.labSep2, 2)
        Me.labSep2.Name = "labSep2"
        '
        'staSize
        '
        resources.ApplyResources(Me.staSize, "staSize")
        Me.staSize.Name = "staSize"
        '
        'labSize
        '
        resources.ApplyResources(Me.labSize, "labSize")
        Me.labSize.Name = "labSize"
        '
        'staPath
        '
        resources.ApplyResources(Me.staPath, "staPath")
        Me.staPath.Name = "staPath"
        '
        'labPath
        '
        resources.ApplyResources(Me.labPath, "labPath")
        Me.labPath.Name = "labPath"
        '
        'staType
        '
        resources.ApplyResources(Me.staType, "staType")
        Me.staType.Name = "staType"
        '
        'imgIcon
        '
        resources.ApplyResources(Me.imgIcon, "imgIcon")
        Me.imgIcon.BackColor = System.Drawing.Color.Transparent
        Me.imgIcon.Name = "imgIcon"
        Me.imgIcon.TabStop = False
        '
        'staSelectionInfo
        '
        resources.ApplyResources(Me.staSelectionInfo, "staSelectionInfo")
        Me.staSelectionInfo.Name = "staSelectionInfo"
        '
        'labSep1
        '
        resources.ApplyResources(Me.labSep1, "labSep1")
        Me.labSep1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMisc.SetColumnSpan(Me.labSep1, 2)
        Me.labSep1.Name = "labSep1"
        '
        'labTyp
        '
        resources.ApplyResources(Me.labTyp, "labTyp")
        Me.labTyp.Name = "labTyp"
        '
        'labDataSize
        '
        resources.ApplyResources(Me.labDataSize, "labDataSize")
        Me.labDataSize.Name = "labDataSize"
        '
        'staDataSize
        '
        resources.ApplyResources(Me.staDataSize, "staDataSize")
        Me.staDataSize.Name = "staDataSize"
        '
        'labAttributes
        '
        resources.ApplyResources(Me.labAttributes, "labAttributes")
        Me.labAttributes.Name = "labAttributes"
        '
        'chkArchive
        '
        resources.ApplyResources(Me.chkArchive, "chkArchive")
        Me.chkArchive.Name = "chkArchive"
        Me.chkArchive.UseVisualStyleBackColor = True
        '
        'chkReadOnly
        '
        resources.ApplyResources(Me.chkReadOnly, "chkReadOnly")
        Me.chkReadOnly.Name = "chkReadOnly"
        Me.chkReadOnly.UseVisualStyleBackColor = True
        '
        'chkHidden
        '
        resources.ApplyResources(Me.chkHidden, "chkHidden")
        Me.chkHidden.Name = "chkHidden"
        Me.chkHidden.UseVisualStyleBackColor = True
        '
        'chkIndexed
        '
        resources.ApplyResources(Me.chkIndexed, "chkIndexed")
        Me.chkIndexed.Name = "chkIndexed"
        Me.chkIndexed.UseVisualStyleBackColor = True
        '
        'labSep3
        '
        resources.ApplyResources(Me.labSep3, "labSep3")
        Me.labSep3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tlpMisc.SetColumnSpan(Me.labSep3, 2)
        Me.labSep3.Name = "labSep3"
        '
        'labFileCreated
        '
        resources.ApplyResources(Me.labFileCreated, "labFileCreated")
        Me.labFileCreated.Name = "labFileCreated"
        '
        'staFileCreated
        '
        resources.ApplyResources(Me.staFileCreated, "staFileCreated")
        Me.staFileCreated.Name = "staFileCreated"
        '
        'labFileChanged
        '
        resources.ApplyResources(Me.labFileChanged, "labFileChanged")
        Me.labFileChanged.Name = "labFileChanged"
        '
        'staFileChanged
        '
        resources.ApplyResources(Me.staFileChanged, "staFileChanged")
        Me.staFileChanged.Name = "staFileChanged"
        '
        'labFileLastAccess
        '
        resources.ApplyResources(Me.labFileLastAccess, "labFileLastAccess")
        Me.labFileLastAccess.Name = "labFileLastAccess"
        '
        'staFileLastAccess
        '
        resources.ApplyResources(Me.staFileLastAccess, "staFileLastAccess")
        Me.staFileLastAccess.Name = "staFileLastAccess"
        '
        'tabDetails
        '
        resources.ApplyResources(Me.tabDetails, "tabDetails")
        Me.tabDetails.BackColor = System.Drawing.Color.White
        Me.tabDetails.Controls.Add(Me.tlpDetails)
        Me.tabDetails.Name = "tabDetails"
        Me.tabDetails.TabColor = System.Drawing.Color.ForestGreen
        Me.tabDetails.TabColorSelected = System.Drawing.Color.ForestGreen
        Me.tabDetails.TabFont = New System.Drawing.Font(resources.GetString("tabDetails.TabFont"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabDetails.TabForeColor = System.Drawing.Color.White
        Me.tabDetails.TabForeColorSelected = System.Drawing.Color.White
        Me.tabDetails.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        Me.tabDetails.Text3DSelected = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
        '
        'tlpDetails
        '
        resources.ApplyResources(Me.tlpDetails, "tlpDetails")
        Me.tlpDetails.Controls.Add(Me.grdDetails, 0, 0)
        Me.tlpDetails.Name = "tlpDetails"
        '
        'grdDetails
        '
        resources.ApplyResources(Me.grdDetails, "grdDetails")
        Me.grdDetails.AllowUserToAddRows = False
        Me.grdDetails.AllowUserToDeleteRows = False
        Me.grdDetails.AllowUserToOrderColumns = True
        Me.grdDetails.AllowUserToResizeRows = False
        Me.grdDetails.BackgroundColor = System.Drawing.Color.White
        Me.grdDetails.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.grdDetails.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.grdDetails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdDetails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colProperty, Me.colValue})
        Me.grdDetails.DoInit = False
        Me.grdDetails.MultiSelect = False
        Me.grdDetails.Name = "grdDetails"
        Me.grdDetails.ReadOnly = True
        Me.grdDetails.RowHeadersVisible = False
        Me.grdDetails.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.grdDetails.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdDetails.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdDetails.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdDetails.ShowFocusedCell = False
        Me.grdDetails.ShowFocusedRow = False
        Me.grdDetails.ToggleFullRowClick = True
        Me.grdDetails.UseMouseEvents4Programming = False
        '
        'colProperty
        '
        resources.ApplyResources(Me.colProperty, "colProperty")
        Me.colProperty.Name = "colProperty"
        Me.colProperty.ReadOnly = True
        Me.colProperty.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colValue
        '
        Me.colValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        resources.ApplyResources(Me.colValue, "colValue")
        Me.colValue.Name = "colValue"
        Me.colValue.ReadOnly = True
        Me.colValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.BackColor = System.Drawing.Color.DeepSkyBlue
        Me.btnApply.ForeColor = System.Drawing.Color.White
        Me.btnApply.HotColor = System.Drawing.Color.FromArgb(CType(CType(190, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.btnApply.Name = "btnApply"
        Me.btnApply.PressedColor = System.Drawing.Color.FromArgb(CType(CType(152, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.btnApply.Text3D = ColorButton.Text3DDirection.UpperLeft
        Me.btnApply.UserOffset = New System.Drawing.Size(0, 0)
        Me.btnApply.UserResize = New System.Drawing.Size(0, 0)
        Me.btnApply.UseVisualStyleBackColor = False
        '
        'dlgFileProperties
        '
        Me.AcceptButton = Me.OK_Button
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.tlpMaster)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFileProperties"
        Me.tlpMaster.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.tabMisc.ResumeLayout(False)
        Me.tlpMisc.ResumeLayout(False)
        Me.tlpMisc.PerformLayout()
        CType(Me.imgIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDetails.ResumeLayout(False)
        Me.tlpDetails.ResumeLayout(False)
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Declared WithEvents so Handles clauses elsewhere in the class can attach to these controls
    ''' once InitializeComponent assigns them.
    ''' </summary>
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As ColorButton
    Friend WithEvents Cancel_Button As ColorButton
    Friend WithEvents TabControl As AlleTro
    Friend WithEvents tabMisc As WPTabPage
    Friend WithEvents tabDetails As WPTabPage
    Friend WithEvents tlpMisc As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labPath As System.Windows.Forms.Label
    Friend WithEvents staType As System.Windows.Forms.Label
    Friend WithEvents imgIcon As System.Windows.Forms.PictureBox
    Friend WithEvents staSelectionInfo As System.Windows.Forms.Label
    Friend WithEvents labSep1 As System.Windows.Forms.Label
    Friend WithEvents labTyp As System.Windows.Forms.Label
    Friend WithEvents staDataSize As System.Windows.Forms.Label
    Friend WithEvents labDataSize As System.Windows.Forms.Label
    Friend WithEvents staSize As System.Windows.Forms.Label
    Friend WithEvents labSize As System.Windows.Forms.Label
    Friend WithEvents staPath As System.Windows.Forms.Label
    Friend WithEvents labSep2 As System.Windows.Forms.Label
    Friend WithEvents labAttributes As System.Windows.Forms.Label
    Friend WithEvents chkArchive As System.Windows.Forms.CheckBox
    Friend WithEvents chkReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkHidden As System.Windows.Forms.CheckBox
    Friend WithEvents chkIndexed As System.Windows.Forms.CheckBox
    Friend WithEvents btnApply As ColorButton
    Friend WithEvents tlpDetails As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grdDetails As WPSectionGrid
    Friend WithEvents staFileChanged As Label
    Friend WithEvents labFileChanged As Label
    Friend WithEvents labSep3 As Label
    Friend WithEvents labFileCreated As Label
    Friend WithEvents staFileCreated As Label
    Friend WithEvents labFileLastAccess As Label
    Friend WithEvents staFileLastAccess As Label
    Friend WithEvents colProperty As DataGridViewTextBoxColumn
    Friend WithEvents colValue As DataGridViewTextBoxColumn

    Private _Path() As RenraRia.File.FileSystemInfo

    ''' <summary>
    ''' Shared, so one instance and its event handlers serve every open dialog.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' A flags value of the System.IO.FileAttributes enumeration, so several attributes combine
    ''' bitwise.
    ''' </summary>
    Private _AttributeChangeMask As System.IO.FileAttributes
End Class
