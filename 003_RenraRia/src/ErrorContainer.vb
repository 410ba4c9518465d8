Option Explicit On
Option Strict On
Imports System.Text

<System.Diagnostics.DebuggerDisplay("ErrorContainer({mv_Name}): Count={mv_lError}, Handler={mv_HandlerStack.Length}")>
Public Class ErrorContainer
    ' ### Handler, the function delegation for a self managed error handler.
    Public Delegate Function ErrHandler(ErrorItem As ErrorSingle) As Boolean

    Public Event OnError(ErrorItem As ErrorSingle)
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

    Sub New(ByVal Name As String)
        mv_Name = Name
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

    Public Sub InstallErrhandler(ByVal Handler As ErrHandler)
        ReDim Preserve mv_HandlerStack(mv_ErrExtern)
        mv_HandlerStack(mv_ErrExtern) = RunErrHandler
        RunErrHandler = Handler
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
    Public Sub Raise(ByVal Number As Integer, Optional ByVal Description As String = "", Optional ByVal Creator As String = "", Optional ByVal Cause As Object = "")
        Dim ErrorItem As New ErrorSingle(Number, Description, Creator, Cause)
        RaiseEvent OnError(ErrorItem) 'Raise and OnError in RaiseEvent tells some other process has catched the error.

        RaiseEvent OnResize() 'Raise and OnResize in RaiseEvent will eventually grow a window in the ErrorBox.

        'If there is no other Errorhandler micro, we will raise the Virtual Error Panel.
        If RunErrHandler(ErrorItem) Then
            ErrorItem.Raise()
            SyncLock mv_ThreadSync
                ReDim Preserve mv_aError(mv_lError)
                mv_aError(mv_lError) = ErrorItem
                mv_lError += 1
            End SyncLock
        End If
    End Sub

    'The shared function will also be called from the error Instance if Structure / ErrorSingle..
    Public Sub Raise(ByVal ErrorItem As ErrorSingle)
        ErrorItem.Raise(ErrorItem)          'Shared function expects anointent to be raised.
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(mv_lError)
            mv_aError(mv_lError) = ErrorItem    'add it to the virtual error panel
            mv_lError += 1
        End SyncLock

        RaiseEvent OnResize() 'Raise an resize event to grow the datagrid..
        RaiseEvent OnError(ErrorItem)       'and finally, click?
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal Number As Integer, ByVal Description As String, ByVal Creator As String, ByVal Cause As Object)
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(mv_lError)
            mv_aError(mv_lError) = New ErrorSingle(Number, Description, Creator, Cause)
            mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal ErrorItem As ErrorSingle)
        SyncLock mv_ThreadSync
            ReDim Preserve mv_aError(mv_lError)
            mv_aError(mv_lError) = ErrorItem
            mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub

    'AddError - Add an error to the error content.
    Public Sub Add(ByVal Container As ErrorContainer)
        Dim a As Integer

        If Container.Count() > 0 Then
            SyncLock mv_ThreadSync
                ReDim Preserve mv_aError(mv_lError + Container.Count() - 1)
                For a = 0 To Container.Count() - 1
                    mv_aError(mv_lError) = Container(a)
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
            For Each entry In mv_aError
                entry = Nothing
            Next
            SyncLock mv_ThreadSync
                mv_lError = 0
                ReDim mv_aError(-1)
            End SyncLock
            RaiseEvent OnClear()
        End If
    End Sub

    Public Sub Resize(ByVal Size As Integer)
        If Size > -1 And Size < mv_lError Then
            SyncLock mv_ThreadSync
                mv_lError = Size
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
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ErrorSingle
        Get
            If Index >= 0 AndAlso Index < mv_lError Then
                Return mv_aError(Index)
            End If
            Return Nothing
        End Get
    End Property

    'ToString(False) returns a compact error string, means messages and far end errdescription, without creator and cause.
    Public Overloads Function ToString(Optional ByVal Detailed As Boolean = False) As String
        Dim sb As New StringBuilder

        For Each entry In mv_aError
            sb.AppendLine(entry.ToString(Detailed))
        Next
        Return sb.ToString()
    End Function

    'Indent fills with the indent char the level of the parameter Level (int)
    Public Shared Function Indent(ByVal Level As Integer, ByVal IndentChars As String) As String
        If (Level > 0) AndAlso (Not String.IsNullOrEmpty(IndentChars)) Then
            Dim sb As New StringBuilder(Level * IndentChars.Length) 'Apriori known length
            For a As Integer = 0 To Level - 1
                sb.Append(IndentChars)
            Next
            Return sb.ToString()
        End If
        Return ""
    End Function

    Public Function [Structure](Optional ByVal Level As Integer = 0,
                                Optional ByVal IndentChars As String = vbTab,
                                Optional ByVal Separator As Char = " "c) As String

        If mv_aError.Length = 0 Then Return ""
        Dim sb As New StringBuilder
        sb.AppendLine(Indent(Level, IndentChars) & "ErrorContainer[" & Separator & mv_aError.Length)
        Level += 1
        For Each a As ErrorSingle In mv_aError
            sb.AppendLine(a.Structure(Level, IndentChars, Separator))
        Next
        Level -= 1
        Return sb.ToString
    End Function

End Class
