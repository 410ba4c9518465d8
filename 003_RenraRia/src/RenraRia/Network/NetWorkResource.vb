' Enumerates Windows network domains, servers and disk shares through the mpr.dll WNet functions,
' connects to and disconnects from remote resources, and serves localized error texts. StartEnum
' calls FindDomains and then starts one thread per domain. Each thread uses its own instance to
' run FindServer and FindShare, and re-raises that instance's ResourceFound and
' ResourceFoundObject events from this one before EnumReady is raised. Every search goes through
' the recursive EnumerateEntries, which reads one entry per WNetEnumResource call and raises
' events that FindDomains and FindServer subscribe to for the length of a call to fill their
' lists. NetInfo carries the domain, server and share path being walked, and NetItem is the
' snapshot handed to handlers. The shared _Resources array, filled from a language section or from
' built-in English texts, backs the ILocalizationResource members and the connection error
' messages.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Namespace RenraRia.Network

  Public Class NetWorkResource
    Implements RenraRia.Localization.ILocalizationResource

#Region "Events"

    ''' <summary>
    ''' Raised once per domain, server or share entry with a NetItem built from the path walked so
    ''' far; it runs on whatever thread runs the enumeration, which in StartEnum is a worker thread.
    ''' </summary>
    Public Event ResourceFound As ResourceFoundEventHandler
    ''' <summary>
    ''' Raised for every entry read, including containers and networks; the NETRESOURCE passed is
    ''' the same object that is refilled for the next entry, so a handler that keeps its values must
    ''' copy them.
    ''' </summary>
    Public Event ResourceFoundObject As ResourceFoundObjectEventHandler
    ''' <summary>
    ''' Raised when WNetOpenEnum fails or reports a provider error, with the result code and an item
    ''' describing the resource whose enumeration failed.
    ''' </summary>
    Public Event ResourceError As ResourceErrorEventHandler
    ''' <summary>
    ''' Raised by StartEnum after every per-domain thread has ended.
    ''' </summary>
    Public Event EnumReady As EventHandler

#End Region

#Region "Private Shared Variables"

    ''' <summary>
    ''' Language resource source read by LoadResources; when it is Nothing, only the built-in texts
    ''' are used.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase
    ''' <summary>
    ''' Culture whose texts are in _Resources; while it is Nothing, GetCurrentCultureName derives a
    ''' name from the application culture instead.
    ''' </summary>
    Private Shared _CurrentCultureName As String

#End Region

#Region "Private Variables"

    Private _Stop As Boolean = False

#End Region

#Region "DLL IMport"

    ''' <summary>
    ''' Opens an enumeration handle starting at the container p, marshaled from the NETRESOURCE
    ''' layout; a handle obtained here must be released with WNetCloseEnum.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetOpenEnum(ByVal dwScope As ResourceScope, ByVal dwType As ResourceType, ByVal dwUsage As ResourceUsage, <[In], MarshalAs(UnmanagedType.AsAny)> ByVal p As Object, ByRef lphEnum As IntPtr) As ErrorCodes
    End Function

    ''' <summary>
    ''' lpcCount is the number of entries wanted on input and the number returned on output;
    ''' lpBufferSize gives the byte size of lpBuffer.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetEnumResource(ByVal hEnum As IntPtr, ByRef lpcCount As UInteger, ByVal lpBuffer As IntPtr, ByRef lpBufferSize As UInteger) As ErrorCodes
    End Function

    <DllImport("mpr.dll")>
    Private Shared Function WNetCloseEnum(ByVal hEnum As IntPtr) As ErrorCodes
    End Function

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetAddConnection2(ByVal p As NETRESOURCE, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As ConnectFlags) As ErrorCodes
    End Function

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)>
    Private Shared Function WNetCancelConnection2(ByVal lpName As String, ByVal dwFlags As ConnectFlags, ByVal fForce As Boolean) As ErrorCodes
    End Function

    ''' <summary>
    ''' Reads the provider-specific error after a WNet call returned ErrorExtendedError; lpError
    ''' receives the provider's own code and each buffer is limited to the size passed with it.
    ''' </summary>
    <DllImport("mpr.dll", CharSet:=CharSet.Auto, EntryPoint:="WNetGetLastErrorA", SetLastError:=True)>
    Public Shared Function WNetGetLastError(ByRef lpError As ErrorCodes, lpErrorBuf As StringBuilder, nErrorBufSize As Integer, lpNameBuf As StringBuilder, nNameBufSize As Integer) As ErrorCodes
    End Function

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Does nothing; the shared localization fields are initialized on first use of the class,
    ''' before any instance is built.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

