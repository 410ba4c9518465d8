' An exception that carries either a plain message, an inner exception, or a VB ErrObject whose
' Description becomes the message; ContainsErrObject tells handlers whether the ErrObject property
' holds a value.
Namespace INI
Public Class INISecurityException
    Inherits Exception

#Region "SPEC"
    Sub New()
        ' With no arguments, the message is looked up in FileBase's resource strings.
        MyBase.New(FileBase.ResourceString(FileBase.ResourceIndex.ErrorSecurityBreakAccess))
    End Sub

    Sub New(Message As String)
        MyBase.New(Message)
    End Sub

    Sub New(ErrObject As ErrObject)
        ' The ErrObject is also stored, so its other fields stay readable.
        MyBase.New(ErrObject.Description)
        _ErrObject = ErrObject
    End Sub

    Sub New(Message As String, ErrObject As ErrObject)
        MyBase.New(Message)
        _ErrObject = ErrObject
    End Sub

    Sub New(Message As String, InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

    Private _ErrObject As ErrObject

    ''' <summary>
    ''' Контейнер данных об ошибки VB.
    ''' </summary>
    ReadOnly Property ErrObject As ErrObject
        Get
            Return _ErrObject
        End Get
    End Property

    ''' <summary>
    ''' Возвращает True, если объект "ErrObject" требуется передать.
    ''' </summary>
    ReadOnly Property ContainsErrObject As Boolean
        Get
            ' This is False after the message-only and inner-exception constructors, which never
            ' set _ErrObject.
            Return Not _ErrObject Is Nothing
        End Get
    End Property


#End Region

End Class
End Namespace
