Option Explicit On
Option Strict On

<System.Diagnostics.DebuggerDisplay("ErrorSingle({mv_lError}): {mv_sCreator} - {mv_sDescription}")>
Public Class ErrorSingle
    Private mv_lError As Integer = 0      'Errornumber
    Private mv_sDescription As String = ""    'Description
    Private mv_sCreator As String = ""    'Error Generator
    Private mv_vCause As Object = Nothing       'Root cause

    '############################################################################
    '### Construct / Destroy..
    '############################################################################

    Sub New()
    End Sub

    Sub New(ByVal Number As Integer,
             Optional ByVal Description As String = "",
             Optional ByVal Creator As String = "",
             Optional ByVal Cause As Object = Nothing)
        mv_lError = Number
        mv_sDescription = Description
        mv_sCreator = Creator
        mv_vCause = Cause
    End Sub

    'RaiseErr - Add an error to the Virtual Error Panel.
    Public Sub Raise(ByVal Number As Integer,
                     Optional ByVal Description As String = "",
                     Optional ByVal Creator As String = "",
                     Optional ByVal Cause As Object = Nothing)
        'Download Information from passed argument, fill given signature in the virtual error panel...
        mv_lError = Number
        mv_sDescription = Description
        mv_sCreator = Creator
        mv_vCause = Cause
        'AddError into system object..
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            r.Add(Number, Description, Creator, Cause)
        End If
    End Sub

    'Raise - add an error to the Virtual Error Panel.
    Public Sub Raise(ByRef ErrorItem As ErrorSingle)
        'Raise definitively add the given signature in the virtual error panel...
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            r.Add(ErrorItem)
        End If
    End Sub

    'Raise - add an error to the Virtual Error Panel.
    Public Sub Raise()
        'Raise definitively add the given signature in the virtual error panel...
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            r.Add(mv_lError, mv_sDescription, mv_sCreator, mv_vCause)
        End If
    End Sub

    'Properties
    Public Property Number() As Integer
        Get
            Return mv_lError
        End Get
        Set(ByVal value As Integer)
            mv_lError = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mv_sDescription
        End Get
        Set(ByVal value As String)
            mv_sDescription = value
        End Set
    End Property

    Public Property Creator() As String
        Get
            Return mv_sCreator
        End Get
        Set(ByVal value As String)
            mv_sCreator = value
        End Set
    End Property

    Public Property Cause() As Object
        Get
            Return mv_vCause
        End Get
        Set(ByVal value As Object)
            mv_vCause = value
        End Set
    End Property

    'ToString(False) returns a compact error string, means messages and far end errdescription, without creator and cause.
    Public Function ToString(Optional ByVal Detailed As Boolean = False) As String
        Select Case Detailed
            Case False
                Return Number.ToString + "|" + Description.ToString()
            Case True
                Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString() + ")" + If(Cause Is Nothing, "", Cause.ToString()) + "("
            Case Else
                Return Nothing
        End Select
    End Function

    'Structure - returns a detailed error stack.
    Public Function [Structure](Optional ByVal Level As Integer = 0,
                                Optional ByVal IndentChars As String = vbTab,
                                Optional ByVal Separator As Char = " "c) As String
        'Return details of one entry in a errorcontainer
        If Cause IsNot Nothing Then
            Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString() + ")" + Cause.ToString() + "("
        Else
            Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString()
        End If
    End Function

    'ToStringHex - returns a detailed error stack.
    Public Function ToStringHex() As String
        Return Number.ToString("X") + "|" + Description.ToString() + "|" + Creator.ToString() + ")" + If(Cause Is Nothing, "", Cause.ToString()) + "|"
    End Function
End Class
