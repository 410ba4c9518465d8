Imports Microsoft.WindowsAPICodePack.Dialogs
Imports IxteRio.Metadata
Imports RenraRia.Dialogs
Imports RenraRia.Extensions
Imports RenraRia.Extensions.Xml
Imports RenraRia.Initialization
Imports RenraRia.Localization

''' <summary>
''' VCardControl: Zusammengesetztes Control, mit dem man Visitenkarten nach dem VCard-Standard bearbeiten kann.
''' </summary>
Partial Public Class VCardControl
	Inherits UserControl
	Implements Initable, ILocalizationResource

#Region "Fields"
	''' <summary>
	''' Each field here is declared WithEvents, so any method with a Handles clause for one of these
	''' controls receives its events. Assigning a different control to a field moves those handlers
	''' to the new instance, and assigning Nothing detaches them.
	''' </summary>
	Private WithEvents TabControlVCard As AlleTro
	Private WithEvents txtNote As WPTextBox
	Private WithEvents dgvSummary As WPSectionGrid
	Private WithEvents imgSummery As PictureBox
	Private WithEvents imgPerson As PictureBox
	Private WithEvents txtPersonAdditionalName As WPTextBox
	Private WithEvents txtPersonFirstName As WPTextBox
	Private WithEvents txtPersonLastName As WPTextBox
	Private WithEvents cmbPersonDescription As ComboBox
	Private WithEvents txtPersonTitlePrefix As WPTextBox
	Private WithEvents txtPersonNickName As WPTextBox
	''' <summary>
	''' This is the standard TextBox type rather than WPTextBox, and txtPrivateEMail is declared the
	''' same way. Code that uses either e-mail entry field therefore reaches only TextBox members.
	''' </summary>
	Private WithEvents txtPersonEMail As TextBox
	Private WithEvents btnEMailPersonWork As Button
	Private WithEvents btnEMailPersonAdd As Button
	''' <summary>
	''' The birthday uses WPDateTimePicker and is the only date-typed control among these fields.
	''' </summary>
	Private WithEvents dtPersonBirthday As WPDateTimePicker
	Private WithEvents btnEMailPersonStandard As Button
	Private WithEvents btnEMailPersonDel As Button
	Private WithEvents txtPersonTitlePostfix As WPTextBox
	Private WithEvents lstPersonEMail As VelmeLix
	Private WithEvents btnPrivateEMailWork As Button
	Private WithEvents txtPrivateStreet As WPTextBox
	Private WithEvents txtPrivatePostOfficeBox As WPTextBox
	Private WithEvents btnPrivateEMailAdd As Button
	Private WithEvents btnPrivateEMailStandard As Button
	Private WithEvents btnPrivateEMailDel As Button
	Private WithEvents lstPrivateEMail As VelmeLix
	Private WithEvents txtPrivatePostalCode As WPTextBox
	Private WithEvents txtPrivateCity As WPTextBox
	Private WithEvents txtPrivateState As WPTextBox
	Private WithEvents txtPrivateCountry As WPTextBox
	Private WithEvents txtPrivateLabel As WPTextBox
	Private WithEvents txtPrivateEMail As TextBox
#End Region

End Class
