Imports RenraRia.Picture.UniIFD
Imports RenraRia.Picture
Imports RenraRia.Localization
Imports System.Resources

Partial Public Class BASICResult
  Implements ILocalizationResource

  Private ReadOnly Shared _ResourceClassName As String = "BASICResult"

  Private Shared WithEvents _LocalizationBase As LanguageResourceBase

  Private Shared _CurrentCultureName As String

  Private Shared _Resources As String() = InitResources()

  Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCultureName As String) As String()

    Select Case Left(CultureName, 2)
      Case "de"
        GetLocalResources = {"", "", "", "", "", "", "", "", "", "",
                             "", "", "", "", "", "", "", "", "", "",
                             "", "", "", "", "", "", ""}
        CurrentCultureName = ""
      Case Else
        GetLocalResources = {"#Error", "#Missing formula", "", "", "", "", "", "", "", "",
                             "", "", "", "", "", "", "", "", "", "",
                             "", "", "", "", "", "", ""}
        CurrentCultureName = ""
    End Select
  End Function

  ''' <summary>
  ''' Initialize resource data.
  ''' </summary>
  ''' <returns>Return resource data.</returns>
  Private Shared Function InitResources() As String()

    _LocalizationBase = LocalizationBase.LanguageResource

    ' Load resource data.
    Dim Section As INI.Section = Nothing
    Dim LanguageName As String = My.Application.Culture.Name
    If _LocalizationBase Is Nothing Then
    Else
      Section = _LocalizationBase.LoadResourceDataSection(LanguageName, _ResourceClassName)
      If Section Is Nothing Then
      Else
        _CurrentCultureName = LanguageName
        Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(LanguageName, Nothing))
      End If
    End If

    Return GetLocalResources(LanguageName, _CurrentCultureName)

  End Function

  Public Shared Function ResourceNames() As String()

    Return [Enum].GetNames(GetType(ResourceIndex))

  End Function

  ''' <summary>
  ''' This function returns the ini file resource class name.
  ''' </summary>
  ''' <returns>Return resource class name.</returns>
  Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName

    Return _ResourceClassName

  End Function

  ''' <summary>
  ''' This function returns an array of local cultures.
  ''' </summary>
  ''' <returns>Return local culture names.</returns>
  Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

    Return {"", "de"}

  End Function

  ''' <summary>
  ''' This function returns current culture name.
  ''' </summary>
  ''' <returns>Return current culture name.</returns>
  Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName

    Dim CultureName As String = _CurrentCultureName
    If CultureName Is Nothing Then
      If My.Application.Culture.Name.StartsWith("de") Then
        Return "de"
      Else
        CultureName = ""
      End If
    End If

    Return CultureName

  End Function

  ''' <summary>
  ''' This function is called to get language resource.
  ''' </summary>
  ''' <param name="CultureName">Specifies the culture name. Exam: zh-CHS</param>
  ''' <param name="Tags">Culture tags.</param>
  ''' <param name="Values">Culture values.</param>
  Private Function GetCultureData(CultureName As String, ByRef Tags() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
    Tags = [Enum].GetNames(GetType(ResourceIndex))
    If _Resources Is Nothing Then
      Values = GetLocalResources(GetCurrentCultureName, Nothing)
    Else
      Values = _Resources.Clone
    End If

    Return True
  End Function

  ''' <summary>
  ''' This function is used to set language resource.
  ''' </summary>
  ''' <param name="CultureName">Specifies the culture name. Exam: zh-CHS.</param>
  ''' <param name="Tags">Culture tags.</param>
  ''' <param name="Values">Culture values.</param>
  Private Function SetCultureData(CultureName As String, Tags() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
    Dim TagNames() As String = [Enum].GetNames(GetType(ResourceIndex))
    Dim ResourceValues() As String = GetLocalResources(CultureName, Nothing)
    Dim TagIndex As ResourceIndex
    For Index As Integer = 0 To Tags.GetUpperBound(0)
      If [Enum].TryParse(Tags(Index), TagIndex) Then
        ResourceValues(TagIndex) = Values(Index)
      End If
    Next
    _CurrentCultureName = CultureName
    _Resources = ResourceValues

    Return True
  End Function

  ''' <summary>
  ''' This function is called to set current culture name.
  ''' </summary>
  ''' <param name="CultureName">Specifies the culture name.</param>
  Private Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName

    ' Load resource data.
    Dim sect As INI.Section = Nothing
    If _LocalizationBase Is Nothing Then
    Else
      sect = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
    End If
    If sect Is Nothing Then
    Else
      _Resources = LanguageResourceBase.LoadLocalizationFromSection(sect, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
      If _Resources Is Nothing Then
      Else
        _CurrentCultureName = CultureName
        Exit Sub
      End If
    End If

    _Resources = GetLocalResources(CultureName, _CurrentCultureName)

  End Sub

  Private mv_BASIC As String
  Private mv_Token As New System.Collections.Generic.List(Of Token)
  Private mv_WhiteChar As String
  Private mv_ExifTranslateTags As ExifTranslateTags

  Private _IFD As UNI_IFD
  Protected _Info As ExifInfoNode

  ''' <summary>
  ''' Create basic script result.
  ''' </summary>
  ''' <param name="BASIC">Specifies basic script.</param>
  ''' <param name="ExifTranslateTags">Handling value for convert.</param>
  ''' <param name="IFD">Specifies primary IFD.</param>
  ''' <param name="Info">Specifies exif information node.</param>
  Public Sub New(BASIC As String, ExifTranslateTags As ExifTranslateTags, IFD As UNI_IFD, Info As ExifInfoNode)
    mv_BASIC = BASIC
    mv_WhiteChar = ""
    mv_ExifTranslateTags = ExifTranslateTags

    _IFD = IFD
    _Info = Info

  End Sub

  ''' <summary>
  ''' Specifies export basic script.
  ''' </summary>
  Public Property Line As String
    Get
      Return mv_BASIC
    End Get
    Set(value As String)
      mv_BASIC = value
    End Set
  End Property

  ''' <summary>
  ''' Result of the first token, optionally converted to a number.
  ''' </summary>
  Public Function Result(Optional Convert As ExifInfoNode.eConvert = ExifInfoNode.eConvert.None) As String

    If mv_Token.Count = 0 Then Return ""
    Select Case Convert
      Case ExifInfoNode.eConvert.Single
        Try
          Result = CType(mv_Token(0).Result, Single).ToString
        Catch
          Result = mv_Token(0).Result
        End Try
        Return Result
      Case Else
        Return mv_Token(0).Result
    End Select


  End Function

  Private Function Result(ByRef e As Token) As String

    Result = ""
    For Index As Integer = 0 To e.Child.Count - 1
      Select Case e.Child(Index).Type
        Case TokenType.Result
          Result &= Result(e.Child(Index))
        Case Else
          Result = Result & e.Child(Index).Type.ToString & vbCr
      End Select
    Next

    Return Result.Substring(0, Result.Length - 1) & ""
  End Function
End Class
