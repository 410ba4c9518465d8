Namespace RenraRia.Localization

''' <summary>
''' GetCultureData takes both arrays ByRef so an implementation can return new arrays through them,
''' while SetCultureData takes them ByVal. Both report their outcome as a Boolean.
''' </summary>
Public Interface ILocalizationResource

    '''<summary>
    '''Gibt den Class Namen des Ressource Managers zurück, sofern die resource.designer.vb im Projekt enthalten ist.
    '''Sonst Nothing.
    '''</summary>
    Function GetResourceClassName() As String

    '''<summary>
    '''Gibt alle Kulturen zurück, die vom Projekt unterstützt werden.
    '''</summary>
    Function GetLocalCultureNames() As String()

    '''<summary>
    '''Gibt die Kultur zurück, die gerade aktiv ist.
    '''</summary>
    Function GetCurrentCultureName() As String
    '''<summary>
    '''Setzt die CurrentCulture. <paramref name="Value"/> sollte 1:1 mit den Namen übereinstimmen
    '''die mit GetLocalCultureNames() zurückgegeben werden.
    '''</summary>
    Sub SetCurrentCultureName(ByVal Value As String)

    '''<summary>
    '''Gibt die Eigenschaften zurück, die in der übergebenen Kultur enthalten sind.
    '''</summary>
    Function GetCultureData(ByVal CultureName As String, ByRef PropertyName() As String, ByRef Values() As String) As Boolean

    '''<summary>
    '''Nimmt die übergebenen Eigenschaften der zu findenden Kultur auf.
    '''</summary>
    Function SetCultureData(ByVal CultureName As String, ByVal PropertyName() As String, ByVal Values() As String) As Boolean
End Interface

End Namespace
