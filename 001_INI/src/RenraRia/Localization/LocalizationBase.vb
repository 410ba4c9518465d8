Namespace RenraRia.Localization
''' <summary>
''' Provides LanguageResourceBaseclass and instance.
''' </summary>
<HideModuleName()>
Public Module LocalizationBase
  ''' <summary>
  ''' One shared instance for the whole application, created on first module access.
  ''' </summary>
  Public LanguageResource As New LanguageResourceBase()
End Module
End Namespace
