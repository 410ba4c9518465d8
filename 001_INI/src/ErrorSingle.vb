''' <summary>
''' Holds one error record of number, description, creator and cause, and forwards it to the global
''' Debug root container whenever that container exists. The Raise overloads differ in what they
''' send: one overwrites this record's fields and sends a new record with the same values, one sends
''' the given instance itself, and the parameterless one sends a new record built from the current
''' fields. Nothing is forwarded while the debug switch is off, because the root is then Nothing.
''' </summary>
<System.Diagnostics.DebuggerDisplay("ErrorSingle({mv_lError}): {mv_sCreator} - {mv_sDescription}")> _
Public Class ErrorSingle
#Region "Member"
    Private mv_lError As Integer = 0
    Private mv_sDescription As String = ""
    Private mv_sCreator As String = ""
    Private mv_vCause As Object = Nothing
#End Region

#Region "Konstruktor"
    Public Sub New()
    End Sub
    Public Sub New(ByVal lError As Integer, Optional ByVal sDescription As String = "", Optional ByVal sCreator As String = "", Optional ByVal vCause As Object = Nothing)
        Me.mv_lError = lError
        Me.mv_sDescription = sDescription
        Me.mv_sCreator = sCreator
        Me.mv_vCause = vCause
    End Sub
#End Region

#Region "Methods"
    Public Sub Raise(ByVal lError As Integer, Optional ByVal sDescription As String = "", Optional ByVal sCreator As String = "", Optional ByVal vCause As Object = Nothing)
        Me.mv_lError = lError
        Me.mv_sDescription = sDescription
        Me.mv_sCreator = sCreator
        Me.mv_vCause = vCause

        ' TypeOf is False for Nothing, so this also checks that the root exists.
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            RenraRia.Debug.Root.Add(lError, sDescription, sCreator, vCause)
        End If

    End Sub
    Public Sub Raise(ByRef oErr As ErrorSingle)
        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            ' Adds the passed object itself, not Me, so later changes to it show up in the root.
            RenraRia.Debug.Root.Add(oErr)
        End If
    End Sub

    Public Sub Raise()

        If (TypeOf RenraRia.Debug.Root Is ErrorContainer) Then
            RenraRia.Debug.Root.Add(Me.mv_lError, Me.mv_sDescription, Me.mv_sCreator, Me.mv_vCause)
        End If
    End Sub
#End Region

#Region "Properties"
    Public Property Number() As Integer
        Get
            Return Me.mv_lError
        End Get
        Set(ByVal sValue As Integer)
            Me.mv_lError = sValue
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mv_sDescription
        End Get
        Set(ByVal sValue As String)
            Me.mv_sDescription = sValue
        End Set
    End Property

    Public Property Creator() As String
        Get
            Return mv_sCreator
        End Get
        Set(ByVal sValue As String)
            Me.mv_sCreator = sValue
        End Set
    End Property

    Public Property Cause() As Object
        Get
            Return Me.mv_vCause
        End Get
        Set(ByVal sValue As Object)
            Me.mv_vCause = sValue
        End Set
    End Property
#End Region

#Region "ToString Overloads"
    Public Function ToString(Optional Extended As Boolean = False) As String
        If Extended = False Then
            ' Example: number 5 and description "Disk" give "5: Disk"; the extended form appends "
            ' - Creator(Cause)", with empty parentheses when there is no cause.
            Return Me.Number.ToString() & ": " & Me.Description.ToString()
        ElseIf Extended = True Then
            Return Me.Number.ToString() & ": " & Me.Description.ToString() & " - " & Me.Creator.ToString() & "(" & If(Me.Cause Is Nothing, "", Me.Cause.ToString()) & ")"
        End If
        Return Nothing
    End Function
    Public Function ToStringHex() As String
        ' The number is written in hexadecimal, so 255 becomes "FFh: ...".
        Return Me.Number.ToString("X") & "h: " & Me.Description.ToString() & " - " & Me.Creator.ToString() & "(" & If(Me.Cause Is Nothing, "", Me.Cause.ToString()) & ")"
    End Function

#End Region
End Class
