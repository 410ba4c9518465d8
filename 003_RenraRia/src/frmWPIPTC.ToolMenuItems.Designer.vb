Partial Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    Friend WithEvents btnSearchSubjectCode As ColorButton
    Friend WithEvents chkgrpSource As System.Windows.Forms.CheckBox
    Friend WithEvents chkgrpObject As System.Windows.Forms.CheckBox
    Friend WithEvents chkgrpRights As System.Windows.Forms.CheckBox
    Friend WithEvents chkgrpCategory As System.Windows.Forms.CheckBox
    Friend WithEvents tsmImportIPTCSubjectCode As ToolStripMenuItem
    Friend WithEvents uscKeywords As VelmeLixWithCategorizedFavorites
    Friend WithEvents gridICCData As WPSectionGrid
    Friend WithEvents ToolStripICCProfile As ToolStrip
    Friend WithEvents tsbICCExport As ToolStripButton
    Friend WithEvents tsbICCImport As ToolStripButton
    Friend WithEvents tsbICCDelete As ToolStripButton
    Friend WithEvents tssImageContainer As ToolStripSeparator
    Friend WithEvents tsm3DImageCreate As ToolStripMenuItem
    Friend WithEvents tsmMultiPictureWork As ToolStripMenuItem
    Friend WithEvents tssExif4 As ToolStripSeparator
    Friend WithEvents tsbFocalLength35mmAdd As ToolStripButton
    Friend WithEvents tsmPictureImport As ToolStripMenuItem
    Friend WithEvents tsmPictureRegister As ToolStripMenuItem
    Friend WithEvents tsmPictureDeRegister As ToolStripMenuItem
    Friend WithEvents tssToolZeile4 As ToolStripSeparator
    Friend WithEvents tsbTimeSet As ToolStripButton
    Friend WithEvents tsbPOI As ToolStripButton
    Friend WithEvents tsmCameraProfiles As ToolStripMenuItem
    Friend WithEvents tsbXMPImportFragment As ToolStripButton
    Friend WithEvents GPSTracksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents txtExifName As DataGridViewTextBoxColumn
    Friend WithEvents txtExifValue As DataGridViewTextBoxColumn
    Friend WithEvents colDescription As DataGridViewTextBoxColumn
    Friend WithEvents colData As DataGridViewTextBoxColumn
    Friend WithEvents gcolICCFeld As DataGridViewTextBoxColumn
    Friend WithEvents gcolValues As DataGridViewTextBoxColumn
    Friend WithEvents tsmOrderLicense As ToolStripMenuItem
    Friend WithEvents tsmCountryStrings As ToolStripMenuItem
    Friend WithEvents tsmRecentList As ToolStripMenuItem
    Friend WithEvents tsmDeleteRecentList As ToolStripMenuItem
    Friend WithEvents tssRecentList As ToolStripSeparator
    Friend WithEvents tsbGPSImport As ToolStripButton
    Friend WithEvents tsbGPXImport As ToolStripButton
    Friend WithEvents tsbSaveAs As ToolStripButton
    Friend WithEvents tssPrint As ToolStripSeparator
    Friend WithEvents tsmPrint As ToolStripMenuItem
    Friend WithEvents tsbPatchExif As ToolStripButton
    Friend WithEvents tsmFaceDetect As ToolStripMenuItem
    Friend WithEvents ViewFolder As DirView
    Friend WithEvents tsmTest As ToolStripMenuItem
    Friend WithEvents mnuCodeNotes As ToolStripMenuItem
    Friend WithEvents tsbConvert As ToolStripSplitButton
    Friend WithEvents tsmConvert As ToolStripMenuItem
    Friend WithEvents tsmConvertTo As ToolStripMenuItem
    Friend WithEvents tsmConvertToHierarchical As ToolStripMenuItem
End Class
