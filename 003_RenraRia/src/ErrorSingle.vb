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

    Sub New(ByVal h As Integer,
             Optional ByVal m As String = "",
             Optional ByVal q As String = "",
             Optional ByVal t As Object = Nothing)
        mv_lError = h
        mv_sDescription = m
        mv_sCreator = q
        mv_vCause = t
    End Sub

    'RaiseErr - Add an error to the Virtual Error Panel.
    Public Sub Raise(ByVal h As Integer,
                     Optional ByVal m As String = "",
                     Optional ByVal q As String = "",
                     Optional ByVal t As Object = Nothing)
        'Download Information from passed argument, fill given signature in the virtual error panel...
        mv_lError = h
        mv_sDescription = m
        mv_sCreator = q
        mv_vCause = t
        'AddError into system object..
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            Dim a As Integer = h
            r.Add(a, m, q, t)
        End If
    End Sub

    'Raise - add an error to the Virtual Error Panel.
    Public Sub Raise(ByRef h As ErrorSingle)
        'Raise definitively add the given signature in the virtual error panel...
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            r.Add(h)
        End If
    End Sub

    'Raise - add an error to the Virtual Error Panel.
    Public Sub Raise()
        'Raise definitively add the given signature in the virtual error panel...
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            Dim r As ErrorContainer = RenraRia.Debug.Root 'Root must be an ErrorContainer...
            Dim a As ErrorSingle = Me
            r.Add(a.mv_lError, mv_sDescription, mv_sCreator, mv_vCause)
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
    Public Function ToString(Optional ByVal h As Boolean = False) As String
        Select Case CBool(h)
            Case False
                Return Number.ToString + "|" + Description.ToString()
            Case True
                Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString() + CStr(")") + If(Cause Is Nothing, "", Cause.ToString()) + CStr("(")
            Case Else
                Return Nothing
        End Select
    End Function

    'Structure - returns a detailed error stack.
    Public Function [Structure](Optional ByVal h As Integer = 0,
                                Optional ByVal m As String = vbTab,
                                Optional ByVal q As Char = " "c) As String
        'Return details of one entry in a errorcontainer
        If Cause IsNot Nothing Then
            Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString() + CStr(")") + Cause.ToString() + CStr("(")
        Else
            Return Number.ToString + "|" + Description.ToString() + "|" + Creator.ToString()
        End If
    End Function

    'ToStringHex - returns a detailed error stack.
    Public Function ToStringHex() As String
        Return Number.ToString("X") + "|" + Description.ToString() + "|" + Creator.ToString() + CStr(")") + If(Cause Is Nothing, "", Cause.ToString()) + CStr("|")
    End Function
End Class
