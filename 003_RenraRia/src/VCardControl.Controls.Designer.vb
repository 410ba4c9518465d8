Partial Public Class VCardControl
    Inherits System.Windows.Forms.UserControl
    Implements RenraRia.Initialization.Initable, RenraRia.Localization.ILocalizationResource

#Region "Windows Form-Designer generierter Code"

    Private WithEvents txtPrivateWebSite As WPTextBox
    Private WithEvents btnPrivateWebSite As System.Windows.Forms.Button
    Private WithEvents btnPrivateLabelGenerator As System.Windows.Forms.Button
    Private WithEvents lstPrivateTel As VelmeLix
    Private WithEvents btnPrivateTelAdd As System.Windows.Forms.Button
    Private WithEvents btnPrivateTelEdit As System.Windows.Forms.Button
    Private WithEvents btnPrivateTelStandard As System.Windows.Forms.Button
    Private WithEvents telPrivateTelDel As System.Windows.Forms.Button
    Private WithEvents txtPrivateTel As System.Windows.Forms.TextBox
    Friend WithEvents cmbPrivateTelType As System.Windows.Forms.ComboBox
    Friend WithEvents chkPrivateMessageOption As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrivateFaxOption As System.Windows.Forms.CheckBox
    Private WithEvents txtPrivateAddressAdditionalInfo As WPTextBox
    Friend WithEvents chkPrivateSpeechOption As System.Windows.Forms.CheckBox
    Private WithEvents btnWorkEMailWork As System.Windows.Forms.Button
    Private WithEvents btnWorkEMailAdd As System.Windows.Forms.Button
    Private WithEvents btnWorkEMailStandard As System.Windows.Forms.Button
    Private WithEvents btnWorkEMailDel As System.Windows.Forms.Button
    Private WithEvents lstWorkEMail As VelmeLix
    Private WithEvents txtWorkPostLabel As WPTextBox
    Private WithEvents txtWorkEMail As System.Windows.Forms.TextBox
    Private WithEvents txtWorkWebSite As WPTextBox
    Private WithEvents btnWorkWebSite As System.Windows.Forms.Button
    Private WithEvents btnWorkLabelPostGenerator As System.Windows.Forms.Button
    Private WithEvents lstWorkTel As VelmeLix
    Private WithEvents btnWorkTelAdd As System.Windows.Forms.Button
    Private WithEvents btnWorkTelEdit As System.Windows.Forms.Button
    Private WithEvents btnWorkTelStandard As System.Windows.Forms.Button
    Private WithEvents telWorkTelDel As System.Windows.Forms.Button
    Private WithEvents txtWorkTel As System.Windows.Forms.TextBox
    Friend WithEvents cmbWorkTelType As System.Windows.Forms.ComboBox
    Friend WithEvents chkWorkMessageOption As System.Windows.Forms.CheckBox
    Friend WithEvents chkWorkSpeechOption As System.Windows.Forms.CheckBox
    Friend WithEvents chkWorkFaxOption As System.Windows.Forms.CheckBox
    Friend WithEvents tpWorkBase As WPTabPage
    Private WithEvents txtWorkStreet As WPTextBox

#End Region

End Class