#Region "Enums"

    ''' <summary>
    ''' Flag values passed to WNetAddConnection2 and WNetCancelConnection2; they can be combined
    ''' with Or.
    ''' </summary>
    <Flags()>
    Public Enum ConnectFlags
      UpdateProfile = &H1
      UpdateRecent = &H2
      Temporary = &H4
      Interactive = &H8
      Prompt = &H10
      ReDirect = &H80
      CurrentMedia = &H200
      CommandLine = &H800
      CMDSaveCred = &H1000
      CredReset = &H2000
    End Enum

    ''' <summary>
    ''' Win32 error codes returned by the WNet functions, so values compare directly with their
    ''' results.
    ''' </summary>
    Public Enum ErrorCodes
      Success = 0
      ErrorAccessDenied = 5
      ErrorNotEnoughMemory = 8
      ErrorNotSupported = 50
      ErrorBadNetPath = 53
      ErrorNetworkBusy = 54
      ErrorBadDefType = 66
      ErrorBadNetName = 67
      ErrorAlreadyAssigned = 85
      ErrorInvalidPassword = 86
      ErrorInvalidParameter = 87
      ErrorInvalidLevel = 124
      ErrorBusy = 170
      ErrorMoreData = 234
      ErrorNoMoreItems = 259
      ErrorInvalidAddress = 487
      ErrorBadDevice = 1200
      ErrorConnectionUnavail = 1201
      ErrorDeviceAlreadyRemembered = 1202
      ErrorNoNetOrBadPath = 1203
      ErrorBadProvider = 1204
      ErrorCannotOpenProfile = 1205
      ErrorBadProfile = 1206
      ErrorNotContainer = 1207
      ErrorExtendedError = 1208
      ErrorSessionCredentialConflict = 1219
      ErrorNoNetwork = 1222
      ErrorCancelled = 1223
      ErrorLogonFailure = 1326
      ErrorInvalidHandleState = 1609
      ErrorBadUserName = 2202
      ErrorNotConnected = 2250
      ErrorNoBrowserServersFound = 6118
    End Enum

    ''' <summary>
    ''' Kind of node stored in a NetItem; values 0 to 3 match the same-named ResourceDisplayType
    ''' values, which lets EnumerateEntries convert a display type with CType.
    ''' </summary>
    Public Enum NetItemType
      [Nothing] = 0
      Domain = 1
      Server = 2
      Share = 3
    End Enum

    ''' <summary>
    ''' Numeric display types as found in NETRESOURCE.dwDisplayType; EnumerateEntries acts on
    ''' Domain, Server, Share and Network and passes the rest through without a NetItem.
    ''' </summary>
    Public Enum ResourceDisplayType
      Generic = 0
      Domain = 1
      Server = 2
      Share = 3
      File = 4
      Group = 5
      Network = 6
      Root = 7
      ShareAdmin = 8
      Directory = 9
      Tree = 10
      NdsContainer = 11
    End Enum

    ''' <summary>
    ''' Positions in _Resources; the order must match the arrays built by GetLocalResources, and the
    ''' member names are the keys read from and written to language sections.
    ''' </summary>
    Public Enum ResourceIndex
      ErrorBadNetPath
      ErrorInvalidAddress
      ErrorNetworkBusy
      ErrorNoNetwork
      ErrorAccessDenied
      ErrorBadNetName
      ErrorLogonFailure
      ErrorInvalidParameters
      ErrorNoBrowserServersFound
      ErrorExtendedError
    End Enum

    ''' <summary>
    ''' Scope passed to WNetOpenEnum; every enumeration here uses GlobalNet.
    ''' </summary>
    Public Enum ResourceScope
      Connected = 1
      GlobalNet = 2
      Remembered = 3
      Recent = 4
      Context = 5
    End Enum

    Public Enum ResourceType
      Any = 0
      Disk = 1
      Print = 2
      Reserved = 3
      Unknown = 65535
    End Enum

    ''' <summary>
    ''' Bit values; All is 19, that is Connectable 1 plus Container 2 plus Attached 16, and
    ''' EnumerateEntries tests bit 2 to decide whether an entry holds other resources.
    ''' </summary>
    Public Enum ResourceUsage
      ReallyAll = 0
      Connectable = 1
      Container = 2
      NoLocalDevice = 4
      Sibling = 8
      Attached = 16
      All = 19
      ''' <summary>
      ''' Reserved is the high bit, and SpecialContainer sets it together with Container 2.
      ''' </summary>
      Reserved = -2147483648
      SpecialContainer = -2147483646
    End Enum

    ''' <summary>
    ''' Outcome classes used by IsShareAccessable.
    ''' </summary>
    Public Enum ShareStatus
      Unknown = -1
      Ready = 0
      NotAvailable = 1
      UnauthorizedAccess = 2
      IOError = 3
      UnknwonError = 4

    End Enum

#End Region

#Region "Structures"

    ''' <summary>
    ''' A class with sequential layout, so the marshaler passes it as a pointer to the unmanaged
    ''' structure; the field order below must stay as it is, and PtrToStructure fills an existing
    ''' instance in place.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Class NETRESOURCE

#Region "Variables and Properties"

      ''' <summary>
      ''' Starts at 0, which is not a named ResourceScope value; callers set a scope where it
      ''' matters.
      ''' </summary>
      Public dwScope As ResourceScope = CType(0, ResourceScope)
      Public dwType As ResourceType = ResourceType.Any
      Public dwDisplayType As ResourceDisplayType = ResourceDisplayType.Generic
      Public dwUsage As ResourceUsage = ResourceUsage.ReallyAll
      ''' <summary>
      ''' LPTStr follows the CharSet.Auto of the imports, so these strings are marshaled in the same
      ''' character width as the WNet calls.
      ''' </summary>
      <MarshalAs(UnmanagedType.LPTStr)> Public lpLocalName As String = Nothing
      <MarshalAs(UnmanagedType.LPTStr)> Public lpRemoteName As String = Nothing
      <MarshalAs(UnmanagedType.LPTStr)> Public lpComment As String = Nothing
      <MarshalAs(UnmanagedType.LPTStr)> Public lpProvider As String = Nothing

#End Region

      ''' <summary>
      ''' Puts the entry on its own line and ends it with a bar, so several entries can be joined
      ''' into one readable log text.
      ''' </summary>
      Public Overrides Function ToString() As String
        Return vbCrLf &
            String.Format("Scope: {0}, Type: {1}, Display: {2}, Usage: {3}, Local Name: {4}, Remote Name {5}, Comment: {6}, Provider: {7}", dwScope, dwType, dwDisplayType, dwUsage, lpLocalName, lpRemoteName, lpComment, lpProvider) &
            "|"
      End Function

    End Class

#End Region

#Region "Internal Structures"

    ''' <summary>
    ''' e describes the resource whose enumeration failed and ErrorCode is the WNet result.
    ''' </summary>
    Public Delegate Sub ResourceErrorEventHandler(ByVal sender As Object, ByVal e As NetItem, ByVal ErrorCode As ErrorCodes)

    Public Delegate Sub ResourceFoundEventHandler(ByVal sender As Object, ByVal e As NetItem)

    Public Delegate Sub ResourceFoundObjectEventHandler(ByVal sender As Object, ByVal e As NETRESOURCE)

#End Region

