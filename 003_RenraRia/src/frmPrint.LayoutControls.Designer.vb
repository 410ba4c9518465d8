Partial Class frmPrint
    Inherits System.Windows.Forms.Form

    Friend WithEvents tlpMaster As TableLayoutPanel
    Friend WithEvents tlpOptions As TableLayoutPanel
    Friend WithEvents PrintPreview As WPImage
    Friend WithEvents staStrip As StatusStrip
    Friend WithEvents staMousePos As ToolStripStatusLabel
    Friend WithEvents staZoom As ToolStripStatusLabel
    Friend WithEvents staFigureSize As ToolStripStatusLabel
    Friend WithEvents staFigureName As ToolStripStatusLabel
    Friend WithEvents labElements As Label
    Friend WithEvents labUnit As Label
    Friend WithEvents labPosY As Label
    Friend WithEvents numPosY As NumericUpDown
    Friend WithEvents labWidth As Label
    Friend WithEvents numWidth As NumericUpDown
    Friend WithEvents labHeight As Label
    Friend WithEvents numHeight As NumericUpDown
    Friend WithEvents labOrigin As Label
    Friend WithEvents tblOrigin As TableLayoutPanel
    Friend WithEvents radOL As RadioButton
    Friend WithEvents radOM As RadioButton
    Friend WithEvents radOR As RadioButton
    Friend WithEvents radML As RadioButton
    Friend WithEvents radMM As RadioButton
    Friend WithEvents radMR As RadioButton
    Friend WithEvents radUL As RadioButton
    Friend WithEvents radUM As RadioButton
    Friend WithEvents radUR As RadioButton
    Friend WithEvents tlpElements As TableLayoutPanel
    Friend WithEvents btnRemoveElement As ColorButton
    Friend WithEvents btnSizeLock As ColorButton
    Friend WithEvents btnFigureUp As ColorButton
    Friend WithEvents labImageViewStyle As Label
    Friend WithEvents cmbViewStyle As WPComboBox
    Friend WithEvents labSkaleFactor As Label
    Friend WithEvents numPictureScale As NumericUpDown
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents tscMaster As ToolStripContainer
    Friend WithEvents tsPrint As ToolStrip
    Friend WithEvents tsbPageSetup As ToolStripButton
    Friend WithEvents tsbPrintProperties As ToolStripButton
    Friend WithEvents tsbPrint As ToolStripButton
    Friend WithEvents tsbPreview As ToolStripButton
    Friend WithEvents tssPrint2 As ToolStripSeparator
    Friend WithEvents tsbPrevPage As ToolStripButton
End Class
