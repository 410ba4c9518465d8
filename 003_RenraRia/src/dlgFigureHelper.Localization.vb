Imports RenraRia.Localization

Partial Class dlgFigureHelper
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Empty in this part, and GetResourceClassName returns it unchanged; it is the section key
    ''' passed to LoadResourceDataSection when the culture's strings are looked up.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ""

    ''' <summary>
    ''' Filled once by the shared initializer on first use of the class, so the culture active at
    ''' that moment decides the strings for the rest of the run.
    ''' </summary>
    Private Shared _Resources As String() = GetDefaultCultureStrings()
    Public Shared Function ResourceString(ByVal index As ResourceIndex) As String
        ' The enum value is used as the array position, so each ResourceIndex member must line up
        ' with the order of the loaded strings; a value past the end throws
        ' IndexOutOfRangeException.
        Return _Resources(index)
    End Function

    Public Shared Function GetLocalResources(ByVal Name As String, ByRef Tag As String) As String()
        ' The first two characters of the culture name pick the branch, and both branches set Tag
        ' and return a five-element array.
        Select Case Microsoft.VisualBasic.Left(Name, 2)
            Case ""
                Tag = ""
                Return New String() {"", "", "", "", ""}
            Case Else
                Tag = ""
                Return New String() {"", "", "", "", ""}
        End Select
    End Function
    Private Shared Function GetDefaultCultureStrings() As String()
        ' When a language resource section exists for the culture it wins; the local table passed
        ' as third argument supplies the fallback values.
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim Section As INI.Section = Nothing
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' Passing the shared field ByRef lets GetLocalResources write the chosen tag straight into
        ' _CurrentCultureName.
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        End If
        If My.Application.Culture.Name.StartsWith("") Then
            Return ""
        Else
            Return ""
        End If
    End Function

    Private Function GetCultureData(ByVal Name As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(Me.GetCurrentCultureName(), Nothing)
        Else
            ' A copy is handed out so a caller editing Values cannot change what ResourceString
            ' returns; this method reports True in every case.
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function
End Class