#Region "Resources Localization"

    ''' <summary>
    ''' The resource class name
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = "Network.Resource}&"

    ''' <summary>
    ''' Local variable to hold resources value based on the current thread UI culture
    ''' </summary>
    Private Shared _Resources As String() = LoadResources()

    ''' <summary>
    ''' <para>Returns the local version of a resource based on the current culture</para> 
    ''' </summary>
    Public Shared Function Resource(ResourceIndex As ResourceIndex) As String
      ' The enum value is the array index; for example ResourceIndex.ErrorNoNetwork is 3 and
      ' returns the fourth text.
      Return _Resources(ResourceIndex)
    End Function

    ''' <summary>
    ''' Picks built-in texts by the first two letters of culture; for example "en-US" gives "en" and
    ''' sets CultureName to "en", while any other prefix sets CultureName to "" and returns the same
    ''' English texts. A new array is built on each call, so callers may change it freely.
    ''' </summary>
    Public Shared Function GetLocalResources(culture As String, ByRef CultureName As String) As String()

      Dim temp As String = Strings.Left(culture, 2)

      Select Case temp
        Case "en" 'English
          CultureName = "en"
          Return New String() {
            "Network path not found.",
            "Invalid Address.",
            "Network busy.",
            "No Network Connection.",
            "Failed to configure.",
            "Bad Network Name.",
            "Access Denied.",
            "Incorrect Username or Password.",
            "No browser servers found.",
            "Extended error"
          }

        Case Else
          CultureName = ""
          Return New String() {
            "Network path not found.",
            "Invalid Address.",
            "Network busy.",
            "No Network Connection.",
            "Failed to configure.",
            "Bad Network Name.",
            "Access Denied.",
            "Incorrect Username or Password.",
            "No browser servers found.",
            "Extended error"
          }

      End Select

    End Function

    ''' <summary>
    ''' <para>Loads the resources based on the current thread UI culture and returns the loaded resources in a string array</para> 
    ''' </summary>
    ''' <returns></returns>
    Private Shared Function LoadResources() As String()

      ' Get the language resources
      _LocalizationBase = Localization.LocalizationBase.LanguageResource

      ' Uses the culture of My.Application.Culture. This runs during shared initialization of
      ' _Resources, which is declared after _ResourceClassName, so the class name used below is
      ' already assigned.
      Dim culture As String = My.Application.Culture.Name

      ' When a language section exists for this culture, its values are merged over the built-in
      ' texts by resource name and the full culture name is recorded; otherwise the built-in texts
      ' are used and GetLocalResources sets the culture name.
      If (_LocalizationBase IsNot Nothing) Then
        Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(culture, _ResourceClassName)
        If (Section IsNot Nothing) Then

          _CurrentCultureName = culture
          ' Passing Nothing for CultureName discards the short name chosen by GetLocalResources,
          ' because _CurrentCultureName was just set to the full culture.
          Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(culture, Nothing))

        End If
      End If


      ' If it is not loaded get local resources
      Return GetLocalResources(culture, _CurrentCultureName)

    End Function

    ''' <summary>
    ''' Returns an array of the all the names of the resources
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function ResourceNames() As String()
      ' Names come in declaration order, which is also the index order of _Resources.
      Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Returns the resource class name that implements this interface
    ''' </summary>
    ''' <returns></returns>
    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
      Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Returns the names of the cultures that is been localized in the local resources "ResourceValues"
    ''' </summary>
    ''' <returns></returns>
    Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
      ' "en" and "" are the only two names GetLocalResources can report.
      Return New String() {"en", ""}
    End Function

    ''' <summary>
    ''' Returns the name of the current culture
    ''' </summary>
    ''' <returns></returns>
    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
      ' Before any load has set a name, falls back to "en" for English application cultures and to
      ' "" otherwise, matching GetLocalResources.
      If (_CurrentCultureName IsNot Nothing) Then
        Return _CurrentCultureName
      ElseIf (My.Application.Culture.Name.StartsWith("en")) Then
        Return "en"
      End If
      Return ""
    End Function

    ''' <summary>
    ''' Saves the localization data for the local or a external culture
    ''' </summary>
    ''' <param name="culture">The culture name to save its localization data</param>
    ''' <param name="ResourceNames">This value is filled by the name of the resource keys</param>
    ''' <param name="Values">This value is filled by the resources values</param>
    ''' <returns>True if the values were export, false if not</returns>
    Private Function GetCultureData(culture As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData

      ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
      ' Values are a copy of the texts now in use, whatever culture was asked for, so caller edits
      ' don't reach _Resources; when nothing is loaded, the built-in texts of the current culture
      ' name are returned. The result is always True.
      If (_Resources Is Nothing) Then
        Values = GetLocalResources(GetCurrentCultureName(), Nothing)
      Else
        Values = CType(_Resources.Clone(), String())
      End If

      Return True

    End Function

    ''' <summary>
    '''   Imports the localized resources values for the local or a external culture
    ''' </summary>
    ''' <param name="culture">The culture name to save its localization data</param>
    ''' <param name="ResourceNames">The resource keys</param>
    ''' <param name="Values">The resources values</param>
    ''' <returns>True if the values were imported, false if not</returns>
    Private Function SetCultureData(culture As String, ResourceNames() As String, Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData

      Dim names() As String = [Enum].GetNames(GetType(ResourceIndex))
      Dim result As ResourceIndex
      ' Starts from the built-in texts for culture, so resources missing from ResourceNames keep
      ' their default.
      Dim temp() As String = GetLocalResources(culture, Nothing)

      ' Each name is matched case-sensitively to a ResourceIndex member and its value copied into
      ' that slot; unknown names are skipped. Values needs at least as many items as
      ' ResourceNames.
      For I As Integer = 0 To ResourceNames.GetUpperBound(0)
        If ([Enum].TryParse(Of ResourceIndex)(ResourceNames(I), result)) Then
          temp(CInt(result)) = Values(I)
        End If
      Next

      ' The culture becomes current even when no name matched.
      _CurrentCultureName = culture

      ' Save the current localized resource values
      _Resources = temp

      Return True

    End Function

    ''' <summary>
    ''' <para>Sets the current thread UI culture to <paramref name="Culture"/></para>
    ''' <para>Loads the localized resources from the value stored in <see cref="_LocalizationBase.LanguageResource">LocalizationBase.LanguageResource</see> for the specified <paramref name="Culture"/></para>
    ''' <para>Sets the received resources as the current resources values for the current thread UI culture</para>
    ''' </summary>
    ''' <param name="Culture">The culture ti load</param>
    Private Sub SetCurrentCultureName(Culture As String) Implements Localization.ILocalizationResource.SetCurrentCultureName

      ' Get the language resources
      If (_LocalizationBase IsNot Nothing) Then
        Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName())
        If (Section IsNot Nothing) Then
          ' Merges the section's values over the built-in texts of Culture; when the merge yields
          ' Nothing the built-in texts are used and the recorded culture name comes from
          ' GetLocalResources instead.
          _Resources = _LocalizationBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
          If (_Resources Is Nothing) Then
            _Resources = GetLocalResources(Culture, _CurrentCultureName)
          Else
            _CurrentCultureName = Culture
          End If
          Return
        End If
      End If

      ' If it is not loaded get local resources
      _Resources = GetLocalResources(Culture, _CurrentCultureName)

    End Sub

#End Region

#Region "Public Function"

    ''' <summary>
    ''' Blocks the caller until every domain thread ends; events found by the threads are raised on
    ''' those threads, not on the caller's.
    ''' </summary>
    Public Sub StartEnum()

      Dim Domains As String() = Nothing
      ' The domain list is gathered on the calling thread before any worker starts.
      FindDomains(Domains)
      Dim AllThreadDone As Boolean

      Dim Threads2 As New List(Of Thread)()
      For Each Domain As String In Domains
        ' One thread per domain, each running EnumServers with the domain name as its state.
        Dim newThread2 As New Thread(New ParameterizedThreadStart(AddressOf EnumServers))
        Threads2.Add(newThread2)
        newThread2.Priority = ThreadPriority.Highest
        newThread2.Start(Domain)
      Next

      ' Each pass stops at the first live thread it finds; the loop ends only on a pass that finds
      ' none alive.
      Do
        AllThreadDone = True
        For Each trd As Thread In Threads2
          If trd.IsAlive = True Then
            AllThreadDone = False
            Exit For
          End If
        Next
        ' Processes pending Windows Forms messages on each pass so a UI caller keeps painting; the
        ' loop has no sleep, so it polls continuously.
        System.Windows.Forms.Application.DoEvents()
      Loop While AllThreadDone = False

      RaiseEvent EnumReady(Me, New EventArgs())

    End Sub

    ''' <summary>
    ''' Runs on a worker thread with a separate NetWorkResource, so its lists and running guards
    ''' don't collide with other threads or with this instance; its events are re-raised from this
    ''' instance.
    ''' </summary>
    Private Sub EnumServers(ByVal state As Object)
      ' StartEnum always passes a domain string; a Nothing state ends the thread at once.
      If (state Is Nothing) Then Return
      Dim Domain As String = CStr(state)
      Dim Net As New NetWorkResource()
      Try
        AddHandler Net.ResourceFoundObject, AddressOf ForwardObject
        AddHandler Net.ResourceFound, AddressOf ForwardELement
        Dim ServerStringList As String() = Nothing
        ' FindServer returns names in "\\name" form, since the NetInfo.Server setter adds the
        ' prefix, and FindShare uses that form as the remote name.
        If (Net.FindServer(Domain, ServerStringList)) Then
          For Each Server As String In ServerStringList
            Net.FindShare(Server, Domain)
          Next
        End If
      Finally
        ' Removing the handlers in Finally detaches this instance from the temporary one even when
        ' enumeration throws.
        RemoveHandler Net.ResourceFoundObject, AddressOf ForwardObject
        RemoveHandler Net.ResourceFound, AddressOf ForwardELement
      End Try
    End Sub

    Private Sub ForwardObject(ByVal sender As Object, ByVal e As NETRESOURCE)
      RaiseEvent ResourceFoundObject(Me, e)
    End Sub

    Private Sub ForwardELement(ByVal sender As Object, ByVal element As NetItem)
      RaiseEvent ResourceFound(Me, element)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read by EnumerateEntries of this instance before opening and around each entry; once True,
    ''' running and new enumerations return Success at the next check. Instances made by EnumServers
    ''' have their own flag.
    ''' </summary>
    Public Property [Stop]() As Boolean
      Get
        Return _Stop
      End Get
      Set(ByVal value As Boolean)
        _Stop = value
      End Set
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Collects domain names while FindDomains runs; filled only through its AddDomainsToList
    ''' handler.
    ''' </summary>
    Private _DomainList As New List(Of String)()
    ''' <summary>
    ''' Returns all domains in the network
    ''' </summary>
    ''' <param name="Output">Returns the network domains</param>
    ''' <returns>True whether the operation was successful, false whether the operation failed</returns>
    Public Function FindDomains(ByRef Output As String()) As Boolean
      ' Static locals of an instance method are kept per instance, so this refuses a second
      ' FindDomains on the same object while one is running, returning False and leaving Output
      ' unchanged.
      Static m_FindDomainsRunning As Boolean = False
      Try
        If (m_FindDomainsRunning = True) Then
          Return False
        End If
        m_FindDomainsRunning = True
        _DomainList.Clear()
        ' Subscribing to this instance's own event routes every item found during the walk through
        ' AddDomainsToList; outside subscribers still receive the same items.
        AddHandler ResourceFound, AddressOf AddDomainsToList
        ' Root of the walk: the global network with an empty remote name.
        Dim SearchResult As New NETRESOURCE() With {.lpRemoteName = ""}
        SearchResult.dwType = ResourceType.Any
        SearchResult.dwDisplayType = ResourceDisplayType.Network
        SearchResult.dwUsage = ResourceUsage.SpecialContainer
        SearchResult.dwScope = ResourceScope.GlobalNet
        ' With recursive True, containers at this level aren't expanded; network entries with an
        ' empty remote name are searched by a nested call with recursive False, which does expand
        ' the containers beneath them.
        EnumerateEntries(SearchResult, ResourceScope.GlobalNet, ResourceType.Disk, ResourceUsage.ReallyAll, ResourceDisplayType.NdsContainer, New NetInfo, True)
        Output = _DomainList.ToArray()
        _DomainList.Clear()
        Return True
      Finally
        RemoveHandler ResourceFound, AddressOf AddDomainsToList
        m_FindDomainsRunning = False
      End Try
    End Function
    ''' <summary>
    ''' Every found item contributes its domain, whatever its type; empty names are skipped and
    ''' repeats kept once, so a domain and two of its servers add one name.
    ''' </summary>
    Private Sub AddDomainsToList(ByVal sender As Object, ByVal element As NetItem)
      If String.IsNullOrEmpty(element.Domain) Then Return
      If (Not _DomainList.Contains(element.Domain)) Then
        _DomainList.Add(element.Domain)
      End If
    End Sub

    Private _ServerList As New List(Of String)()
    ''' <summary>
    ''' Returns all servers in the specified domain
    ''' </summary>
    ''' <param name="Domain">The domain that will be used to get its servers</param>
    ''' <param name="Output">Returns the server in the domain</param>
    ''' <returns>True whether the operation was successful, false whether the operation failed</returns>
    Public Function FindServer(ByVal Domain As String, ByRef Output As String()) As Boolean
      ' Per-instance re-entry guard, as in FindDomains.
      Static m_FindServerRunning As Boolean = False
      Try
        If (m_FindServerRunning = True) Then
          Return False
        End If
        m_FindServerRunning = True
        _ServerList.Clear()
        ' Starts from the given domain as a container in the global network.
        Dim SearchResult As New NETRESOURCE() With {.dwDisplayType = ResourceDisplayType.Domain}
        SearchResult.dwType = ResourceType.Any
        SearchResult.dwScope = ResourceScope.GlobalNet
        SearchResult.dwUsage = ResourceUsage.Container
        SearchResult.lpRemoteName = Domain
        AddHandler ResourceFound, AddressOf AddServerToList
        ' With recursive True, container entries found directly under the domain are not expanded,
        ' and the NetInfo starts with the domain so every exported item carries it.
        EnumerateEntries(SearchResult, ResourceScope.GlobalNet, ResourceType.Any, ResourceUsage.Container, ResourceDisplayType.Domain, New NetInfo() With {.Domain = Domain}, True)
        Output = _ServerList.ToArray()
        _ServerList.Clear()
        Return True
      Finally
        RemoveHandler ResourceFound, AddressOf AddServerToList
        m_FindServerRunning = False
      End Try
    End Function
    ''' <summary>
    ''' No duplicate check: each item carrying a server adds it once more.
    ''' </summary>
    Private Sub AddServerToList(ByVal sender As Object, ByVal element As NetItem)
      If (Not String.IsNullOrEmpty(element.Server)) Then
        _ServerList.Add(element.Server)
      End If
    End Sub

    ''' <summary>
    ''' Returns the result of the walk; share items carry the Domain and Server given here, and
    ''' Server is the remote name, such as the "\\name" values FindServer produces.
    ''' </summary>
    Public Function FindShare(ByVal Server As String, Optional ByVal Domain As String = "") As ErrorCodes
      Dim SearchResult As New NETRESOURCE() With {.dwDisplayType = ResourceDisplayType.Share}
      SearchResult.dwType = ResourceType.Disk
      SearchResult.dwScope = ResourceScope.GlobalNet
      SearchResult.dwUsage = ResourceUsage.Connectable
      SearchResult.lpRemoteName = Server
      Dim res As ErrorCodes = EnumerateEntries(SearchResult, ResourceScope.GlobalNet, ResourceType.Disk, ResourceUsage.Connectable, ResourceDisplayType.Server, New NetInfo() With {.Domain = Domain, .Server = Server}, True)
      Return res
    End Function

    ''' <summary>
    ''' Combines the first IPv4 address of the local host with the first Win32_ComputerSystem row
    ''' from WMI; with no row the NetInfo is returned holding only the defaults.
    ''' </summary>
    Public Shared Function CurrentServerDATA() As NetInfo
      Dim IP As String = Nothing
      ' Only InterNetwork addresses are taken; when none exists IP stays Nothing and the IP setter
      ' ignores it.
      For Each ip_string As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList
        Select Case ip_string.AddressFamily
          Case Sockets.AddressFamily.InterNetwork
            IP = ip_string.ToString()
            Exit For
          Case Else
        End Select
      Next

      Dim Info As New NetInfo()
      Dim SEARCHING As New Management.ManagementObjectSearcher("SELECT * FROM Win32_ComputerSystem")
      Dim Result As Management.ManagementObjectCollection = SEARCHING.Get()
      For Each MO As Management.ManagementObject In Result
        ' Domain falls back to the Workgroup value when empty.
        Info.Domain = CStr(MO("Domain"))
        If String.IsNullOrEmpty(Info.Domain) Then
          Info.Domain = CStr(MO("Workgroup"))
        End If
        Info.Server = CStr(MO("DNSHostName"))
        Info.IP = IP
        Return Info
      Next
      Return Info
    End Function

    ''' <summary>
    ''' Tests access by listing the share's top-level folders over the UNC path
    ''' \\TargetServer\TargetShare; success fills Directories and returns True, and any exception
    ''' returns False.
    ''' </summary>
    Public Shared Function IsShareAccessable(ByVal TargetServer As String,
                                             ByVal TargetShare As String,
                                             Optional ByVal TargetUsername As String = "",
                                             Optional ByRef Directories As String() = Nothing,
                                             Optional status As ShareStatus = ShareStatus.Unknown,
                                             Optional timeout As Integer = 1000) As Boolean

      Try
        Directories = Directory.GetDirectories("\\" & TargetServer & "\" & TargetShare)
        status = ShareStatus.Ready
        Return True

      Catch ex As IOException
        Select Case ex.HResult
          Case -2147024843 ' The network path was not found
            status = ShareStatus.NotAvailable
          Case Else
            status = ShareStatus.IOError
        End Select
        Return False

      Catch ex As UnauthorizedAccessException
        status = ShareStatus.UnauthorizedAccess
        Return False

      Catch ex As Exception
        status = ShareStatus.UnknwonError
        Return False

      End Try

    End Function

#End Region

#Region "Base"
    ''' <summary>
    ''' Enumerates the share info.
    ''' </summary>
    ''' <param name="searchResult">The search result.</param>
    ''' <param name="searchScope">The search scope.</param>
    ''' <param name="searchtype">The searhc type.</param>
    ''' <param name="usage"></param>
    ''' <returns>Response status</returns>
    Private Function EnumerateEntries(ByVal searchResult As NETRESOURCE,
                                      ByVal searchScope As ResourceScope,
                                      ByVal searchtype As ResourceType,
                                      ByVal usage As ResourceUsage,
                                      ByVal display As ResourceDisplayType,
                                      ByVal netData As NetInfo,
                                      Optional ByVal recursive As Boolean = False) As ErrorCodes

      ' 64 KB buffer; with cEntries at 1 each WNetEnumResource call returns a single entry.
      Dim SIZE_OF_buff As UInteger = CUInt(65536)
      Dim pBuffer, networkHandle As IntPtr
      Dim pointer As IntPtr = IntPtr.Zero
      networkHandle = pointer

      ' A stop request returns Success before any handle or buffer is taken.
      If _Stop Then
        Return ErrorCodes.Success
      End If

      ' Works on a copy so the Domain, Server and Share set for entries below don't change the
      ' caller's NetInfo; Clone copies only those three fields.
      If netData Is Nothing Then
        netData = New NetInfo()
      Else
        netData = netData.Clone()
      End If

      Dim ReturnedData As ErrorCodes = ErrorCodes.Success

      Try
        ' The inner Try releases native resources; the outer Try swallows exceptions.
        Try
          pBuffer = Marshal.AllocHGlobal(CInt(SIZE_OF_buff))
          Dim cEntries As UInteger = 1
          ' searchResult is the parent container here; after this call the same object is reused
          ' to receive each child entry.
          Dim response As ErrorCodes = WNetOpenEnum(searchScope, searchtype, usage, searchResult, networkHandle)
          ReturnedData = response

          Select Case response
            Case ErrorCodes.Success
              'The enumeration handle takes the reference to the net list.
              Do
                If (_Stop = True) Then
                  ReturnedData = ErrorCodes.Success
                  Return ReturnedData
                End If
                response = WNetEnumResource(networkHandle, cEntries, pBuffer, SIZE_OF_buff)
                If (_Stop = True) Then
                  ReturnedData = ErrorCodes.Success
                  Return ReturnedData
                End If
                Select Case response
                  Case ErrorCodes.Success
                    'Create the data structure and sets it to the pointer to the unmanaged list.
                    Marshal.PtrToStructure(pBuffer, searchResult)
                    RaiseEvent ResourceFoundObject(Me, searchResult)

                    ' Domain, Server and Share entries set the matching part of netData before
                    ' exporting it, so later entries at the same level overwrite earlier values
                    ' and a nested call inherits the path set so far.
                    Select Case searchResult.dwDisplayType
                      Case ResourceDisplayType.Domain
                        netData.Domain = CStr(searchResult.lpRemoteName.Clone)
                        RaiseEvent ResourceFound(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, NetItemType.Domain))

                      Case ResourceDisplayType.Server
                        netData.Server = CStr(searchResult.lpRemoteName.Clone)
                        RaiseEvent ResourceFound(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, NetItemType.Server))

                      Case ResourceDisplayType.Share
                        netData.Share = CStr(searchResult.lpRemoteName.Clone)
                        RaiseEvent ResourceFound(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, NetItemType.Share))

                      Case ResourceDisplayType.Network
                        ' Only a network entry with an empty remote name is searched further, with
                        ' recursive False, and its result replaces ReturnedData; Continue Do skips
                        ' the container test below for every network entry.
                        If "".Equals(searchResult.lpRemoteName, StringComparison.Ordinal) Then
                          ReturnedData = EnumerateEntries(searchResult, searchScope, searchtype, usage, display, netData)
                        End If
                        Continue Do

                      ' File and Group entries raise only ResourceFoundObject.
                      Case ResourceDisplayType.File

                      Case ResourceDisplayType.Group

                    End Select

                    If (_Stop = True) Then
                      ReturnedData = ErrorCodes.Success
                      Return ReturnedData
                    End If

                    'If the resource can contain other resources (usage = 2),
                    'it is expanded when recursive is False
                    If (CInt(searchResult.dwUsage) And 2) = 2 Then
                      ' For a container entry, a nested walk runs only when this call has
                      ' recursive False, the default for nested calls, so nested walks keep
                      ' descending while the top-level calls from FindDomains, FindServer and
                      ' FindShare, which pass True, stay at one level.
                      If (recursive = False) Then
                        ReturnedData = EnumerateEntries(searchResult, searchScope, searchtype, usage, display, netData)
                      End If
                    End If
                  ' No-more-items leaves the Select, and the loop condition then ends the walk.
                  Case ErrorCodes.ErrorNoMoreItems
                    Exit Select

                  ' Any other result, such as ErrorMoreData, ends the loop without changing
                  ' ReturnedData, which keeps the open result or the last nested result.
                  Case Else
                    Exit Do
                End Select

              Loop While response <> ErrorCodes.ErrorNoMoreItems

            ' Open failures raise ResourceError with the parent's fields; CType keeps display
            ' types 0 to 3 as their NetItemType names and higher ones as bare numbers.
            Case ErrorCodes.ErrorInvalidAddress
              RaiseEvent ResourceError(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, CType(searchResult.dwDisplayType, NetItemType)), response)

            Case ErrorCodes.ErrorInvalidParameter
              RaiseEvent ResourceError(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, CType(searchResult.dwDisplayType, NetItemType)), response)

            Case ErrorCodes.ErrorExtendedError
              Dim sb1 As New StringBuilder(1024)
              Dim sb2 As New StringBuilder(1024)
              ' response is overwritten here by the provider's own code; only
              ' ErrorNoBrowserServersFound is reported, and other provider codes end the walk
              ' without an event.
              Dim pErr As ErrorCodes = WNetGetLastError(response, sb1, 1024, sb2, 1024)
              ' response = the optional error code
              ' sb1 = the error message
              ' sb2 = the name of the computer that reported the error

              Select Case pErr
                Case ErrorCodes.Success
                  Select Case response
                    Case ErrorCodes.ErrorNoBrowserServersFound
                      RaiseEvent ResourceError(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, CType(searchResult.dwDisplayType, NetItemType)), response)

                  End Select

                Case Else
                  ' Index 9 is ResourceIndex.ErrorExtendedError.
                  System.Windows.Forms.MessageBox.Show(_Resources(9),
                                                       "",
                                                       System.Windows.Forms.MessageBoxButtons.OK,
                                                       System.Windows.Forms.MessageBoxIcon.Information)

              End Select

            Case Else
              RaiseEvent ResourceError(Me, netData.Export(searchResult.lpProvider, searchResult.lpLocalName, searchResult.lpComment, CType(searchResult.dwDisplayType, NetItemType)), response)

          End Select

        Finally
          ' Runs on every return above too, closing the handle only when WNetOpenEnum set one and
          ' always freeing the buffer.
          If networkHandle <> IntPtr.Zero Then
            WNetCloseEnum(networkHandle)
          End If
          Marshal.FreeHGlobal(pBuffer)
        End Try
      Catch
      End Try
      ' Exceptions in the walk, including those thrown by event handlers, are swallowed by the
      ' empty Catch, and the last recorded code is returned.
      Return ReturnedData

    End Function

