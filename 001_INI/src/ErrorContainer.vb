' Collects ErrorSingle records in an array that grows by one slot per addition, with a count kept
' alongside it. Raise fires events, lets the current handler decide whether to keep the error, and
' also forwards it to the global Debug root; Add only stores it and signals a resize. Handlers
' form a stack, so installs and clears must be paired in reverse order. Add, Clear and Resize
' guard their array writes with one lock object.
Imports System.Text

<System.Diagnostics.DebuggerDisplay("ErrorContainer({mv_Name}): Count={mv_lError}, Handler={mv_HandlerStack.Length}")> _
Public Class ErrorContainer

#Region "Event"

    Public Delegate Sub OnErrorEventHandler(ByVal oErr As ErrorSingle)
    Public Event OnError As OnErrorEventHandler
    Public Delegate Sub OnResizeEventHandler()
    Public Event OnResize As OnResizeEventHandler
    Public Delegate Sub OnClearEventHandler()
    Public Event OnClear As OnClearEventHandler
#End Region


#Region "Member"
    Private mv_aError() As ErrorSingle = New ErrorSingle() {}
    Private mv_lError As Integer = 0
    Private mv_Name As String = ""
    Private mv_ErrExtern As Integer = 0
    Dim mv_HandlerStack() As ErrHandler = New ErrHandler() {}
    ''' <summary>
    ''' Handler consulted by Raise; the default accepts every error.
    ''' </summary>
    Private RunErrHandler As ErrHandler = AddressOf MyErrHandler

    Private mv_ThreadSync As Object = New Object

    Public Delegate Function ErrHandler(ByVal oErr As ErrorSingle) As Boolean
#End Region

#Region "Constructor"
    Public Sub New()

    End Sub
    Public Sub New(ByVal sName As String)
        Me.mv_Name = sName
    End Sub
#End Region

#Region "Handler"
    Private Function MyErrHandler(ByVal oErr As ErrorSingle) As Boolean
        Return True
    End Function
    Public Sub ClearErrhandler()
        If mv_ErrExtern > 0 Then
            mv_ErrExtern -= 1
            ' Pops the handler saved by the matching install: after two installs the stack holds
            ' two entries and the count is 2, so this restores entry 1 and shrinks the stack to
            ' one entry.
            RunErrHandler = mv_HandlerStack(mv_ErrExtern)
            ReDim Preserve mv_HandlerStack(mv_HandlerStack.GetUpperBound(0) - 1)
        End If
    End Sub

    Public Sub InstallErrhandler(ByVal oFunction As ErrHandler)
        ' Grows the stack to the count plus one entry so the current handler can be saved before
        ' it is replaced.
        ReDim Preserve mv_HandlerStack(mv_ErrExtern)
        mv_HandlerStack(mv_ErrExtern) = RunErrHandler
        RunErrHandler = oFunction
        mv_ErrExtern += 1
    End Sub
#End Region

#Region "Methoden"

#Region "Properties"
    Public Property Name() As String
        Get
            Return Me.mv_Name
        End Get
        Set(ByVal sValue As String)
            Me.mv_Name = sValue
        End Set
    End Property

#End Region

#Region "Raise Errors"

    Public Sub Raise(ByVal lNumber As Integer, Optional ByVal sDescription As String = "", Optional ByVal sCreator As String = "", Optional ByVal vCause As Object = "")
        Dim oErr As New ErrorSingle(lNumber, sDescription, sCreator, vCause)
        ' Both events fire before the handler runs, so listeners see the error even when the
        ' handler rejects it.
        RaiseEvent OnError(oErr)
        RaiseEvent OnResize()
        ' Only when the handler returns True is the error passed to the root container and stored
        ' here.
        If RunErrHandler.Invoke(oErr) Then
            oErr.Raise()
            ReDim Preserve Me.mv_aError(Me.mv_lError)
            Me.mv_aError(Me.mv_lError) = oErr

            Me.mv_lError += 1
        End If
    End Sub
    Public Sub Raise(ByVal oErr As ErrorSingle)
        ' Skips the handler, and the events fire after storing, with resize before error, the
        ' reverse of the other Raise.
        oErr.Raise(oErr)
        ReDim Preserve Me.mv_aError(Me.mv_lError)
        Me.mv_aError(Me.mv_lError) = oErr

        Me.mv_lError += 1

        RaiseEvent OnResize()
        RaiseEvent OnError(oErr)
    End Sub
    Public Sub Add(ByVal lNumber As Integer, ByVal sDescription As String, ByVal sCreator As String, ByVal vCause As Object)
        SyncLock mv_ThreadSync
            ReDim Preserve Me.mv_aError(Me.mv_lError)
            Me.mv_aError(Me.mv_lError) = New ErrorSingle(lNumber, sDescription, sCreator, vCause)

            Me.mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub
    Public Sub Add(ByVal oErr As ErrorSingle)
        SyncLock mv_ThreadSync
            ReDim Preserve Me.mv_aError(Me.mv_lError)
            Me.mv_aError(Me.mv_lError) = oErr

            Me.mv_lError += 1
        End SyncLock
        RaiseEvent OnResize()
    End Sub
    Public Sub Add(ByVal oErrors As ErrorContainer)
        If oErrors.Count() > 0 Then
            SyncLock mv_ThreadSync
                ' Grows once for all incoming errors: with 3 stored and 2 incoming the upper bound
                ' becomes 4, giving five slots.
                ReDim Preserve Me.mv_aError(Me.mv_lError + oErrors.Count() - 1)
                For i As Integer = 0 To oErrors.Count() - 1
                    Me.mv_aError(Me.mv_lError) = oErrors.Item(i)

                    Me.mv_lError += 1

                    RaiseEvent OnResize()
                Next
            End SyncLock
        End If
    End Sub

#End Region

    Public Function Count() As Integer
        Count = mv_lError
    End Function

    Public Sub Clear()
        If mv_lError > 0 Then
            Dim vDummy As ErrorSingle
            For Each vDummy In mv_aError
                vDummy = Nothing
            Next vDummy
            SyncLock mv_ThreadSync
                mv_lError = 0
                ' An upper bound of -1 gives an empty array; OnClear fires only when something was
                ' removed.
                ReDim mv_aError(-1)
            End SyncLock
            RaiseEvent OnClear()
        End If
    End Sub

    Public Sub Resize(ByVal lCount As Integer)
        ' Only shrinks: with 5 errors, Resize(2) keeps the first two, while 5 or more does
        ' nothing; Resize(0) leaves an empty array.
        If (lCount > -1) And (lCount < mv_lError) Then
            SyncLock mv_ThreadSync
                mv_lError = lCount
                ReDim Preserve mv_aError(mv_lError - 1)
            End SyncLock
            RaiseEvent OnResize()
        End If
    End Sub
    Public Function Errors() As ErrorSingle()
        ' Returns the backing array itself, so changes to its elements reach this container.
        Errors = mv_aError
    End Function
    Default ReadOnly Property Item(ByVal lError As Integer) As ErrorSingle
        Get
            Item = Nothing
            If (lError >= 0 AndAlso lError < mv_lError) Then
                Return mv_aError(lError)
            End If
        End Get
    End Property
    Public Function ToString(Optional ByVal Exteded As Boolean = False) As String
        Dim sb As New StringBuilder()
        For Each vErr As ErrorSingle In mv_aError
            sb.AppendLine(vErr.ToString())
        Next
        Return sb.ToString()
    End Function
#End Region
End Class
