<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchMask
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            DisposeControl(disposing)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchMask))
        Me.TableLayoutSuchenMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.grpFilter = New System.Windows.Forms.GroupBox()
        Me.TableLayoutSuchenFilter = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdSearchLocationDown = New System.Windows.Forms.Button()
        Me.cmdSearchLocationUp = New System.Windows.Forms.Button()
        Me.cmdSearchLocationAdd = New System.Windows.Forms.Button()
        Me.chkTimeBounds = New System.Windows.Forms.CheckBox()
        Me.labSearchLocation = New System.Windows.Forms.Label()
        Me.cmdSearchFilterDel = New System.Windows.Forms.Button()
        Me.cmdSearchFilterAdd = New System.Windows.Forms.Button()
        Me.labFileFilter = New System.Windows.Forms.Label()
        Me.cmbSearchFilter = New System.Windows.Forms.ComboBox()
        Me.txtSearchLocation = New System.Windows.Forms.TextBox()
        Me.lstSearchLocation = New VelmeLix()
        Me.cmdSearchLocationDel = New System.Windows.Forms.Button()
        Me.txtSearchNoPath = New System.Windows.Forms.TextBox()
        Me.TableLayoutSearchTime = New System.Windows.Forms.TableLayoutPanel()
        Me.dtSearchEndTime = New System.Windows.Forms.DateTimePicker()
        Me.labEndTimeBounds = New System.Windows.Forms.Label()
        Me.labStartSearchTime = New System.Windows.Forms.Label()
        Me.dtSearchStartTime = New System.Windows.Forms.DateTimePicker()
        Me.chkSearchNoPath = New System.Windows.Forms.CheckBox()
        Me.chkRekursiv = New System.Windows.Forms.CheckBox()
        Me.grpSearchParameter = New System.Windows.Forms.GroupBox()
        Me.TableLayoutSuchenParameter = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutSearchBoolean = New System.Windows.Forms.TableLayoutPanel()
        Me.radOR = New System.Windows.Forms.RadioButton()
        Me.radAND = New System.Windows.Forms.RadioButton()
        Me.labSearchParameter = New System.Windows.Forms.Label()
        Me.labSearchType = New System.Windows.Forms.Label()
        Me.labSearchVariable = New System.Windows.Forms.Label()
        Me.lstSearchMetaType = New VelmeLix()
        Me.lstSearchVariable = New VelmeLix()
        Me.labSearch = New System.Windows.Forms.Label()
        Me.labSearchValue = New System.Windows.Forms.Label()
        Me.TableLayoutSearchFound = New System.Windows.Forms.TableLayoutPanel()
        Me.radEmpty = New System.Windows.Forms.RadioButton()
        Me.radSearchNotFind = New System.Windows.Forms.RadioButton()
        Me.radSearchFind = New System.Windows.Forms.RadioButton()
        Me.TableLayoutSuchenTextParameter = New System.Windows.Forms.TableLayoutPanel()
        Me.radBinarySearch = New System.Windows.Forms.RadioButton()
        Me.radTextSearch = New System.Windows.Forms.RadioButton()
        Me.labAppend = New System.Windows.Forms.Label()
        Me.TableLayoutSearchValue = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdSearchEdit = New System.Windows.Forms.Button()
        Me.txtSearchValue = New System.Windows.Forms.TextBox()
        Me.cmdSearchAdd = New System.Windows.Forms.Button()
        Me.TableLayoutSuchenMaster.SuspendLayout()
        Me.grpFilter.SuspendLayout()
        Me.TableLayoutSuchenFilter.SuspendLayout()
        Me.TableLayoutSearchTime.SuspendLayout()
        Me.grpSearchParameter.SuspendLayout()
        Me.TableLayoutSuchenParameter.SuspendLayout()
        Me.TableLayoutSearchBoolean.SuspendLayout()
        Me.TableLayoutSearchFound.SuspendLayout()
        Me.TableLayoutSuchenTextParameter.SuspendLayout()
        Me.TableLayoutSearchValue.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutSuchenMaster
        '
        resources.ApplyResources(Me.TableLayoutSuchenMaster, "TableLayoutSuchenMaster")
        Me.TableLayoutSuchenMaster.Controls.Add(Me.grpFilter, 0, 0)
        Me.TableLayoutSuchenMaster.Controls.Add(Me.grpSearchParameter, 0, 1)
        Me.TableLayoutSuchenMaster.Name = "TableLayoutSuchenMaster"
        '
        'grpFilter
        '
        resources.ApplyResources(Me.grpFilter, "grpFilter")
        Me.grpFilter.Controls.Add(Me.TableLayoutSuchenFilter)
        Me.grpFilter.Name = "grpFilter"
        Me.grpFilter.TabStop = False
        '
        'TableLayoutSuchenFilter
        '
        resources.ApplyResources(Me.TableLayoutSuchenFilter, "TableLayoutSuchenFilter")
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchLocationDown, 2, 3)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchLocationUp, 2, 2)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchLocationAdd, 2, 1)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.chkTimeBounds, 0, 5)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.labSearchLocation, 0, 1)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchFilterDel, 3, 0)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchFilterAdd, 2, 0)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.labFileFilter, 0, 0)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmbSearchFilter, 1, 0)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.txtSearchLocation, 1, 1)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.lstSearchLocation, 1, 2)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.cmdSearchLocationDel, 3, 2)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.txtSearchNoPath, 1, 4)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.TableLayoutSearchTime, 1, 5)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.chkSearchNoPath, 0, 4)
        Me.TableLayoutSuchenFilter.Controls.Add(Me.chkRekursiv, 0, 2)
        Me.TableLayoutSuchenFilter.Name = "TableLayoutSuchenFilter"
        '
        'cmdSearchLocationDown
        '
        resources.ApplyResources(Me.cmdSearchLocationDown, "cmdSearchLocationDown")
        Me.cmdSearchLocationDown.Name = "cmdSearchLocationDown"
        Me.cmdSearchLocationDown.TabStop = False
        Me.cmdSearchLocationDown.UseVisualStyleBackColor = True
        '
        'cmdSearchLocationUp
        '
        resources.ApplyResources(Me.cmdSearchLocationUp, "cmdSearchLocationUp")
        Me.cmdSearchLocationUp.Name = "cmdSearchLocationUp"
        Me.cmdSearchLocationUp.TabStop = False
        Me.cmdSearchLocationUp.UseVisualStyleBackColor = True
        '
        'cmdSearchLocationAdd
        '
        resources.ApplyResources(Me.cmdSearchLocationAdd, "cmdSearchLocationAdd")
        Me.cmdSearchLocationAdd.Image = Global.My.Resources.GraphicAssets.Add
        Me.cmdSearchLocationAdd.Name = "cmdSearchLocationAdd"
        Me.cmdSearchLocationAdd.UseVisualStyleBackColor = True
        '
        'chkTimeBounds
        '
        resources.ApplyResources(Me.chkTimeBounds, "chkTimeBounds")
        Me.chkTimeBounds.Name = "chkTimeBounds"
        Me.chkTimeBounds.UseVisualStyleBackColor = True
        '
        'labSearchLocation
        '
        resources.ApplyResources(Me.labSearchLocation, "labSearchLocation")
        Me.labSearchLocation.Name = "labSearchLocation"
        '
        'cmdSearchFilterDel
        '
        resources.ApplyResources(Me.cmdSearchFilterDel, "cmdSearchFilterDel")
        Me.cmdSearchFilterDel.Name = "cmdSearchFilterDel"
        Me.cmdSearchFilterDel.TabStop = False
        Me.cmdSearchFilterDel.UseVisualStyleBackColor = True
        '
        'cmdSearchFilterAdd
        '
        resources.ApplyResources(Me.cmdSearchFilterAdd, "cmdSearchFilterAdd")
        Me.cmdSearchFilterAdd.Image = Global.My.Resources.GraphicAssets.ArrowGreenRight
        Me.cmdSearchFilterAdd.Name = "cmdSearchFilterAdd"
        Me.cmdSearchFilterAdd.TabStop = False
        Me.cmdSearchFilterAdd.UseVisualStyleBackColor = True
        '
        'labFileFilter
        '
        resources.ApplyResources(Me.labFileFilter, "labFileFilter")
        Me.labFileFilter.Name = "labFileFilter"
        '
        'cmbSearchFilter
        '
        resources.ApplyResources(Me.cmbSearchFilter, "cmbSearchFilter")
        Me.cmbSearchFilter.FormattingEnabled = True
        Me.cmbSearchFilter.Name = "cmbSearchFilter"
        '
        'txtSearchLocation
        '
        resources.ApplyResources(Me.txtSearchLocation, "txtSearchLocation")
        Me.txtSearchLocation.Name = "txtSearchLocation"
        Me.txtSearchLocation.ReadOnly = True
        '
        'lstSearchLocation
        '
        resources.ApplyResources(Me.lstSearchLocation, "lstSearchLocation")
        Me.lstSearchLocation.CanUserDeleteAction = True
        Me.lstSearchLocation.CanUserMoveAction = True
        Me.lstSearchLocation.ChangeEditedItemToPreferred = False
        Me.lstSearchLocation.Dirty = False
        Me.lstSearchLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstSearchLocation.DrawSelectedSeparateLines = True
        Me.lstSearchLocation.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstSearchLocation.Name = "lstSearchLocation"
        Me.lstSearchLocation.OwnerDrawFocus = False
        Me.TableLayoutSuchenFilter.SetRowSpan(Me.lstSearchLocation, 2)
        Me.lstSearchLocation.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        '
        'cmdSearchLocationDel
        '
        resources.ApplyResources(Me.cmdSearchLocationDel, "cmdSearchLocationDel")
        Me.cmdSearchLocationDel.Name = "cmdSearchLocationDel"
        Me.cmdSearchLocationDel.TabStop = False
        Me.cmdSearchLocationDel.UseVisualStyleBackColor = True
        '
        'txtSearchNoPath
        '
        resources.ApplyResources(Me.txtSearchNoPath, "txtSearchNoPath")
        Me.TableLayoutSuchenFilter.SetColumnSpan(Me.txtSearchNoPath, 3)
        Me.txtSearchNoPath.Name = "txtSearchNoPath"
        '
        'TableLayoutSearchTime
        '
        resources.ApplyResources(Me.TableLayoutSearchTime, "TableLayoutSearchTime")
        Me.TableLayoutSuchenFilter.SetColumnSpan(Me.TableLayoutSearchTime, 3)
        Me.TableLayoutSearchTime.Controls.Add(Me.dtSearchEndTime, 3, 0)
        Me.TableLayoutSearchTime.Controls.Add(Me.labEndTimeBounds, 2, 0)
        Me.TableLayoutSearchTime.Controls.Add(Me.labStartSearchTime, 0, 0)
        Me.TableLayoutSearchTime.Controls.Add(Me.dtSearchStartTime, 1, 0)
        Me.TableLayoutSearchTime.Name = "TableLayoutSearchTime"
        '
        'dtSearchEndTime
        '
        resources.ApplyResources(Me.dtSearchEndTime, "dtSearchEndTime")
        Me.dtSearchEndTime.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtSearchEndTime.Name = "dtSearchEndTime"
        '
        'labEndTimeBounds
        '
        resources.ApplyResources(Me.labEndTimeBounds, "labEndTimeBounds")
        Me.labEndTimeBounds.Name = "labEndTimeBounds"
        '
        'labStartSearchTime
        '
        resources.ApplyResources(Me.labStartSearchTime, "labStartSearchTime")
        Me.labStartSearchTime.Name = "labStartSearchTime"
        '
        'dtSearchStartTime
        '
        resources.ApplyResources(Me.dtSearchStartTime, "dtSearchStartTime")
        Me.dtSearchStartTime.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtSearchStartTime.Name = "dtSearchStartTime"
        '
        'chkSearchNoPath
        '
        resources.ApplyResources(Me.chkSearchNoPath, "chkSearchNoPath")
        Me.chkSearchNoPath.Name = "chkSearchNoPath"
        Me.chkSearchNoPath.UseVisualStyleBackColor = True
        '
        'chkRekursiv
        '
        resources.ApplyResources(Me.chkRekursiv, "chkRekursiv")
        Me.chkRekursiv.Name = "chkRekursiv"
        Me.TableLayoutSuchenFilter.SetRowSpan(Me.chkRekursiv, 2)
        Me.chkRekursiv.UseVisualStyleBackColor = True
        '
        'grpSearchParameter
        '
        resources.ApplyResources(Me.grpSearchParameter, "grpSearchParameter")
        Me.grpSearchParameter.Controls.Add(Me.TableLayoutSuchenParameter)
        Me.grpSearchParameter.Name = "grpSearchParameter"
        Me.grpSearchParameter.TabStop = False
        '
        'TableLayoutSuchenParameter
        '
        resources.ApplyResources(Me.TableLayoutSuchenParameter, "TableLayoutSuchenParameter")
        Me.TableLayoutSuchenParameter.Controls.Add(Me.TableLayoutSearchBoolean, 1, 3)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labSearchParameter, 0, 4)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labSearchType, 0, 0)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labSearchVariable, 2, 0)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.lstSearchMetaType, 0, 1)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.lstSearchVariable, 2, 1)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labSearch, 0, 2)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labSearchValue, 0, 5)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.TableLayoutSearchFound, 1, 2)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.TableLayoutSuchenTextParameter, 1, 4)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.labAppend, 0, 3)
        Me.TableLayoutSuchenParameter.Controls.Add(Me.TableLayoutSearchValue, 1, 5)
        Me.TableLayoutSuchenParameter.Name = "TableLayoutSuchenParameter"
        '
        'TableLayoutSearchBoolean
        '
        resources.ApplyResources(Me.TableLayoutSearchBoolean, "TableLayoutSearchBoolean")
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.TableLayoutSearchBoolean, 3)
        Me.TableLayoutSearchBoolean.Controls.Add(Me.radOR, 1, 0)
        Me.TableLayoutSearchBoolean.Controls.Add(Me.radAND, 0, 0)
        Me.TableLayoutSearchBoolean.Name = "TableLayoutSearchBoolean"
        '
        'radOR
        '
        resources.ApplyResources(Me.radOR, "radOR")
        Me.radOR.Name = "radOR"
        Me.radOR.UseVisualStyleBackColor = True
        '
        'radAND
        '
        resources.ApplyResources(Me.radAND, "radAND")
        Me.radAND.Checked = True
        Me.radAND.Name = "radAND"
        Me.radAND.TabStop = True
        Me.radAND.UseVisualStyleBackColor = True
        '
        'labSearchParameter
        '
        resources.ApplyResources(Me.labSearchParameter, "labSearchParameter")
        Me.labSearchParameter.Name = "labSearchParameter"
        '
        'labSearchType
        '
        resources.ApplyResources(Me.labSearchType, "labSearchType")
        Me.labSearchType.Name = "labSearchType"
        '
        'labSearchVariable
        '
        resources.ApplyResources(Me.labSearchVariable, "labSearchVariable")
        Me.labSearchVariable.Name = "labSearchVariable"
        '
        'lstSearchMetaType
        '
        resources.ApplyResources(Me.lstSearchMetaType, "lstSearchMetaType")
        Me.lstSearchMetaType.ChangeEditedItemToPreferred = False
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.lstSearchMetaType, 2)
        Me.lstSearchMetaType.Dirty = False
        Me.lstSearchMetaType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstSearchMetaType.DrawSelectedSeparateLines = True
        Me.lstSearchMetaType.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstSearchMetaType.Name = "lstSearchMetaType"
        Me.lstSearchMetaType.OnlyOncePreferredItem = False
        Me.lstSearchMetaType.OwnerDrawFocus = False
        '
        'lstSearchVariable
        '
        resources.ApplyResources(Me.lstSearchVariable, "lstSearchVariable")
        Me.lstSearchVariable.ChangeEditedItemToPreferred = False
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.lstSearchVariable, 2)
        Me.lstSearchVariable.Dirty = False
        Me.lstSearchVariable.DisplayMember = ""
        Me.lstSearchVariable.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lstSearchVariable.DrawSelectedSeparateLines = True
        Me.lstSearchVariable.FormattingEnabled = True
        Me.lstSearchVariable.ImageSize = New System.Drawing.Size(0, 0)
        Me.lstSearchVariable.Name = "lstSearchVariable"
        Me.lstSearchVariable.OnlyOncePreferredItem = False
        Me.lstSearchVariable.OwnerDrawFocus = False
        Me.lstSearchVariable.SelectedItemTogglePreferredOnDoubleClick = False
        '
        'labSearch
        '
        resources.ApplyResources(Me.labSearch, "labSearch")
        Me.labSearch.Name = "labSearch"
        '
        'labSearchValue
        '
        resources.ApplyResources(Me.labSearchValue, "labSearchValue")
        Me.labSearchValue.Name = "labSearchValue"
        '
        'TableLayoutSearchFound
        '
        resources.ApplyResources(Me.TableLayoutSearchFound, "TableLayoutSearchFound")
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.TableLayoutSearchFound, 3)
        Me.TableLayoutSearchFound.Controls.Add(Me.radEmpty, 2, 0)
        Me.TableLayoutSearchFound.Controls.Add(Me.radSearchNotFind, 1, 0)
        Me.TableLayoutSearchFound.Controls.Add(Me.radSearchFind, 0, 0)
        Me.TableLayoutSearchFound.Name = "TableLayoutSearchFound"
        '
        'radEmpty
        '
        resources.ApplyResources(Me.radEmpty, "radEmpty")
        Me.radEmpty.Name = "radEmpty"
        Me.radEmpty.UseVisualStyleBackColor = True
        '
        'radSearchNotFind
        '
        resources.ApplyResources(Me.radSearchNotFind, "radSearchNotFind")
        Me.radSearchNotFind.Name = "radSearchNotFind"
        Me.radSearchNotFind.UseVisualStyleBackColor = True
        '
        'radSearchFind
        '
        resources.ApplyResources(Me.radSearchFind, "radSearchFind")
        Me.radSearchFind.Checked = True
        Me.radSearchFind.Name = "radSearchFind"
        Me.radSearchFind.TabStop = True
        Me.radSearchFind.UseVisualStyleBackColor = True
        '
        'TableLayoutSuchenTextParameter
        '
        resources.ApplyResources(Me.TableLayoutSuchenTextParameter, "TableLayoutSuchenTextParameter")
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.TableLayoutSuchenTextParameter, 3)
        Me.TableLayoutSuchenTextParameter.Controls.Add(Me.radBinarySearch, 0, 0)
        Me.TableLayoutSuchenTextParameter.Controls.Add(Me.radTextSearch, 1, 0)
        Me.TableLayoutSuchenTextParameter.Name = "TableLayoutSuchenTextParameter"
        '
        'radBinarySearch
        '
        resources.ApplyResources(Me.radBinarySearch, "radBinarySearch")
        Me.radBinarySearch.Name = "radBinarySearch"
        Me.radBinarySearch.UseVisualStyleBackColor = True
        '
        'radTextSearch
        '
        resources.ApplyResources(Me.radTextSearch, "radTextSearch")
        Me.radTextSearch.Checked = True
        Me.radTextSearch.Name = "radTextSearch"
        Me.radTextSearch.TabStop = True
        Me.radTextSearch.UseVisualStyleBackColor = True
        '
        'labAppend
        '
        resources.ApplyResources(Me.labAppend, "labAppend")
        Me.labAppend.Name = "labAppend"
        '
        'TableLayoutSearchValue
        '
        resources.ApplyResources(Me.TableLayoutSearchValue, "TableLayoutSearchValue")
        Me.TableLayoutSuchenParameter.SetColumnSpan(Me.TableLayoutSearchValue, 3)
        Me.TableLayoutSearchValue.Controls.Add(Me.cmdSearchEdit, 2, 0)
        Me.TableLayoutSearchValue.Controls.Add(Me.txtSearchValue, 0, 0)
        Me.TableLayoutSearchValue.Controls.Add(Me.cmdSearchAdd, 1, 0)
        Me.TableLayoutSearchValue.Name = "TableLayoutSearchValue"
        '
        'cmdSearchEdit
        '
        resources.ApplyResources(Me.cmdSearchEdit, "cmdSearchEdit")
        Me.cmdSearchEdit.Name = "cmdSearchEdit"
        Me.cmdSearchEdit.TabStop = False
        Me.cmdSearchEdit.UseVisualStyleBackColor = True
        '
        'txtSearchValue
        '
        resources.ApplyResources(Me.txtSearchValue, "txtSearchValue")
        Me.txtSearchValue.Name = "txtSearchValue"
        '
        'cmdSearchAdd
        '
        resources.ApplyResources(Me.cmdSearchAdd, "cmdSearchAdd")
        Me.cmdSearchAdd.Image = Global.My.Resources.GraphicAssets.Add
        Me.cmdSearchAdd.Name = "cmdSearchAdd"
        Me.cmdSearchAdd.UseVisualStyleBackColor = True
        '
        'SearchMask
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutSuchenMaster)
        Me.Name = "SearchMask"
        Me.TableLayoutSuchenMaster.ResumeLayout(False)
        Me.grpFilter.ResumeLayout(False)
        Me.grpFilter.PerformLayout()
        Me.TableLayoutSuchenFilter.ResumeLayout(False)
        Me.TableLayoutSuchenFilter.PerformLayout()
        Me.TableLayoutSearchTime.ResumeLayout(False)
        Me.TableLayoutSearchTime.PerformLayout()
        Me.grpSearchParameter.ResumeLayout(False)
        Me.grpSearchParameter.PerformLayout()
        Me.TableLayoutSuchenParameter.ResumeLayout(False)
        Me.TableLayoutSuchenParameter.PerformLayout()
        Me.TableLayoutSearchBoolean.ResumeLayout(False)
        Me.TableLayoutSearchBoolean.PerformLayout()
        Me.TableLayoutSearchFound.ResumeLayout(False)
        Me.TableLayoutSearchFound.PerformLayout()
        Me.TableLayoutSuchenTextParameter.ResumeLayout(False)
        Me.TableLayoutSuchenTextParameter.PerformLayout()
        Me.TableLayoutSearchValue.ResumeLayout(False)
        Me.TableLayoutSearchValue.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutSuchenMaster As TableLayoutPanel
    Friend WithEvents grpFilter As GroupBox
    Friend WithEvents TableLayoutSuchenFilter As TableLayoutPanel
    Friend WithEvents cmdSearchLocationDown As Button
    Friend WithEvents cmdSearchLocationUp As Button
    Friend WithEvents cmdSearchLocationAdd As Button
    Friend WithEvents chkTimeBounds As CheckBox
    Friend WithEvents labSearchLocation As Label
    Friend WithEvents cmdSearchFilterDel As Button
    Friend WithEvents cmdSearchFilterAdd As Button
    Friend WithEvents labFileFilter As Label
    Friend WithEvents cmbSearchFilter As ComboBox
    Friend WithEvents txtSearchLocation As TextBox
    Friend WithEvents lstSearchLocation As VelmeLix
    Friend WithEvents cmdSearchLocationDel As Button
    Friend WithEvents txtSearchNoPath As TextBox
    Friend WithEvents TableLayoutSearchTime As TableLayoutPanel
    Friend WithEvents dtSearchEndTime As DateTimePicker
    Friend WithEvents labEndTimeBounds As Label
    Friend WithEvents labStartSearchTime As Label
    Friend WithEvents dtSearchStartTime As DateTimePicker
    Friend WithEvents chkSearchNoPath As CheckBox
    Friend WithEvents chkRekursiv As CheckBox
    Friend WithEvents grpSearchParameter As GroupBox
    Friend WithEvents TableLayoutSuchenParameter As TableLayoutPanel
    Friend WithEvents TableLayoutSearchBoolean As TableLayoutPanel
    Friend WithEvents radOR As RadioButton
    Friend WithEvents radAND As RadioButton
    Friend WithEvents labSearchParameter As Label
    Friend WithEvents labSearchType As Label
    Friend WithEvents labSearchVariable As Label
    Friend WithEvents lstSearchMetaType As VelmeLix
    Friend WithEvents lstSearchVariable As VelmeLix
    Friend WithEvents labSearch As Label
    Friend WithEvents labSearchValue As Label
    Friend WithEvents TableLayoutSearchFound As TableLayoutPanel
    Friend WithEvents radEmpty As RadioButton
    Friend WithEvents radSearchNotFind As RadioButton
    Friend WithEvents radSearchFind As RadioButton
    Friend WithEvents TableLayoutSuchenTextParameter As TableLayoutPanel
    Friend WithEvents radBinarySearch As RadioButton
    Friend WithEvents radTextSearch As RadioButton
    Friend WithEvents labAppend As Label
    Friend WithEvents TableLayoutSearchValue As TableLayoutPanel
    Friend WithEvents cmdSearchEdit As Button
    Friend WithEvents txtSearchValue As TextBox
    Friend WithEvents cmdSearchAdd As Button
End Class
