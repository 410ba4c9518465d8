Imports RenraRia.Framework.LanguageSupport

Partial Public Class ExifView

End Class
