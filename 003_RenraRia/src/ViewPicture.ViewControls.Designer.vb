Partial Class ViewPicture
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripPicture As System.Windows.Forms.ToolStrip
    Friend WithEvents DropDownZoom As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents InFensterEinpassenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom_Separator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Zoom1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImageView As WPImage
    Friend WithEvents txtStatus As WPToolstripTextBox
    Friend WithEvents Rating As ToolstripRating
    Friend WithEvents tscImagePage As ToolStripWPComboBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents staFile As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents staSize As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents staMousePos As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents staFigure As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbTopMost As System.Windows.Forms.ToolStripButton
    Friend WithEvents tscRenderQuality As ToolStripWPComboBox
    Friend WithEvents tslSelectionAdd As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tsmCircleSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmRectSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SepAdd1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmAddExifSubjectArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmAddMWGFace As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmAddMWGPet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmAddMWGBarcode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSaveSpecial As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuSaveViewPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveViewPictureWithAreas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SepSave1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSaveSelectedAreaAsPicture As System.Windows.Forms.ToolStripMenuItem
End Class
