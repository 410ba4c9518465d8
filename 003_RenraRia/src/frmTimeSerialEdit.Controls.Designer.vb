Partial Class frmTimeSerialEdit
    Inherits System.Windows.Forms.Form

    Friend WithEvents tlpMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOK As ColorButton
    Friend WithEvents btnCancel As ColorButton

    Friend WithEvents grpReference As System.Windows.Forms.GroupBox
    Friend WithEvents tlpReference As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lstImageReference As VelmeLix
    Friend WithEvents labArtistReference As System.Windows.Forms.Label
    Friend WithEvents staArtistReference As System.Windows.Forms.Label
    Friend WithEvents labMakeReference As System.Windows.Forms.Label
    Friend WithEvents staMakeReference As System.Windows.Forms.Label
    Friend WithEvents labModelReference As System.Windows.Forms.Label
    Friend WithEvents staModelReference As System.Windows.Forms.Label
    Friend WithEvents labFileChangeReference As System.Windows.Forms.Label
    Friend WithEvents staFileChangeReference As System.Windows.Forms.Label
    Friend WithEvents btnFileChangeReference As ColorButton
    Friend WithEvents labExifDateTimeReference As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeReference As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeReference As ColorButton
    Friend WithEvents labExifDateTimeOriginalReference As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeOriginalReference As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeOriginalReference As ColorButton
    Friend WithEvents labExifDateTimeDigitizedReference As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeDigitizedReference As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeDigitizedReference As ColorButton
    Friend WithEvents staStatusReference As System.Windows.Forms.Label
    Friend WithEvents staDirReference As System.Windows.Forms.Label

    Friend WithEvents grpDestination As System.Windows.Forms.GroupBox
    Friend WithEvents tlpDestination As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lstImageDestination As VelmeLix
    Friend WithEvents labArtistDestination As System.Windows.Forms.Label
    Friend WithEvents staArtistDestination As System.Windows.Forms.Label
    Friend WithEvents labMakeDestination As System.Windows.Forms.Label
    Friend WithEvents staMakeDestination As System.Windows.Forms.Label
    Friend WithEvents labModelDestination As System.Windows.Forms.Label
    Friend WithEvents staModelDestination As System.Windows.Forms.Label
    Friend WithEvents labFileChangeDestination As System.Windows.Forms.Label
    Friend WithEvents staFileChangeDestination As System.Windows.Forms.Label
    Friend WithEvents btnFileChangeDestination As ColorButton
    Friend WithEvents labExifDateTimeDestination As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeDestination As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeDestination As ColorButton
    Friend WithEvents labExifDateTimeOriginalDestination As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeOriginalDestination As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeOriginalDestination As ColorButton
    Friend WithEvents labExifDateTimeDigitizedDestination As System.Windows.Forms.Label
    Friend WithEvents staExifDateTimeDigitizedDestination As System.Windows.Forms.Label
    Friend WithEvents btnExifDateTimeDigitizedDestination As ColorButton
    Friend WithEvents staStatusDestination As System.Windows.Forms.Label
    Friend WithEvents staDirDestination As System.Windows.Forms.Label
    Friend WithEvents btnUpdateImageSelectionDestination As ColorButton
    Friend WithEvents btnUpdateImageSelectionReference As ColorButton
    Friend WithEvents grpWork As System.Windows.Forms.GroupBox
    Friend WithEvents tlpTimeSet As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents labNewExifDateTimeOriginal As System.Windows.Forms.Label
    Friend WithEvents labExifDateTimeOriginal As System.Windows.Forms.Label
    Friend WithEvents labTimeDiff As System.Windows.Forms.Label
    Friend WithEvents dtpNewExifDateTimeOriginal As WPDateTimePicker
    Friend WithEvents staExifDateTimeOriginal As System.Windows.Forms.Label
    Friend WithEvents staDateTimeDiff As System.Windows.Forms.Label
    Friend WithEvents btnDialogSize As ColorButton
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkDateTimeOriginalSet As System.Windows.Forms.CheckBox
    Friend WithEvents chkDateTimeDigitizedSet As System.Windows.Forms.CheckBox
    Friend WithEvents chkWriteRelativ As System.Windows.Forms.CheckBox
    Friend WithEvents btnFilterArtistDestination As ColorButton
    Friend WithEvents btnFilterMakeDestination As ColorButton

End Class
