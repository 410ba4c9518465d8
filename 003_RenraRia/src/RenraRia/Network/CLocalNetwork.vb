' Discovers network domains, servers and shares through NetWorkResource and reports each one as an
' event, with event-argument and exception types for failures and a small holder for a domain and
' its servers. LocalNetWork.Read starts a single background thread. When UseServerList is set,
' that thread first raises ResourceFound for the ServerList entries whose host names resolve
' through DNS. It then runs a NetWorkResource enumeration and raises ReadReady when that ends.
' FindShare runs one share lookup synchronously on the caller's thread, and each running
' NetWorkResource is kept in a locked list so Stop and Abort can reach it; items found by the
' enumeration are marshalled to the SycronizeWithControl thread when that control is set, and
' lookup errors are logged and re-raised as NetworkError.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms


Namespace RenraRia.Network
#Region "Netwerkvariablen und Klassen"
    ''' <summary>
    ''' Event data for NetworkError: the domain and computer the failure concerns, plus the
    ''' exception, which stays Nothing when the caller passes none.
    ''' </summary>
    Public Class NetworkErrorEvent
        Inherits EventArgs
        Private _Exception As System.Exception
        Private _Computer As String
        Private _Domain As String
        Public Sub New(sDomain As String, sComputer As String, Optional oException As System.Exception = Nothing)
            _Domain = sDomain
            _Computer = sComputer
            _Exception = oException
        End Sub
        Public ReadOnly Property Computer As String
            Get
                Computer = _Computer
            End Get
        End Property
        Public ReadOnly Property Domain As String
            Get
                Domain = _Domain
            End Get
        End Property
        Public ReadOnly Property Exception As System.Exception
            Get
                Exception = _Exception
            End Get
        End Property
    End Class '< -- NetworkErrorEvent
