Imports IxteRio.CHAOS

Partial Public Class frmPrint
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

End Class
