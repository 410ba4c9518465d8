' Localization resource contract: lists culture names, switches the current culture, and reads or
' writes one culture's strings as Names and Values arrays, which GetCultureData fills by
' reference.
Namespace RenraRia.Localization
Public Interface ILocalizationResource
  Function GetResourceClassName() As String
  Function GetLocalCultureNames() As String()
  Function GetCurrentCultureName() As String
  Sub SetCurrentCultureName(ByVal CultureName As String)
  Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean
  Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean

End Interface
End Namespace
