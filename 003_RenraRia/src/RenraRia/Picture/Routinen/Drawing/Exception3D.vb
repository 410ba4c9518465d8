' An exception for errors in 3D images that keeps an ErrorType next to its message; only the first
' constructor derives the message from the type, through a resource text chosen per type.
Namespace RenraRia.Picture.Routinen.Drawing
  ''' <summary>
  ''' Exception toa 3D completion or test errors.
  ''' </summary>
  ''' <seealso cref="System.Exception" />
  Public Class Exception3D
    Inherits Exception
    Public Enum ErrorType
      None
      LeftImageMissing
      RightImageMissing
      ImageSize
      InvalidImage
    End Enum
    Protected _Type As ErrorType
    ''' <summary>
    ''' Nothing as the default is the enum's zero value, None, so New() gets the text for
    ''' 3DNoException.
    ''' </summary>
    Public Sub New(Optional Type As ErrorType = Nothing)
      MyBase.New(ErrorTypeToMessage(Type))
      _Type = Type
    End Sub
    Public Sub New(Message As String, Optional Type As ErrorType = Nothing)
      MyBase.New(Message)
      _Type = Type
    End Sub
    Public Sub New(Message As String, Exception As Exception, Optional Type As ErrorType = Nothing)
      MyBase.New(Message, Exception)
      _Type = Type
    End Sub
    Public ReadOnly Property Type As ErrorType
      Get
        Type = _Type
      End Get
    End Property
    ' The text of a message of the 3D view from the program's resources; its name where they hold none.
    Private Shared Function GetLang(ByVal Name As String) As String
      Dim t As String = My.Resources.ResourceManager.GetString(Name)
      Return If(String.IsNullOrEmpty(t), Name, t)
    End Function

    ''' <summary>
    ''' Maps each named type to its resource key; GetLang returns the key itself when the resources
    ''' have no text for it.
    ''' </summary>
    Private Shared Function ErrorTypeToMessage(Type As ErrorType) As String
      Select Case Type
        Case ErrorType.ImageSize
          Return GetLang("3DExceptionImageSize")
        Case ErrorType.LeftImageMissing
          Return GetLang("3DExceptionLeftImageMissing")
        Case ErrorType.RightImageMissing
          Return GetLang("3DExceptionRightImageMissing")
        Case ErrorType.InvalidImage
          Return GetLang("3DExceptionInvalidImage")
        Case ErrorType.None
          Return GetLang("3DNoException")
        ' Reached only by values outside the enum: CType(7, ErrorType).ToString gives "7", which
        ' is appended to the unknown-error text.
        Case Else
          Return GetLang("3DUnknownException") & Type.ToString
      End Select
    End Function
  End Class
End Namespace
