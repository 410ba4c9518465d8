' Contract for a localizable class: it names its resource class, lists and switches cultures, and
' reads or writes paired key names and values for each culture.
Namespace RenraRia.Localization
    Public Interface ILocalizationResource
        Function GetResourceClassName() As String

        Function GetLocalCultureNames() As String()

        Function GetCurrentCultureName() As String

        Sub SetCurrentCultureName(CultureName As String)

        Function GetCultureData(CultureName As String, ByRef Enums() As String, ByRef Values() As String) As Boolean
        Function SetCultureData(CultureName As String, Enums() As String, Values() As String) As Boolean
    End Interface
End Namespace
