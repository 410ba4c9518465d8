Partial Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    Friend WithEvents mnuAFDataRotate180Degrees As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepSelection4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuViewMWGAFFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConvertAllAFFieldstoXMP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConvertActiveAFFieldstoXMP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAFFieldsXMPDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewMWGActiveAFFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewMWGFaceFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMWGFaceDrawRect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMWGFaceDrawCircle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFaceAreaXMPDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewMWGPetFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMWGPetDrawRect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMWGPetDrawCircle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPetAreaXMPDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewMWGBarCodeFields As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMWGBarCodeDrawRect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBarCodeXMPDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SepAdd2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmFaceAutomatic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFaceAutomaticProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFaceDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SepFaceSplitStart As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbRotate As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tsmRotateRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmRotateLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbFaceDetectMaster As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tsmFDStandard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFDSmallGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFDLargeGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFDBigGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFDIndividual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbInverse As System.Windows.Forms.ToolStripButton

    'Extra resource string definitions
    Private Shared _ResourceClassName As String = ""
    Private Shared _Resources As String() = LoadResource()

    Public Event ShowView As ViewPicture.ShowViewEventHandler

    Public Event FocusChange As ViewPicture.FocusChangeEventHandler

    Public Event DataChanged As ViewPicture.DataChangedEventHandler

    Public Event IsDirty As ViewPicture.IsDirtyEventHandler

End Class
