Option Explicit On
Option Strict On
Imports System.Text

<System.Diagnostics.DebuggerDisplay("ErrorContainer({mv_Name}): Count={mv_lError}, Handler={mv_HandlerStack.Length}")>
Public Class ErrorContainer
    ' ### Handler, the function delegation for a self managed error handler.
    Public Delegate Function ErrHandler(p0 As ErrorSingle) As Boolean

    Public Event OnError(p0 As ErrorSingle)
    Public Event OnResize()
    Public Event OnClear()


    Private mv_aError() As ErrorSingle = {}  ' The error stack - can be of any length.
    Private mv_lError As Integer = 0     ' Count of current errors.

    Private mv_Name As String = ""  'Name of the CErrorContainer (maybe the class, void etc...)

    'Error handler - custom
    Private mv_ErrExtern As Integer = 0
    Private mv_HandlerStack() As ErrHandler = {}

    Private RunErrHandler As ErrHandler = AddressOf DefaultErrHandler
    Private Function DefaultErrHandler(ByVal ErrorItem As ErrorSingle) As Boolean
        Return True
    End Function

    Private mv_ThreadSync As New Object

    '############################################################################
    '### Construct / Destroy..
    '############################################################################

    Sub New()
    End Sub

    Sub New(ByVal h As String)
        mv_Name = CStr(h)
    End Sub

    '############################################################################
    '### Class ErrorHandling
    '############################################################################

    Public Sub ClearErrhandler()
        If mv_ErrExtern > 0 Then
            mv_ErrExtern -= 1
            RunErrHandler = mv_HandlerStack(mv_ErrExtern)
            ReDim Preserve mv_HandlerStack(mv_HandlerStack.GetUpperBound(0) - 1)
        End If
    End Sub

    Public Sub InstallErrhandler(ByVal h As ErrHandler)
        ReDim Preserve mv_HandlerStack(CInt(mv_ErrExtern))
        mv_HandlerStack(mv_ErrExtern) = CType(RunErrHandler, ErrHandler)
        RunErrHandler = h
        mv_ErrExtern += 1
    End Sub

    '############################################################################
    '### Public Properties.
    '############################################################################

    Public Property Name() As String
        Get
            Return mv_Name
        End Get
        Set(ByVal value As String)
            mv_Name = value
        End Set
    End Property

    '############################################################################
    '### Public Methods.
    '############################################################################

    'To eleveate and re-raise an error
    Public Sub Raise(ByVal h As Integer, Optional ByVal m As String = "", Optional ByVal q As String = "", Optional ByVal t As Object = "")
        Dim w As New ErrorSingle(h, m, q, t)
        RaiseEvent OnError(w) 'Raise and OnError in RaiseEvent tells some other process has catched the error.

        RaiseEvent OnResize() 'Raise and OnResize in RaiseEvent will eventually grow a window in the ErrorBox.

        'If there is no other Errorhandler micro, we will raise the Virtual Error Panel.
        If RunErrHandler(w) Then
            w.Raise()
            SyncLock mv_ThreadSync
                ReDim Preserve mv_aError(CInt(mv_lError))
                mv_aError(mv_lError) = w
                mv_lError += 1
            End SyncLock
        End If
    End Sub

    'The shared function will also be called from the error Instance if Structure / ErrorSingle..
    Public Sub Raise(ByVal h As ErrorSingle)
        h.Raise(h)          'Shared function expects anointent to be raised.
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(CInt(mv_lError))
            mv_aError(mv_lError) = h    'add it to the virtual error panel
            mv_lError += 1
        End SyncLock

        RaiseEvent OnResize() 'Raise an resize event to grow the datagrid..
        RaiseEvent OnError(h)       'and finally, click?
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal h As Integer, ByVal m As String, ByVal q As String, ByVal t As Object)
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(CInt(mv_lError))
            mv_aError(mv_lError) = New ErrorSingle(h, m, q, t)
            mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal h As ErrorSingle)
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(CInt(mv_lError))
            mv_aError(mv_lError) = h
            mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal h As ErrorContainer)
        Dim a As Integer

        If h.Count() > 0 Then
            SyncLock mv_ThreadSync
                ReDim Preserve mv_aError(mv_lError + h.Count() - 1)
                For a = 0 To h.Count() - 1
                    mv_aError(mv_lError) = h(a)
                    mv_lError += 1
                    RaiseEvent OnResize()
                Next
            End SyncLock
        End If
    End Sub

    'ErrCount - How many errors does the Virtual Error Panel contain ?
    Public Function Count() As Integer
        Return mv_lError
    End Function

    'Clear - Delete the Virtual Error panel element.
    Public Sub Clear()
        If mv_lError > 0 Then
            For Each h In mv_aError
                h = Nothing
            Next
            SyncLock mv_ThreadSync
                mv_lError = 0
                ReDim mv_aError(-1)
            End SyncLock
            RaiseEvent OnClear()
        End If
    End Sub

    Public Sub Resize(ByVal h As Integer)
        If h > -1 And h < mv_lError Then
            SyncLock mv_ThreadSync
                mv_lError = h
                ReDim Preserve mv_aError(mv_lError - 1)
            End SyncLock
            RaiseEvent OnResize()
        End If
    End Sub

    'Errors - retrieve an errorContainer with CErrorContainer
    Public Function Errors() As ErrorSingle()
        Return mv_aError
    End Function

    'Return a single error
    Default Public ReadOnly Property Item(ByVal h As Integer) As ErrorSingle
        Get
            Dim m As ErrorSingle = Nothing

            If h >= 0 AndAlso h < mv_lError Then
                Return mv_aError(h)
            End If
            Return m
        End Get
    End Property

    'ToString(False) returns a compact error string, means messages and far end errdescription, without creator and cause.
    Public Overloads Function ToString(Optional ByVal h As Boolean = False) As String
        Dim m As New StringBuilder

        For Each q In mv_aError
            m.AppendLine(q.ToString(h))
        Next
        Return m.ToString()
    End Function

    'Indent fills with the indent char the level of the parameter h (int)
    Public Shared Function Indent(ByVal h As Integer, ByVal m As String) As String
        If (h > 0) AndAlso (Not String.IsNullOrEmpty(m)) Then
            Dim q As New StringBuilder(h * m.Length) 'Apriori known length
            For a As Integer = 0 To h - 1
                q.Append(m)
            Next
            Return q.ToString()
        End If
        Return ""
    End Function

    Public Function [Structure](Optional ByVal h As Integer = 0,
                                Optional ByVal m As String = vbTab,
                                Optional ByVal q As Char = " "c) As String

        If mv_aError.Length = 0 Then Return ""
        Dim t As New StringBuilder
        t.AppendLine(Indent(h, m) & "ErrorContainer[" & q & mv_aError.Length)
        h += 1
        For Each a As ErrorSingle In mv_aError
            t.AppendLine(a.Structure(h, m, q))
        Next
        h -= 1
        Return t.ToString
    End Function

End Class