#End Region '< -- Netwerkvariablen und Klassen

    Public Class LocalNetWork
        ''' <summary>
        ''' Carries the provider, domain, server, share, item type and error code of a failed
        ''' resource call, and exposes them read-only.
        ''' </summary>
        Public Class NetWorkResourceException
            Inherits System.Exception
            Protected _Provider As String
            Protected _Domain As String
            Protected _Server As String
            Protected _Share As String
            Protected _Type As NetWorkResource.NetItemType
            Protected _ErrorCode As NetWorkResource.ErrorCodes
            Public Sub New(Provider As String, Domain As String, Server As String, Share As String, Type As NetWorkResource.NetItemType, ErrorCode As NetWorkResource.ErrorCodes)
                _Provider = Provider
                _Domain = Domain
                _Server = Server
                _Share = Share
                _Type = Type
                _ErrorCode = ErrorCode
            End Sub

            Public ReadOnly Property Provider As String
                Get
                    Provider = _Provider
                End Get
            End Property
            Public ReadOnly Property Domain As String
                Get
                    Domain = _Domain
                End Get
            End Property
            Public ReadOnly Property Server As String
                Get
                    Server = _Server
                End Get
            End Property
            Public ReadOnly Property Share As String
                Get
                    Share = _Share
                End Get
            End Property
            Public ReadOnly Property Type As NetWorkResource.NetItemType
                Get
                    Type = _Type
                End Get
            End Property
            Public ReadOnly Property ErrorCode As NetWorkResource.ErrorCodes
                Get
                    ErrorCode = _ErrorCode
                End Get
            End Property
            ''' <summary>
            ''' Turns the stored error code into a text from NetWorkResource.Resource; a code with
            ''' no case here falls back to the enum member's name, so the message is never empty for
            ''' an unmapped code.
            ''' </summary>
            Public Overrides ReadOnly Property Message As String
                Get
                    Select Case _ErrorCode
                        Case NetWorkResource.ErrorCodes.ErrorBadNetPath
                            'The specified network path is invalid
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorBadNetPath)
                        Case NetWorkResource.ErrorCodes.ErrorInvalidAddress
                            'The specified address is invalid
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorInvalidAddress)
                        Case NetWorkResource.ErrorCodes.ErrorNetworkBusy
                            'Insufficient resources to complete the operation
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorNetworkBusy)
                        Case NetWorkResource.ErrorCodes.ErrorNoNetwork
                            'No network is present
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorNoNetwork)
                        Case NetWorkResource.ErrorCodes.ErrorAccessDenied
                            'Access is denied
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorAccessDenied)
                        Case NetWorkResource.ErrorCodes.ErrorBadNetName
                            'The share name is not valid or is not acceptaple to the remote server
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorBadNetName)
                        Case NetWorkResource.ErrorCodes.ErrorLogonFailure
                            'The server is not a NT Domain Controller or the user logon failed
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorLogonFailure)
                        Case NetWorkResource.ErrorCodes.ErrorInvalidParameter
                            'A parameter is incorrect
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorInvalidParameters)
                        Case NetWorkResource.ErrorCodes.ErrorNoBrowserServersFound
                            'The list of servers for this workgroup is not currently available
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorNoBrowserServersFound)
                        Case NetWorkResource.ErrorCodes.ErrorExtendedError
                            Return NetWorkResource.Resource(NetWorkResource.ResourceIndex.ErrorExtendedError)
                        Case Else
                            Return _ErrorCode.ToString
                    End Select
                End Get
            End Property
        End Class
        ''' <summary>
        ''' Signature used with Control.Invoke so that ResourceFound can be raised on the thread of
        ''' the synchronising control.
        ''' </summary>
        Private Delegate Sub DelegateFoundEvent(ByVal Item As NetWorkResource.NetItem)
        Public Event NetworkError(ByVal sender As Object, ByVal e As NetworkErrorEvent)
        Public Event ResourceFound(ByVal sender As Object, ByVal Item As NetWorkResource.NetItem)
        Public Event ReadReady As EventHandler '( Sender as object , E As EventArgs )
        ''' <summary>
        ''' Worker thread of the latest Read call; kept so Read can refuse a second start and Abort
        ''' can end it.
        ''' </summary>
        Private _Thread As Thread = Nothing
        ''' <summary>
        ''' Set at the end of each Read thread or FindShare call, even when they throw; no shown
        ''' code sets it back to False.
        ''' </summary>
        Private _Ready As Boolean = False
        Private _SyncControl As Control
        ''' <summary>
        ''' Created once and reused for every Invoke call made by ResourceFoundThreadSave.
        ''' </summary>
        Private _DelegateFoundEvent As New DelegateFoundEvent(AddressOf ResourceFoundNothreadsave)
        ''' <summary>
        ''' A single flag shared by Read and FindShare, so when both run at the same time it turns
        ''' False as soon as either one finishes.
        ''' </summary>
        Private _IsBusy As Boolean = False
        ''' <summary>
        ''' NetWorkResource instances currently working, from Read or from FindShare; guarded by
        ''' oResourceSync so the Stop setter can reach them while they run.
        ''' </summary>
        Private _Resource As New List(Of NetWorkResource)
        Private _ServerList As List(Of NetWorkResource.NetInfo)
        Private _UseServerList As Boolean = False
        Private _Stop As Boolean = False
        ''' <summary>
        ''' Becomes True on the first Read call; until then, setting UseServerList does not start a
        ''' read.
        ''' </summary>
        Private _FirstRead As Boolean = False
        Public Property [Stop] As Boolean
            Get
                Return _Stop
            End Get
            Set(value As Boolean)
                SyncLock oResourceSync
                    For Each Resource As NetWorkResource In _Resource
                        Resource.Stop = True
                    Next
                End SyncLock
            End Set
        End Property
        ''' <summary>
        ''' Lock object for every access to _Resource.
        ''' </summary>
        Private oResourceSync As New Object
        Public Property SycronizeWithControl As Control
            Get
                Return _SyncControl
            End Get
            Set(value As Control)
                _SyncControl = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the live list, which is Nothing until the setter is first given a
        ''' non-null value.
        ''' </summary>
        Public Property ServerList As List(Of NetWorkResource.NetInfo)
            Get
                Return _ServerList
            End Get
            Set(value As List(Of NetWorkResource.NetInfo))
                If value Is Nothing Then Exit Property
                If _ServerList Is Nothing Then _ServerList = New List(Of NetWorkResource.NetInfo)
                For Each NewEntry As NetWorkResource.NetInfo In value
                    Dim bFound As Boolean = False
                    For lStart As Int32 = 0 To _ServerList.Count - 1
                        If _ServerList(lStart) = NewEntry Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then Continue For
                    _ServerList.Add(NewEntry)
                Next
            End Set
        End Property
        Public Property UseServerList As Boolean
            Get
                Return _UseServerList
            End Get
            Set(value As Boolean)
                _UseServerList = value
                If _FirstRead Then
                    If value Then Read()
                End If

            End Set
        End Property
        ''' <summary>
        ''' Returns False without starting anything while the previous worker thread is still alive;
        ''' a finished thread is replaced by a new one.
        ''' </summary>
        Public Function Read() As Boolean
            _FirstRead = True
            If _Thread IsNot Nothing Then If _Thread.IsAlive Then Return False
            _Thread = New Thread(AddressOf ReadThreadFunction)
            ' The worker gets the application culture so that text it builds or formats matches
            ' the UI.
            _Thread.CurrentCulture = My.Application.Culture
            _Thread.Priority = ThreadPriority.Highest
            _Thread.Start()
            Return True
        End Function
        ''' <summary>
        ''' Runs on the worker thread, so every event raised here reaches its handlers on that
        ''' thread unless it passes through ResourceFoundThreadSave.
        ''' </summary>
        Private Sub ReadThreadFunction()
            Dim oResource As New NetWorkResource

            If _UseServerList AndAlso _ServerList IsNot Nothing Then
                For Each Server As NetWorkResource.NetInfo In _ServerList
                    Try
                        Dim hElements() As Net.IPAddress
                        ' The resolved addresses are not used further; the lookup only acts as a
                        ' gate, because a name that fails to resolve throws, and then neither item
                        ' below is raised for that entry. Leading backslashes are stripped first,
                        ' e.g. "\\srv01" becomes "srv01".
                        hElements = Net.Dns.GetHostAddresses(Server.Server.TrimStart("\"c))
                        ' The server-list items are raised directly on this thread and do not go
                        ' through the synchronising control.
                        If Not String.IsNullOrEmpty(Server.Domain) Then RaiseEvent ResourceFound(Me, New NetWorkResource.NetItem(Server.Domain, Server.Server, Server.Share, Nothing, Server.Domain, Server.Comment, NetWorkResource.NetItemType.Domain))
                        If Not String.IsNullOrEmpty(Server.Server) Then RaiseEvent ResourceFound(Me, New NetWorkResource.NetItem(Server.Domain, Server.Server, Server.Share, Nothing, Server.Domain, Server.Comment, NetWorkResource.NetItemType.Server))
                    Catch ex As Net.Sockets.SocketException
                        AppFunctions.ProtokollAppendText("ReadServer-Fehler:" & vbCrLf & _
                                                    "Server:" & Server.Server & vbCrLf & _
                                                    "Fehler:" & ex.ErrorCode & vbCrLf & _
                                                    "Beschreibung:" & ex.Message)
                    Catch ex As Exception
                        ' Any other failure, such as a Nothing server name, is logged with its
                        ' exception type, and the loop goes on with the next entry.
                        AppFunctions.ProtokollAppendText("ReadServer-Fehler:" & vbCrLf & _
                                                    "Server:" & Server.Server & vbCrLf & _
                                                    "unbekannter Fehler:" & ex.GetType.ToString & vbCrLf & _
                                                    "Beschreibung:" & ex.Message)
                    End Try
                Next
            End If
            Try
                ' The instance is registered before the enumeration starts so that the Stop setter
                ' can reach it while it runs.
                SyncLock oResourceSync
                    _Resource.Add(oResource)
                End SyncLock
                _IsBusy = True
                AddHandler oResource.ResourceFound, AddressOf ResourceFoundThreadSave
                ' Exit Sub inside Try still runs the Finally block, but the ReadReady event
                ' further down is then not raised.
                If _Stop Then Exit Sub
                oResource.StartEnum()
            Finally
                RemoveHandler oResource.ResourceFound, AddressOf ResourceFoundThreadSave
                _IsBusy = False
                SyncLock oResourceSync
                    _Resource.Remove(oResource)
                End SyncLock
                _Ready = True
            End Try
            ' Raised on the worker thread; a handler that touches UI controls has to marshal the
            ' call itself.
            RaiseEvent ReadReady(Me, New EventArgs)
        End Sub
        ''' <summary>
        ''' Runs on the caller's thread and blocks until NetWorkResource.FindShare returns; it also
        ''' routes that instance's errors to ResourceError. When the _Stop check succeeds, it
        ''' reports Success without searching.
        ''' </summary>
        Public Function FindShare(Server As String, Share As String) As NetWorkResource.ErrorCodes
            Dim oResource As New NetWorkResource
            Try
                SyncLock oResourceSync
                    _Resource.Add(oResource)
                End SyncLock
                _IsBusy = True
                AddHandler oResource.ResourceFound, AddressOf ResourceFoundThreadSave
                AddHandler oResource.ResourceError, AddressOf ResourceError
                If _Stop Then Return NetWorkResource.ErrorCodes.Success
                Return oResource.FindShare(Server, Share)
            Finally
                RemoveHandler oResource.ResourceError, AddressOf ResourceError
                RemoveHandler oResource.ResourceFound, AddressOf ResourceFoundThreadSave
                _IsBusy = False
                SyncLock oResourceSync
                    _Resource.Remove(oResource)
                End SyncLock
                _Ready = True
            End Try
        End Function

        ''' <summary>
        ''' Writes each field of the failed item to the log, then re-raises the failure as
        ''' NetworkError wrapping a NetWorkResourceException built from the same fields.
        ''' </summary>
        Private Sub ResourceError(sender As Object, Item As NetWorkResource.NetItem, ErrorCode As NetWorkResource.ErrorCodes)
            AppFunctions.ProtokollAppendText("ErrorCode:" & ErrorCode.ToString & ";")
            AppFunctions.ProtokollAppendText("Provider:" & ChechString(Item.Provider))
            AppFunctions.ProtokollAppendText("Type:" & ChechString(Item.Type.ToString))
            AppFunctions.ProtokollAppendText("Domain:" & ChechString(Item.Domain))
            AppFunctions.ProtokollAppendText("Server:" & ChechString(Item.Server))
            AppFunctions.ProtokollAppendText("Share:" & ChechString(Item.Share))
            RaiseEvent NetworkError(Me, New NetworkErrorEvent(Item.Domain, Item.Server, New NetWorkResourceException(Item.Provider, Item.Domain, Item.Server, Item.Share, Item.Type, ErrorCode)))
        End Sub

        ''' <summary>
        ''' Replaces a null or empty value with the text "NULL" so the log shows the field
        ''' explicitly: Nothing or "" become "NULL", and "srv1" stays "srv1".
        ''' </summary>
        Private Function ChechString(sChecked As String) As String
            If String.IsNullOrEmpty(sChecked) Then Return "NULL"
            Return sChecked
        End Function

        ''' <summary>
        ''' Handler for ResourceFound of the running NetWorkResource; it reroutes each item to the
        ''' synchronising control's thread when one is set.
        ''' </summary>
        Private Sub ResourceFoundThreadSave(ByVal sender As Object, ByVal Item As NetWorkResource.NetItem)
            If _Stop Then Exit Sub
            Dim aParameters() As Object
            If _SyncControl IsNot Nothing Then
                ' Control.Invoke needs a window handle, so items found before the control has one
                ' are dropped.
                If Not _SyncControl.IsHandleCreated Then Exit Sub
                aParameters = New Object() {Item}
                ' Invoke is synchronous: the enumerating thread waits until the UI thread has
                ' raised the event for this item.
                _SyncControl.Invoke(_DelegateFoundEvent, aParameters)
            Else
                RaiseEvent ResourceFound(Me, Item)
            End If
        End Sub
        ''' <summary>
        ''' Target of the Invoke call, so it runs on the control's thread; it checks _Stop again
        ''' because that value may have changed while the call was queued.
        ''' </summary>
        Private Sub ResourceFoundNothreadsave(Item As NetWorkResource.NetItem)
            If _Stop Then Exit Sub
            RaiseEvent ResourceFound(Me, Item)
        End Sub
        Public ReadOnly Property Ready As Boolean
            Get
                Ready = _Ready
            End Get
        End Property
        Public ReadOnly Property IsBusy As Boolean
            Get
                IsBusy = _IsBusy
            End Get
        End Property
        ''' <summary>
        ''' First tells the running resources to stop through the Stop property, then waits 10 ms so
        ''' they can react, and only after that aborts the worker thread if it is still alive.
        ''' </summary>
        Public Sub Abort()
            [Stop] = True
            Thread.Sleep(10)
            If _Thread Is Nothing Then Exit Sub
            If Not _Thread.IsAlive Then Exit Sub
            ' Any exception from Thread.Abort is swallowed, for example when the thread ends
            ' between the IsAlive check and the call.
            Try
                _Thread.Abort()
            Catch ex As Exception

            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Holds a domain name and the names of the servers that belong to it.
    ''' </summary>
    Public Class Domain
        Private _Name As String = Nothing
        Private _Server As New List(Of String)
        Public Sub New(ByVal sName As String)
            _Name = sName
        End Sub
        ''' <summary>
        ''' Ignores null or empty names; duplicate names are kept.
        ''' </summary>
        Public Sub AddServer(ByVal sName As String)
            If String.IsNullOrEmpty(sName) Then Exit Sub
            _Server.Add(sName)
        End Sub
        ''' <summary>
        ''' Returns the live list, so callers can also add to it directly, and the empty-name check
        ''' in AddServer does not apply to those additions.
        ''' </summary>
        Public ReadOnly Property Server As List(Of String)
            Get
                Server = _Server
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Name = _Name
            End Get
        End Property

    End Class
End Namespace 'RenraRia.Network
