Partial Class ViewPicture
    Inherits System.Windows.Forms.Form

    Friend WithEvents mnuSaveAllFacesAsPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveAllPetAreasAsPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbCopy As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuCopyPicture As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopySep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCopyFigures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyFacialAreas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyPetAreas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageViewContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctsmStartDialog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepContext1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctsmDeleteSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctsmSaveSelection2ImageFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctsmSaveSelectionImage2Clipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents tssCopyUser As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCopySelectedAreas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tslSelection As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tsmSelectionDialog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmHighlightingSelectedFigure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tscHighLightingValue As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsmViewAllFiguresInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmSelectionProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepSelection1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewSubjectArea As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRectangleSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCircleSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepSelection2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewAFFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewActiveAFFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewFaceDetect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepSelection3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAFDataMirrorVertical As System.Windows.Forms.ToolStripMenuItem
End Class
