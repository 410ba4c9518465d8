Partial Class frmWorkImage
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''Master TableLayoutPanel
    '''</summary>
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel

    '''<summary>
    '''mnuStrip Steuerelement.
    '''</summary>
    Friend WithEvents mnuStrip As System.Windows.Forms.MenuStrip

    '''<summary>
    '''mnuFile Steuerelement.
    '''</summary>
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''tsmSaveAs Steuerelement.
    '''</summary>
    Friend WithEvents tsmSaveAs As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''StatusStrip Steuerelement.
    '''</summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip

    '''<summary>
    '''Status Steuerelement.
    '''</summary>
    Friend WithEvents Status As System.Windows.Forms.ToolStripStatusLabel

    '''<summary>
    '''ToolStrip Steuerelement.
    '''</summary>
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip

    '''<summary>
    '''Image Steuerelement.
    '''</summary>
    Friend WithEvents Image As WPImage

    '''<summary>
    '''tlpGroup Steuerelement.
    '''</summary>
    Friend WithEvents tlpGroup As TableLayoutPanel4Groups

    '''<summary>
    '''grpView Steuerelement.
    '''</summary>
    Friend WithEvents grpView As WPGroupControl

    '''<summary>
    '''tlpGrpView Steuerelement.
    '''</summary>
    Friend WithEvents tlpGrpView As System.Windows.Forms.TableLayoutPanel

    '''<summary>
    '''labKelvinIn Steuerelement.
    '''</summary>
    Friend WithEvents labKelvinIn As System.Windows.Forms.Label

    '''<summary>
    '''labKelvinOut Steuerelement.
    '''</summary>
    Friend WithEvents labKelvinOut As System.Windows.Forms.Label

    '''<summary>
    '''numSrcTemperature Steuerelement.
    '''</summary>
    Friend WithEvents numSrcTemperature As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''numDestTemperature Steuerelement.
    '''</summary>
    Friend WithEvents numDestTemperature As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''labBrightness Steuerelement.
    '''</summary>
    Friend WithEvents labBrightness As System.Windows.Forms.Label

    '''<summary>
    '''numBrightness Steuerelement.
    '''</summary>
    Friend WithEvents numBrightness As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''labContrast Steuerelement.
    '''</summary>
    Friend WithEvents labContrast As System.Windows.Forms.Label

    '''<summary>
    '''numContrast Steuerelement.
    '''</summary>
    Friend WithEvents numContrast As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''labSaturation Steuerelement.
    '''</summary>
    Friend WithEvents labSaturation As System.Windows.Forms.Label

    '''<summary>
    '''numSaturation Steuerelement.
    '''</summary>
    Friend WithEvents numSaturation As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''tlpButtons Steuerelement.
    '''</summary>
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel

    '''<summary>
    '''labHue Steuerelement.
    '''</summary>
    Friend WithEvents labHue As System.Windows.Forms.Label

    '''<summary>
    '''numHue Steuerelement.
    '''</summary>
    Friend WithEvents numHue As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''OK Steuerelement.
    '''</summary>
    Friend WithEvents OK As ColorButton

    '''<summary>
    '''CANCEL Steuerelement.
    '''</summary>
    Friend WithEvents CANCEL As ColorButton

    '''<summary>
    '''labChangeFactorBK Steuerelement.
    '''</summary>
    Friend WithEvents labChangeFactorBK As System.Windows.Forms.Label

    '''<summary>
    '''numFactorBrightnessContrast Steuerelement.
    '''</summary>
    Friend WithEvents numFactorBrightnessContrast As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''ToolTip Steuerelement.
    '''</summary>
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

    '''<summary>
    '''tlpFavorites Steuerelement.
    '''</summary>
    Friend WithEvents tlpFavorites As System.Windows.Forms.TableLayoutPanel

    '''<summary>
    '''cmbColorFavorites Steuerelement.
    '''</summary>
    Friend WithEvents cmbColorFavorites As WPComboBox

    '''<summary>
    '''btnColorFavoriteAdd Steuerelement.
    '''</summary>
    Friend WithEvents btnColorFavoriteAdd As ColorButton

    '''<summary>
    '''btnColorFavoritesDel Steuerelement.
    '''</summary>
    Friend WithEvents btnColorFavoritesDel As ColorButton

    '''<summary>
    '''tsbSaveAs Steuerelement.
    '''</summary>
    Friend WithEvents tsbSaveAs As System.Windows.Forms.ToolStripButton

    '''<summary>
    '''grpHistogramm Steuerelement.
    '''</summary>
    Friend WithEvents grpHistogramm As WPGroupControl

    '''<summary>
    '''tlpHistogramm Steuerelement.
    '''</summary>
    Friend WithEvents tlpHistogramm As System.Windows.Forms.TableLayoutPanel

    '''<summary>
    '''imgHistogramm Steuerelement.
    '''</summary>
    Friend WithEvents imgHistogramm As System.Windows.Forms.Panel

    '''<summary>
    '''labSrcGamma Steuerelement.
    '''</summary>
    Friend WithEvents labSrcGamma As System.Windows.Forms.Label

    '''<summary>
    '''numSrcGamma Steuerelement.
    '''</summary>
    Friend WithEvents numSrcGamma As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''labDestGamma Steuerelement.
    '''</summary>
    Friend WithEvents labDestGamma As System.Windows.Forms.Label

    '''<summary>
    '''numDestGamma Steuerelement.
    '''</summary>
    Friend WithEvents numDestGamma As System.Windows.Forms.NumericUpDown

    '''<summary>
    '''tsbCrop Steuerelement.
    '''</summary>
    Friend WithEvents tsbCrop As System.Windows.Forms.ToolStripSplitButton

    '''<summary>
    '''cmStripRectangle Steuerelement.
    '''</summary>
    Friend WithEvents cmStripRectangle As System.Windows.Forms.ContextMenuStrip

    '''<summary>
    '''tsmCrop Steuerelement.
    '''</summary>
    Friend WithEvents tsmCrop As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''tsmCopy2Clipboard Steuerelement.
    '''</summary>
    Friend WithEvents tsmCopy2Clipboard As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''tsmSizeCropFrame Steuerelement.
    '''</summary>
    Friend WithEvents tsmSizeCropFrame As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''staFigureState Steuerelement.
    '''</summary>
    Friend WithEvents staFigureState As System.Windows.Forms.ToolStripStatusLabel

    '''<summary>
    '''txtZoom Steuerelement.
    '''</summary>
    Friend WithEvents txtZoom As WPToolstripTextBox

    '''<summary>
    '''staDirty Steuerelement.
    '''</summary>
    Friend WithEvents staDirty As System.Windows.Forms.ToolStripStatusLabel

    '''<summary>
    '''tsmCropFree Steuerelement.
    '''</summary>
    Friend WithEvents tsmCropFree As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''tsmCrop11 Steuerelement.
    '''</summary>
    Friend WithEvents tsmCrop11 As System.Windows.Forms.ToolStripMenuItem

    '''<summary>
    '''tssCropQuer Steuerelement.
    '''</summary>
    Friend WithEvents tssCropQuer As System.Windows.Forms.ToolStripSeparator

    '''<summary>
    '''tsmCropOrigLandscape Steuerelement.
    '''</summary>
    Friend WithEvents tsmCropOrigLandscape As System.Windows.Forms.ToolStripMenuItem
End Class