#End Region

#Region "Connection Functions"

    ''' <summary>
    ''' Crdnl is passed as the password and ShareName in the user-name position of
    ''' WNetAddConnection2; the remote name is the server alone, prefixed with "\\" when missing,
    ''' and the Interactive flag lets the system prompt for credentials.
    ''' </summary>
    Public Shared Function ConnectServer(ByVal TargetServerNETBIOSName As String,
                                         ByVal ShareName As String,
                                         ByVal Crdnl As String,
                                         Optional ByRef ErrorStatus As ErrorCodes = ErrorCodes.Success,
                                         Optional UseDefaultMessageBox As Boolean = True) As Boolean

      If (Not TargetServerNETBIOSName.StartsWith("\\")) Then
        TargetServerNETBIOSName = String.Concat("\\", TargetServerNETBIOSName)
      End If

      Dim newDirectoryInfo As New NETRESOURCE() With {
          .dwScope = ResourceScope.GlobalNet,
          .dwType = ResourceType.Disk,
          .dwDisplayType = ResourceDisplayType.Share,
          .lpRemoteName = TargetServerNETBIOSName
      }

      ' After a credential conflict (1219) the existing connection to the same name is cancelled
      ' and the add is tried again; it also retries when the cancel reports ErrorNotConnected.
      ' Each attempt waits 50 ms.
      Do
        ErrorStatus = WNetAddConnection2(newDirectoryInfo, Crdnl, ShareName, ConnectFlags.Interactive)
        System.Threading.Thread.Sleep(50)
        If (ErrorStatus = ErrorCodes.ErrorSessionCredentialConflict) Then
          If (DisConnectServer(TargetServerNETBIOSName, ErrorStatus)) Then
            Continue Do
          End If
          If (ErrorStatus = ErrorCodes.ErrorNotConnected) Then
            Continue Do
          End If
        End If
        Select Case ErrorStatus
          Case ErrorCodes.Success
            Return True
          Case Else
            If (UseDefaultMessageBox) Then
              ' Only seven codes show a message, each text picked by its ResourceIndex; any other
              ' failure returns False without one.
              Select Case ErrorStatus
                Case ErrorCodes.ErrorBadNetPath ' = 53
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorBadNetPath), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorInvalidAddress ' = 487
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorInvalidAddress), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorNetworkBusy ' = 54
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorNetworkBusy), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorNoNetwork ' = 1222
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorNoNetwork), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorAccessDenied ' = 5
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorAccessDenied), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorBadNetName ' = 67
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorBadNetName), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

                Case ErrorCodes.ErrorLogonFailure ' = 1326
                  MessageBox.Message.Show(_Resources(NetWorkResource.ResourceIndex.ErrorLogonFailure), "", MessageBox.eIcon.Exclamation, MessageBox.eButton.Ok, MessageBox.eButton.None, "")

              End Select
            End If
            Return False
        End Select

      Loop

    End Function

    ''' <summary>
    ''' Flags 0 leaves the user profile unchanged, and fForce True drops the connection even when
    ''' files are open on it.
    ''' </summary>
    Public Shared Function DisConnectServer(ByVal DomainOrServerName As String, Optional ByRef ErrorStatus As ErrorCodes = ErrorCodes.Success) As Boolean
      ErrorStatus = WNetCancelConnection2(DomainOrServerName, CType(0, ConnectFlags), True)
      Return (ErrorStatus = ErrorCodes.Success)
    End Function

#End Region

#Region "Classes"

    ''' <summary>
    ''' Mutable path of domain, server, share and IP that EnumerateEntries fills while walking;
    ''' equality and hashing use a cached hash plus a field comparison.
    ''' </summary>
    Public Class NetInfo

      Protected _Domain As String = Nothing
      Protected _Server As String = Nothing
      Protected _Share As String = Nothing
      Protected _IP As String = Nothing
      Protected _Comment As String = Nothing
      ''' <summary>
      ''' Cached by UpdateHashCode, which every setter except Comment calls; a NetInfo from the
      ''' empty constructor keeps 0 until a field is set.
      ''' </summary>
      Private _HashCode As Integer = 0

      Public Sub New()

      End Sub

      Public Sub New(Domain As String, Server As String, Share As String)
        _Domain = Domain
        _Server = Server
        _Share = Share
        UpdateHashCode()
      End Sub

      Public Property Domain() As String
        Get
          Return Me._Domain
        End Get
        Set(value As String)
          Me._Domain = value
          UpdateHashCode()
        End Set
      End Property

      Public Property Server() As String
        Get
          Return Me._Server
        End Get
        Set(value As String)
          ' Normalizes to exactly two leading backslashes, so "PC" and "\\\PC" both become "\\PC";
          ' Nothing is stored as is.
          If value Is Nothing Then
            _Server = value
          Else
            _Server = "\\" & value.TrimStart("\"c)
          End If
          UpdateHashCode()
        End Set
      End Property

      Public Property Share() As String
        Get
          Return Me._Share
        End Get
        Set(value As String)
          Me._Share = value
          UpdateHashCode()
        End Set
      End Property

      Public Property IP() As String
        Get
          Return Me._IP
        End Get
        Set(value As String)
          ' Nothing is ignored, keeping the old value; only four dot-separated integer parts are
          ' accepted, and anything else is ignored without error.
          Select Case value
            Case Nothing
              Return
            Case Else
              Dim Parts As String() = value.Split("."c)
              Select Case Parts.Length
                Case 4
                  For I As Integer = 0 To 3
                    Dim i2 As Integer
                    Dim r As Boolean = Integer.TryParse(Parts(I), i2)
                    If (Not r) Then
                      Return
                    End If
                  Next
                  Dim T4, T3, T2, T1 As Integer
                  T1 = CInt(Parts(0))
                  T2 = CInt(Parts(1))
                  T3 = CInt(Parts(2))
                  T4 = CInt(Parts(3))
                  Me._IP = "\\" &
                           T1.ToString() & "/" &
                           T2.ToString() & "/" &
                           T3.ToString() & "/" &
                           T4.ToString()
                  UpdateHashCode()
                Case Else
                  Return
              End Select
          End Select
        End Set
      End Property

      Public Property Comment() As String
        Get
          Return Me._Comment
        End Get
        Set(value As String)
          Me._Comment = value
        End Set
      End Property

      Protected Sub UpdateHashCode()
        ' Builds the hash text from Domain, IP, Server and Share with separators; Domain "WG",
        ' Server "\\PC", Share "Docs" and no IP give "WG""\\PC]Docs with one more quote in front.
        ' Comment is not part of it.
        Dim stringBuilder As New StringBuilder()
        stringBuilder.Append("""")
        Select Case _Domain
          Case Nothing
          Case Else
            stringBuilder.Append(_Domain)
        End Select
        stringBuilder.Append("""")
        Select Case _IP
          Case Nothing
          Case Else
            stringBuilder.Append(_IP)
        End Select
        stringBuilder.Append("""")
        Select Case _Server
          Case Nothing
          Case Else
            stringBuilder.Append(Me._Server)
        End Select
        stringBuilder.Append("]")
        Select Case _Share
          Case Nothing
          Case Else
            stringBuilder.Append(_Share)
        End Select
        Me._HashCode = stringBuilder.ToString.GetHashCode()
        stringBuilder.Clear()
        stringBuilder = Nothing
      End Sub

      ''' <summary>
      ''' Copies Domain, Server and Share only; IP and Comment are left unset, and the stored Server
      ''' form is kept because the constructor bypasses the setter.
      ''' </summary>
      Public Function Clone() As NetInfo
        Return New NetInfo(_Domain, _Server, _Share)
      End Function

      ''' <summary>
      ''' The NetItem takes the three path fields from this object and the rest from the arguments.
      ''' </summary>
      Public Function Export(Provider As String, LocalName As String, Comment As String, Type As NetItemType) As NetItem
        Return New NetItem(_Domain, _Server, _Share, Provider, LocalName, Comment, Type)
      End Function

      ''' <summary>
      ''' Returns "" while Domain is Nothing, even when other fields are set.
      ''' </summary>
      Public Overrides Function ToString() As String
        If Domain Is Nothing Then
          Return ""
        ElseIf Server Is Nothing Then
          Return Domain
        ElseIf Share Is Nothing Then
          Return Domain & ": " & Server
        Else
          Return Domain & ": " & Server & "\" & Share
        End If
      End Function

      Public Overrides Function GetHashCode() As Integer
        Return _HashCode
      End Function

      Public Overrides Function Equals(obj As Object) As Boolean
        Dim Cast As NetInfo = TryCast(obj, NetInfo)
        If Cast Is Nothing Then
          Return False
        End If
        ' Compares the cached hashes first; equal hashes then need Domain, Server, Share and IP to
        ' match too, using VB string comparison, in which Nothing equals "".
        Dim ObjIsSameAsI As Boolean = Cast.GetHashCode = _HashCode
        Select Case ObjIsSameAsI
          Case True
            Select Case _Domain = Cast.Domain
              Case True
                Select Case _Server = Cast.Server
                  Case True
                    Select Case _Share = Cast.Share
                      Case True
                        Select Case _IP = Cast.IP
                          Case True
                            Return True
                          Case Else
                        End Select
                      Case Else
                    End Select
                  Case Else
                End Select
              Case Else
            End Select
          Case False : Return False
          Case Else
        End Select
        Return False
      End Function

      ''' <summary>
      ''' Handles Nothing on either side with Is checks, which don't call this operator again, and
      ''' otherwise defers to Equals.
      ''' </summary>
      Public Shared Operator =(Value1 As NetInfo,
         Value2 As NetInfo) As Boolean
        If Value1 Is Nothing Then
          If Value2 Is Nothing Then
            Return True
          Else
            Return False
          End If
        Else
          If Value2 Is Nothing Then
            Return False
          Else
            Return Value1.Equals(Value2)
          End If
        End If
      End Operator

      ''' <summary>
      ''' Exact negation of the = operator.
      ''' </summary>
      Public Shared Operator <>(Value1 As NetInfo,
         Value2 As NetInfo) As Boolean
        If Value1 Is Nothing Then
          If Value2 Is Nothing Then
            Return False
          Else
            Return True
          End If
        Else
          If Value2 Is Nothing Then
            Return True
          Else
            Return Not Value1.Equals(Value2)
          End If
        End If
      End Operator

    End Class

    ''' <summary>
    ''' Read-only snapshot handed to ResourceFound and ResourceError handlers; Type tells which
    ''' level of the network the entry is.
    ''' </summary>
    Public Class NetItem

      Protected _Domain As String
      Protected _Server As String
      Protected _Share As String
      Protected _Provider As String
      Protected _LocalName As String
      Protected _Comment As String
      Protected _Type As NetItemType

      Public Sub New(Domain As String, Server As String, Share As String, Provider As String, LocalName As String, Comment As String, Type As NetItemType)
        _Domain = Domain
        _Server = Server
        _Share = Share
        _Provider = Provider
        _LocalName = LocalName
        _Comment = Comment
        _Type = Type
      End Sub

      Public ReadOnly Property Domain As String
        Get
          Return _Domain
        End Get
      End Property

      Public ReadOnly Property Server As String
        Get
          Return _Server
        End Get
      End Property

      Public ReadOnly Property Share As String
        Get
          Return _Share
        End Get
      End Property

      Public ReadOnly Property LocalName As String
        Get
          Return _LocalName
        End Get
      End Property

      Public ReadOnly Property Provider As String
        Get
          Return _Provider
        End Get
      End Property

      Public ReadOnly Property Comment As String
        Get
          Return _Comment
        End Get
      End Property

      Public ReadOnly Property Type As NetItemType
        Get
          Return _Type
        End Get
      End Property

    End Class

#End Region

  End Class

End Namespace
