Namespace RenraRia.Localization
Public Interface ILocalizationResource
  Function GetResourceClassName() As String
  Function GetLocalCultureNames() As String()
  Function GetCurrentCultureName() As String
  Sub SetCurrentCultureName(ByVal p0 As String)
  Function GetCultureData(ByVal p0 As String, ByRef p1 As String(), ByRef Values As String()) As Boolean
  Function SetCultureData(ByVal p0 As String, ByVal p1 As String(), ByVal Values As String()) As Boolean

End Interface
End Namespace
