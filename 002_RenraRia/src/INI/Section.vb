Imports System.Text.RegularExpressions

Namespace INI
''' <summary>
''' Cunk = a section inside a ini-file
''' </summary>
''' <remarks>
'''
''' </remarks>
<System.Diagnostics.DebuggerDisplay("INI.Section({Name}): Count = {Count}")> _
Public Class Section
    Implements ICloneable, IComparable, IComparable(Of Section), RenraRia.Localization.ILocalizationResource

#Region "Enumerations"
    Public Enum ResourceIndex
        ErrorKeyNotFound
        ErrorWrongFileType
        ErrorKeyIndexOutOfRange
        ErrorNoKeyArraysSupported
        ErrorWrongDataType
        Value
    End Enum
#End Region

#Region "Localization"
    Private Shared ReadOnly _ResourceClassName As String = ""

    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef LocalizedCultureName As String) As String()
        Dim FoundCultures As String = Left(CultureName, 2)

        Select Case FoundCultures
            Case "ru"
                LocalizedCultureName = "ru"
                Return New String() _
                         {"",
                          "",
                          "",
                          "",
                          "",
                          ""}
            Case Else
                LocalizedCultureName = ""
                Return New String() _
                         {"",
                          "",
                          "",
                          "",
                          "",
                          ""}
        End Select
    End Function

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    Private Shared _Resources As String() = GetLocalResources()
    Private Shared Function GetLocalResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim resName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim resSection As Section = _LocalizationBase.LoadResourceDataSection(resName, _ResourceClassName)
            If resSection IsNot Nothing Then
                _CurrentCultureName = resName
                Return _LocalizationBase.LoadLocalizationFromSection(resSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(resName, Nothing))
            End If
        End If
        Return GetLocalResources(resName, _CurrentCultureName)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Shared _CurrentCultureName As String

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"ru", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        End If
        If My.Application.Culture.Name.StartsWith("ru") Then
            Return "ru"
        End If
        Return ""
    End Function

    Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim localName As String = GetCurrentCultureName()
            Values = GetLocalResources(localName, Nothing)
        Else
            Values = DirectCast(_Resources.Clone(), String())
        End If
        Return True
    End Function

    Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceNames() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim localNames As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim local As ResourceIndex
        Dim resources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To ResourceNames.GetUpperBound(0)
            If [Enum].TryParse(ResourceNames(i), local) Then resources(local) = Values(i)
        Next

        _CurrentCultureName = CultureName
        _Resources = resources

        Return True
    End Function
#End Region

#Region "private Variablen"
    ''' <summary>
    ''' Internal name of the section
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private mv_sSection As String = ""
    ''' <summary>
    ''' Typ of the ini-file
    ''' </summary>
    ''' <remarks>
    ''' This variable should be moved in the parent-class
    ''' </remarks>
    Private mv_lType As IniType = IniType.Standard
    ''' <summary>
    ''' All keys of the section
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private _aKeys As New List(Of Key)
    ''' <summary>
    ''' Is section dirty ?
    ''' </summary>
    ''' <remarks>
    ''' Flag ist true, when one of the value in the section change
    ''' or the name of the section
    ''' or a key was added or deleted
    ''' </remarks>
    Private mv_bDirty As Boolean = False
    ''' <summary>
    ''' Position, at which the last key with the searchedname was found
    ''' </summary>
    ''' <remarks>
    ''' If a search was successfull the index of the key is store inside
    ''' this variable to speed up the next search
    ''' </remarks>
    Private mv_lSearchPos As Integer = 0
    ''' <summary>
    ''' All searchoptions storaged in an class
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private mv_Search As New KeyMatcher
#End Region

    Public Sub New()
        MyBase.New()
        [Error] = New ErrorContainer
    End Sub
    Public Sub New(ByVal ErrorObject As ErrorContainer, ByVal ParentFile As FileBase)
        [Error] = If(ErrorObject, New ErrorContainer)
        _Parent = ParentFile
        If _Parent Is Nothing Then
            With Me
                .bParent = False
            End With
        Else
            bParent = True
        End If
    End Sub
#Region "ICloneable"
    ''' <summary>
    ''' Returns a full deep copy of all keys within the current section
    ''' </summary>
    ''' <remarks>
    ''' The parent reference is set to "Nothing"
    ''' </remarks>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim clNew As New Section
        clNew.INIType = Me.mv_lType
        clNew.Name = mv_sSection
        For i As Integer = 0 To _aKeys.Count - 1
            clNew.AddKeyInternal(DirectCast(_aKeys(i).Clone, Key))
        Next
        clNew.IsChanged = True
        Return clNew
    End Function
#End Region
#Region "Parent handling"
    ''' <summary>
    ''' Indicates that the section is linked to a parent
    ''' </summary>
    ''' <remarks>
    ''' Will only be turned off, if the section is no longer linked to any parent
    ''' </remarks>
    Private bParent As Boolean
    ''' <summary>
    ''' Raises event and inform the parent
    ''' </summary>
    ''' <remarks>
    ''' Only if section is link to some kind of parent
    ''' </remarks>
    Protected Friend Sub OnSectionChanged(ByVal e As INIEventArgs)
        mv_bDirty = True
        If bParent Then _Parent.OnModified(e)
    End Sub
    Friend Sub RaiseAutoLoad(e As INIEventArgs)
        RaiseEvent AutoLoad(_Parent, e)
    End Sub
    ''' <summary>
    ''' Copies the parent into the private variable and changes the 
    ''' value of bParent
    ''' </summary>
    ''' <remarks>
    ''' Will not be called from the parent, parent itself calls the 
    ''' property Parent
    ''' </remarks>
    Friend Sub SetParentInternal(ByVal OldParent As FileBase)
        _Parent = OldParent
        If OldParent Is Nothing Then
            bParent = False
        Else
            bParent = True
        End If
    End Sub
    ''' <summary>
    ''' Parent FileBase class for the class
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private _Parent As FileBase = Nothing
    ''' <summary>
    ''' Link a new parent section to this section
    ''' </summary>
    ''' <value>FileBase object which links to the Inifile, which owns this section</value>
    Public Property Parent() As FileBase
        Get
            Return _Parent
        End Get
        Set(ByVal value As FileBase)
            _Parent = value
            If _Parent Is Nothing Then
                bParent = False
            Else
                bParent = True
                If Not _Parent.SectionExists(Me) Then _Parent.SectionImport(Me, Nothing)
            End If
        End Set
    End Property

#End Region
#Region "Comment properites"
    ''' <summary>
    ''' Returns the comment of a special key
    ''' </summary>
    ''' <param name="KeyName">Name of the requested key</param>
    ''' <value>New comment for the first key in the array</value>
    Default Public Property Comment(ByVal KeyName As String) As String
        Get
            Static KeyUsed As String = ""

            Select Case mv_lType
                Case IniType.Standard
                    Dim lArray() As Integer = KeyPos(KeyName)
                    If lArray.Length > 0 Then Return _aKeys(lArray(0)).Comment
                    [Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorKeyNotFound), KeyUsed, KeyName)
                    Return ""
                Case Else
                    [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType), KeyUsed, mv_lType)
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)
            Select Case mv_lType
                Case IniType.Standard
                    Dim lArray() As Integer = KeyPos(KeyName)
                    Select Case lArray.Length
                        Case > 0
                            _aKeys(lArray(0)).Comment = value
                            OnSectionChanged(New INIEventArgs(_aKeys(lArray(0)), INIEventArgs.EventAction.Modified))
                        Case Else
                            Dim kNew As New Key(KeyName, "", value)
                            _aKeys.Add(kNew)
                            OnSectionChanged(New INIEventArgs(kNew, INIEventArgs.EventAction.Add))
                    End Select
                Case Else
                    [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType), "", mv_lType)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Returns the comment of a special key
    ''' </summary>
    ''' <param name="Index">Index of the key, which comment is requested</param>
    ''' <value>New comment for a special key</value>
    ''' <remarks>
    ''' Only works for Standard files
    ''' </remarks>
    Default Public Property Comment(ByVal Index As Integer) As String
        Get
            Static KeyUsed As String = ""

            Select Case mv_lType
                Case IniType.Standard
                    Dim sa As String
                    Try
                        sa = _aKeys(Index).Comment
                    Catch
                        [Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), KeyUsed, Index.ToString)
                        Return ""
                    End Try
                    Return sa
                Case Else
                    [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType), KeyUsed, mv_lType)
                    Return ""
            End Select

        End Get
        Set(ByVal value As String)
            Static KeyUsed As String = ""

            Select Case mv_lType
                Case IniType.Standard
                    Try
                        _aKeys(Index).Comment = value
                    Catch
                        [Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), KeyUsed, Index.ToString)
                    End Try
                Case Else
                    [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType), KeyUsed, mv_lType)
            End Select

        End Set
    End Property
#End Region
#Region "INI-File properites"
    ''' <summary>
    ''' OBSOLETE - Will be removed in next version
    ''' </summary>
    ''' <remarks>
    ''' Will be moved to FileBase
    ''' </remarks>
    Public Function Count() As Integer
        If _aKeys IsNot Nothing Then
            Return _aKeys.Count
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns the number of keys in a section
    ''' </summary>
    ''' <remarks>
    ''' Count returns zero if no key exists, but the section only 
    ''' contains blank lines or comment lines. That's different to
    ''' this function
    ''' </remarks>
    Public Overridable Function RealEntryCount() As Integer
        If _aKeys IsNot Nothing Then
            Dim lResult As Integer = 0
            For i As Integer = 0 To _aKeys.Count - 1
                If Not _aKeys(i).IsEmpty Then lResult += 1
            Next
            Return lResult
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Removes all entries in this section
    ''' </summary>
    ''' <remarks>
    ''' Also raise an event, to inform the parent about the changes
    ''' </remarks>
    Public Sub Clear()
        Try
            For Each oKey As Key In _aKeys
                RemoveHandler oKey.Dirty, AddressOf KeyDirtyEvent
            Next
        Catch
        End Try

        _aKeys.Clear()
        mv_lSearchPos = 0
        OnSectionChanged(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
    End Sub
    ''' <summary>
    ''' Property for setting and reading the type of the inifile
    ''' </summary>
    Public Property INIType() As IniType
        Get
            Return mv_lType
        End Get
        Set(ByVal value As IniType)
            Select Case value
                Case IniType.Standard, IniType.Windows, IniType.FixFoto
                    mv_lType = value
                Case Else
                    Me.Error.Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType), "", value.ToString)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Property to set or query the state of changes in the section
    ''' </summary>
    ''' <value>
    ''' Setting this property to true, signal the section, that changes were made.
    ''' Setting this property to false will reset the flag without
    ''' an event for the parent file.
    ''' </value>
    Public Property IsChanged() As Boolean
        Get
            Return mv_bDirty
        End Get
        Set(ByVal value As Boolean)
            If value Then
                OnSectionChanged(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
            Else
                mv_bDirty = False
            End If
        End Set
    End Property
#End Region
#Region "Value handling inside the section"
    ''' <summary>
    ''' Property to manually set or read a key
    ''' </summary>
    ''' <param name="KeyName">Name of the readed key</param>
    ''' <value>Set the first key with the name in KeyName to the new Key object</value>
    ''' <returns>Key object
    ''' </returns>
    ''' <remarks>
    ''' If more as one key are found, the first key is always selected
    ''' </remarks>
    Public Property Item(ByVal KeyName As String) As Key
        Get
            Dim nPos() As Integer = KeyPos(KeyName)
            If nPos.Length = 0 Then Return Nothing Else Return _aKeys.Item(nPos(0))
        End Get
        Set(ByVal value As Key)
            Dim nPos() As Integer = KeyPos(KeyName)
            value.Name = KeyName
            If nPos.Length = 0 Then
                KeyAdd(value)
            Else
                Try
                    RemoveHandler _aKeys(nPos(0)).Dirty, AddressOf KeyDirtyEvent
                Catch ex As Exception
                End Try
                _aKeys(nPos(0)) = value
                AddHandler value.Dirty, AddressOf KeyDirtyEvent
                OnSectionChanged(New INIEventArgs(value, INIEventArgs.EventAction.Modified))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Property to manually set or read a key
    ''' </summary>
    ''' <param name="Index">Index of the key</param>
    ''' <value>Set the key at the index Index to the new key object</value>
    ''' <returns>Key object
    ''' </returns>
    Public Property Item(ByVal Index As Integer) As Key
        Get
            Select Case Index
                Case < 0, >= _aKeys.Count
                    Return Nothing
                Case Else
                    Return _aKeys(Index)
            End Select
        End Get
        Set(ByVal value As Key)
            Select Case Index
                Case < 0, >= _aKeys.Count
                    Exit Property
                Case Else
                    Try
                        RemoveHandler _aKeys(Index).Dirty, AddressOf KeyDirtyEvent
                    Catch ex As Exception
                    End Try
                    _aKeys(Index) = value
                    AddHandler value.Dirty, AddressOf KeyDirtyEvent
                    OnSectionChanged(New INIEventArgs(value, INIEventArgs.EventAction.Add))
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Returns a sorted list (as per index) of keyobjects which belong to a certain key
    ''' </summary>
    ''' <param name="IncludeSubKeys">Optional boolean, if the return list should contain also all subkeys</param>
    ''' <param name="KeyName">Name of the structured key, which should be returned</param>
    ''' <value>Keyname of the structured Key, Keyob</value>
    ''' <returns>
    ''' return value of the property is an array of key objects, which are a part
    ''' of the structured key
    ''' </returns>
    Public Property KeyObjectStructuredData(ByVal KeyName As String, Optional ByVal IncludeSubKeys As Boolean = True) As Key()
        Get
            Dim lResult As New List(Of [Key])
            If String.IsNullOrEmpty(KeyName) Then Return lResult.ToArray()
            For Each oKey As [Key] In _aKeys
                If StrComp(oKey.Name, KeyName, CompareMethod.Text) = 0 Then
                    lResult.Add(oKey)
                ElseIf IncludeSubKeys AndAlso oKey.Name.StartsWith(KeyName & "/", StringComparison.OrdinalIgnoreCase) Then
                    lResult.Add(oKey)
                End If
            Next
            Return lResult.ToArray()
        End Get
        Set(value As Key())
            If String.IsNullOrEmpty(KeyName) Then Exit Property

            Dim kStruct As [Key]() = Me.KeyObjectStructuredData(KeyName, IncludeSubKeys)

            Dim lIndex As Integer = _aKeys.Count
            If kStruct.Length > 0 Then lIndex = _aKeys.IndexOf(kStruct(0))

            For Each oOld As [Key] In kStruct
                Try
                    RemoveHandler oOld.Dirty, AddressOf KeyDirtyEvent
                    _aKeys.Remove(oOld)
                    OnSectionChanged(New INIEventArgs(oOld, INIEventArgs.EventAction.Delete))
                Catch
                End Try
            Next
            For Each oNew As [Key] In value
                Select Case True
                    Case oNew Is Nothing
                        Continue For
                    Case String.IsNullOrEmpty(oNew.Name)
                        oNew.Name = KeyName
                    Case oNew.Name = KeyName
                    Case Not oNew.Name.Contains("/")
                        oNew.Name = KeyName
                    Case Not oNew.Name.StartsWith(KeyName & "/")
                        Dim nSplit() As String = oNew.Name.Split("/"c)
                        If Not nSplit(0).Equals(KeyName) Then nSplit(0) = KeyName
                        oNew.Name = String.Join("/", nSplit)
                        nSplit = Nothing
                End Select
                AddHandler oNew.Dirty, AddressOf KeyDirtyEvent
                _aKeys.Insert(lIndex, oNew)
                OnSectionChanged(New INIEventArgs(oNew, INIEventArgs.EventAction.Add))
                lIndex += 1
            Next
        End Set
    End Property
    ''' <summary>
    ''' This property try to connect a key or a key with multiple subkeys to a keyname and return or set the value
    ''' </summary>
    ''' <param name="KeyName">Name of the key, which should be read or stored</param>
    ''' <value>Value of the key / values of a subkey</value>
    ''' <exception cref="ErrorContainer">
    ''' ErrorCode: 
    ''' ERROR_WRONGDATATYPE = Wrong data type was assigned to the property
    ''' </exception>
    ''' <remarks>
    ''' In the case, that a multiple subkey only spend the value of the first subkey.
    ''' You can't use this variable to store a string array, this is not allowed
    ''' Valid datatypes for setting the property are: key, string and int
    ''' </remarks>
    Public Property Key(ByVal KeyName As String) As Object
        Get
            Dim lPos As Integer() = KeyPos(KeyName)
            Select Case lPos.Length
                Case 0
                    Return Nothing
                Case 1
                    Return _aKeys.Item(lPos(0))
            End Select

            Select Case mv_lType
                Case IniType.Standard, IniType.Windows
                    Return _aKeys.Item(lPos(0))
                Case IniType.FixFoto
                    Dim aKeys(lPos.GetUpperBound(0)) As Key
                    For i As Integer = 0 To lPos.GetUpperBound(0)
                        aKeys(i) = _aKeys.Item(lPos(i))
                    Next
                    Return aKeys
            End Select
            Return Nothing
        End Get
        Set(ByVal value As Object)
            Static KeyUsed As String = ""

            Dim n As Integer() = KeyPos(KeyName)
            Select Case n.Length
                Case 0
                    Select Case True
                        Case TypeOf value Is Key
                            KeyAdd(DirectCast(value, Key))
                        Case TypeOf value Is String
                            KeyAdd(KeyName, CStr(value), "")
                        Case TypeOf value Is String()
                            Select Case mv_lType
                                Case IniType.FixFoto
                                    KeyAdd(KeyName, DirectCast(value, String()))
                                Case Else
                                    Select Case DirectCast(value, String()).Length
                                        Case 1
                                            KeyAdd(KeyName, DirectCast(value, String()))
                                        Case Else
                                            [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType) & "!" & _Resources(ResourceIndex.ErrorNoKeyArraysSupported), KeyUsed, KeyName)
                                    End Select
                            End Select
                        Case TypeOf value Is Integer
                            KeyAdd(KeyName, CStr(value), "")
                        Case TypeOf value Is Boolean
                            KeyAdd(KeyName, CInt(value).ToString, "")
                        Case value Is Nothing
                            Exit Property
                        Case Else
                            [Error].Raise(-2147221500, _Resources(ResourceIndex.ErrorWrongDataType), "" & mv_sSection & "", _Resources(ResourceIndex.Value) & "=" & TypeName(value))
                    End Select

                Case Else
                    Select Case True
                        Case TypeOf value Is Key
                            DirectCast(value, Key).Name = KeyName
                            Try
                                RemoveHandler _aKeys(n(0)).Dirty, AddressOf KeyDirtyEvent
                            Catch
                            End Try
                            _aKeys(n(0)) = (DirectCast(value, Key))
                            AddHandler DirectCast(value, Key).Dirty, AddressOf KeyDirtyEvent
                            OnSectionChanged(New INIEventArgs(DirectCast(value, Key), INIEventArgs.EventAction.Modified))
                        Case TypeOf value Is String
                            _aKeys.Item(n(0))._Value = CStr(value)
                            OnSectionChanged(New INIEventArgs(_aKeys.Item(n(0)), INIEventArgs.EventAction.Modified))
                        Case TypeOf value Is String()
                            Select Case mv_lType
                                Case IniType.FixFoto
                                    KeyDelete(KeyName)
                                    KeyAdd(KeyName, DirectCast(value, String()))
                                Case Else
                                    Select Case DirectCast(value, String()).Length
                                        Case 1
                                            _aKeys.Item(n(0))._Value = DirectCast(value, String())(0)
                                            OnSectionChanged(New INIEventArgs(_aKeys.Item(n(0)), INIEventArgs.EventAction.Modified))
                                        Case Else
                                            [Error].Raise(-2147221501, _Resources(ResourceIndex.ErrorWrongFileType) & "!" & _Resources(ResourceIndex.ErrorNoKeyArraysSupported), KeyUsed, KeyName)
                                    End Select
                            End Select
                        Case TypeOf value Is Integer
                            _aKeys.Item(n(0))._Value = CStr(value)
                            OnSectionChanged(New INIEventArgs(_aKeys.Item(n(0)), INIEventArgs.EventAction.Modified))
                        Case TypeOf value Is Boolean
                            _aKeys.Item(n(0))._Value = CInt(value).ToString
                            OnSectionChanged(New INIEventArgs(_aKeys.Item(n(0)), INIEventArgs.EventAction.Modified))
                        Case value Is Nothing
                            KeyDelete(KeyName)
                    End Select
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Returns a key object of the Index-th key inside the section
    ''' </summary>
    ''' <param name="Index">Index of the key, which should be returned</param>
    ''' <value>Key object which should replace the key object at position Index</value>
    ''' <returns>Key object</returns>
    ''' <remarks></remarks>
    Public Property Key(ByVal Index As Integer) As Key
        Get
            Select Case Index
                Case < 0, >= _aKeys.Count
                    Return Nothing
                Case Else
                    Return _aKeys(Index)
            End Select
        End Get
        Set(ByVal value As Key)
            Select Case Index
                Case < 0, >= _aKeys.Count
                    Exit Property
                Case Else
                    Try
                        RemoveHandler _aKeys(Index).Dirty, AddressOf KeyDirtyEvent
                    Catch
                    End Try
                    _aKeys(Index) = value
                    AddHandler value.Dirty, AddressOf KeyDirtyEvent
                    OnSectionChanged(New INIEventArgs(value, INIEventArgs.EventAction.Modified))
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Removes a key or the first occurence of a effected array of keys
    ''' </summary>
    ''' <param name="KeyName">Name of the key</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyDelete(ByVal KeyName As String) As Boolean
        Dim lPos() As Integer = KeyPos(KeyName)
        If lPos.Length > 0 Then
            Dim kKeyObject As Key
            For i As Integer = lPos.GetUpperBound(0) To 0 Step -1
                kKeyObject = _aKeys(lPos(i))
                Try
                    RemoveHandler kKeyObject.Dirty, AddressOf KeyDirtyEvent
                Catch
                End Try
                _aKeys.RemoveAt(lPos(i))
                OnSectionChanged(New INIEventArgs(kKeyObject, INIEventArgs.EventAction.Delete))
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Removes many key/s or the first occurence of a effected array of keys
    ''' </summary>
    ''' <param name="KeyNames">Names of the keys which should be deleted</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeysDelete(ParamArray KeyNames As String()) As Boolean
        Dim lIndex As Integer
        Dim bResult As Boolean = False
        If KeyNames.Length = 0 Then Return False
        lIndex = 0
        While lIndex < _aKeys.Count
            Dim p As Integer = Array.FindIndex(KeyNames, Function(_key) _aKeys(lIndex).Name.Equals(_key, StringComparison.OrdinalIgnoreCase))
            If p > -1 Then
                Try
                    RemoveHandler _aKeys(lIndex).Dirty, AddressOf KeyDirtyEvent
                    OnSectionChanged(New INIEventArgs(_aKeys(lIndex), INIEventArgs.EventAction.Delete))
                Catch ex As Exception
                End Try
                _aKeys.RemoveAt(lIndex)
                bResult = True
            Else
                lIndex += 1
            End If
        End While
        _aKeys.TrimExcess()
        Return bResult
    End Function
    ''' <summary>
    ''' Removes many key/s or the first occurence of a effected array of keys
    ''' </summary>
    ''' <param name="Keys">Keys which should be deleted</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeysDelete(Keys As IEnumerable(Of [Key])) As Boolean
        Dim bRet As Boolean = False
        For Each oKey As [Key] In Keys
            Try
                RemoveHandler oKey.Dirty, AddressOf KeyDirtyEvent
                OnSectionChanged(New INIEventArgs(oKey, INIEventArgs.EventAction.Delete))
            Catch ex As Exception
            End Try
            _aKeys.Remove(oKey)
            bRet = True
        Next
        _aKeys.TrimExcess()
        Return bRet
    End Function
    ''' <summary>
    ''' Sort all keys inside the file
    ''' </summary>
    ''' <remarks>
    ''' First sorting methode
    ''' </remarks>
    Public Overridable Sub KeySort()
        Dim cmpSort As New KeyNameComparer
        _aKeys.Sort(cmpSort)
        OnSectionChanged(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
    End Sub
    ''' <summary>
    ''' Sort all keys inside the file
    ''' </summary>
    ''' <param name="lFirstKey">First index (inclusive) within the range to sort</param>
    ''' <param name="lLastKey">Last index (inclusive) within the range to sort</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Sub KeySort(ByVal lFirstKey As Integer, Optional ByVal lLastKey As Integer = -1)
        If _aKeys.Count = 0 Then Exit Sub
        If lFirstKey >= _aKeys.Count Then Exit Sub
        Select Case lFirstKey
            Case < 0
                lFirstKey = 0
        End Select
        Select Case lLastKey
            Case < 0, >= _aKeys.Count
                lLastKey = _aKeys.Count - 1
        End Select
        Dim lCount As Integer = lLastKey - lFirstKey + 1
        If lCount > 0 Then
            Dim cmpSort As New KeyNameComparer
            _aKeys.Sort(lFirstKey, lCount, cmpSort)
            OnSectionChanged(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
        End If
    End Sub
    ''' <summary>
    ''' Sort all keys inside the file
    ''' </summary>
    ''' <param name="lFirstKey">First index (inclusive) within the range to sort</param>
    ''' <param name="lLastKey">Last index (inclusive) within the range to sort</param>
    ''' <param name="oComparer">The default comparer object to use for sorting.</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Sub KeySort(ByVal lFirstKey As Integer, ByVal lLastKey As Integer, ByVal oComparer As Comparer(Of Key))
        If _aKeys.Count = 0 Then Exit Sub
        If lFirstKey >= _aKeys.Count Then Exit Sub
        Select Case lFirstKey
            Case < 0
                lFirstKey = 0
        End Select
        Select Case lLastKey
            Case < 0, >= _aKeys.Count
                lLastKey = _aKeys.Count - 1
        End Select
        Dim lCount As Integer = lLastKey - lFirstKey + 1
        If lCount > 0 Then
            _aKeys.Sort(lFirstKey, lCount, oComparer)
            OnSectionChanged(New INIEventArgs(INIEventArgs.EventCreator.Section, INIEventArgs.EventAction.Sort, Nothing))
        End If
    End Sub
    ''' <summary>
    ''' Deletes the key at the position lPosition
    ''' </summary>
    ''' <param name="lPosition">Line number from which the key should be deleted</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyDelete(ByVal lPosition As Integer) As Boolean
        If (lPosition < 0) Or (lPosition >= _aKeys.Count) Then Return False
        Dim kKeyObject As Key = _aKeys.Item(lPosition)
        Try
            RemoveHandler kKeyObject.Dirty, AddressOf KeyDirtyEvent
        Catch
        End Try
        _aKeys.RemoveAt(lPosition)
        OnSectionChanged(New INIEventArgs(kKeyObject, INIEventArgs.EventAction.Delete))
        Return True
    End Function
    ''' <summary>
    ''' Deletes the key at the position lPosition
    ''' </summary>
    ''' <param name="Key">Object which should be deleted</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyDelete(ByVal Key As Key) As Boolean
        If (_aKeys.Remove(Key)) Then
            Try
                RemoveHandler Key.Dirty, AddressOf KeyDirtyEvent
                Return True
            Catch
            Finally
                OnSectionChanged(New INIEventArgs(Key, INIEventArgs.EventAction.Delete))
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Check if the key is exists in section
    ''' </summary>
    ''' <param name="sKeyName"></param>
    ''' <returns>
    ''' Function returns false, if the key not exists or the parameter
    ''' is "Nothing"/"null" or an empty string
    ''' </returns>
    ''' <remarks>
    ''' If the key is exists, the function returns true.
    ''' If a key is not exists, the function returns false.
    ''' </remarks>
    Public Function KeyExists(ByVal sKeyName As String) As Boolean
        Dim nPos() As Integer = KeyPos(sKeyName)
        Select Case nPos.Length
            Case 0 : Return False
            Case Else : Return True
        End Select
    End Function
    ''' <summary>
    ''' Check if the key unterhalb Index is exists in section
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns>
    ''' Function returns false, if the key not exists or the parameter
    ''' is negativ
    ''' </returns>
    ''' <remarks>
    ''' If the key is exists, the function returns true.
    ''' If a key is not exists, the function returns false.
    ''' </remarks>
    Public Function KeyExists(ByVal Index As Integer) As Boolean
        Select Case True
            Case Index <= -1 : Return False
            Case Index >= _aKeys.Count : Return False
            Case Else : Return True
        End Select
    End Function
    ''' <summary>
    ''' Try to read a Key from the Iniobject
    ''' </summary>
    ''' <param name="sKeyName">Name of the searched key</param>
    ''' <param name="sDefault">Default value, if the key not exists</param>
    ''' <returns>
    ''' If the key is founded, the function return the value of this key in the first
    ''' subkey (if the key is the parent of more then one key).
    ''' If the key not exists, the function returns "sDefault"
    ''' </returns>
    ''' <remarks>
    ''' If more as one key are found, the first key is always selected
    ''' </remarks>
    Public Function KeyExt(ByVal sKeyName As String, Optional ByVal sDefault As String = "") As String
        If KeyExists(sKeyName) Then
            Dim oObject As Object = Key(sKeyName)
            Select Case True
                Case TypeOf oObject Is Key
                    Return DirectCast(oObject, Key)._Value
                Case TypeOf oObject Is Key()
                    Select Case DirectCast(oObject, Key()).Length
                        Case 1
                            Return DirectCast(oObject, Key())(0)._Value
                        Case Else
                            [Error].Raise(-2147221499, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "", sKeyName)
                            Return sDefault
                    End Select
                Case Else
                    Return sDefault
            End Select
        Else
            Return sDefault
        End If
    End Function
    ''' <summary>
    ''' Try to read a Key from the Iniobject
    ''' </summary>
    ''' <param name="sKeyName">Name of the searched key</param>
    ''' <param name="sDefault">Default value, if the key not exists</param>
    ''' <returns>
    ''' If the key is founded, the function return the value of this key in the first
    ''' subkey (if the key is the parent of more then one key).
    ''' If the key not exists, the function returns "sDefault"
    ''' </returns>
    ''' <remarks>
    ''' If more as one key are found, the first key is always selected
    ''' </remarks>
    Public Function KeyExt(ByVal sKeyName As String, ByVal sDefault As Integer) As Integer
        If KeyExists(sKeyName) Then
            Dim oObject As Object = Key(sKeyName)
            Select Case True
                Case TypeOf oObject Is Key
                    Dim lResult As Integer
                    If Integer.TryParse(DirectCast(oObject, Key)._Value, lResult) Then Return lResult
                Case TypeOf oObject Is Key()
                    Select Case DirectCast(oObject, Key()).Length
                        Case 1
                            Dim lResult As Integer
                            If Integer.TryParse(DirectCast(oObject, Key())(0)._Value, lResult) Then Return lResult
                        Case Else
                            [Error].Raise(-2147221499, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "", sKeyName)
                            Return sDefault
                    End Select
            End Select
        End If
        Return sDefault
    End Function
    ''' <summary>
    ''' Try to read a Key from the Iniobject
    ''' </summary>
    ''' <param name="sKeyName">Name of the searched key</param>
    ''' <param name="lDefault">Default value, if the key not exists</param>
    ''' <returns>
    ''' If the key is founded, the function return the value of this key in the first
    ''' subkey (if the key is the parent of more then one key).
    ''' If the key not exists, the function returns "sDefault"
    ''' </returns>
    ''' <remarks>
    ''' If more as one key are found, the first key is always selected
    ''' </remarks>
    Public Function KeyExt(ByVal sKeyName As String, ByVal lDefault As Boolean) As Boolean
        If KeyExists(sKeyName) Then
            Dim oObject As Object = Key(sKeyName)
            Select Case True
                Case TypeOf oObject Is Key
                    Dim lResult As Integer
                    If Integer.TryParse(DirectCast(oObject, Key)._Value, lResult) Then Return lResult <> 0
                Case TypeOf oObject Is Key()
                    Select Case DirectCast(oObject, Key()).Length
                        Case 1
                            Dim lResult As Integer
                            If Integer.TryParse(DirectCast(oObject, Key())(0)._Value, lResult) Then Return lResult <> 0
                        Case Else
                            [Error].Raise(-2147221499, _Resources(ResourceIndex.ErrorNoKeyArraysSupported), "", sKeyName)
                            Return lDefault
                    End Select
            End Select
        End If
        Return lDefault
    End Function
#End Region
    ''' <summary>
    ''' Adds a key object to the section without informing the parent
    ''' </summary>
    Friend Sub AddKeyInternal(ByVal KeyObject As Key)
        _aKeys.Add(KeyObject)
        AddHandler KeyObject.Dirty, AddressOf KeyDirtyEvent
    End Sub
    Private Sub KeyDirtyEvent(ByVal KeyObject As Key)
        OnSectionChanged(New INIEventArgs(KeyObject, INIEventArgs.EventAction.Modified))
    End Sub
    ''' <summary>
    ''' Adds a key object to the section
    ''' </summary>
    ''' <param name="KeyObject">Keyobject which should be added to the section</param>
    ''' <remarks>
    ''' The file type ensures, that the key is only added to a standard file and fixfoto files,
    ''' once or multiple time. Those is stronly discouraged for standard files, because
    ''' the result could not be specific, when reading this file back in into an ini
    ''' object
    ''' Rules:
    ''' Standard  : ÷ = Add only the key object once
    ''' Windows   : ÷ = Add only the key object once
    ''' Fixed Foto: > = Add as much keyobjects as values available
    ''' 2012-01-04: Enter only the key which does not exists yet
    ''' </remarks>
    Public Function KeyAdd(ByVal KeyObject As Key) As Boolean
        If KeyObject.Name.Length > 0 Then
            If KeyExists(KeyObject.Name) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If
        _aKeys.Add(KeyObject)
        AddHandler KeyObject.Dirty, AddressOf KeyDirtyEvent
        OnSectionChanged(New INIEventArgs(KeyObject, INIEventArgs.EventAction.Add))
        Return True
    End Function
    ''' <summary>
    ''' Adds a new Key to the existing structured keys
    ''' </summary>
    ''' <param name="KeyName">Name of the key</param>
    ''' <param name="KeyValue">Value of the key</param>
    ''' <param name="Comment">Inline comment of the key</param>
    ''' <remarks>
    ''' The file type ensures, that the key is only added to a standard file and fixfoto files,
    ''' once or multiple time. Those is stronly discouraged for standard files, because
    ''' the result could not be specific, when reading this file back in into an ini
    ''' object
    ''' Rules:
    ''' Standard  : ÷ = Add only the key object once
    ''' Windows   : ÷ = Add only the key object once
    ''' Fixed Foto: > = Add as much keyobjects as values available
    ''' 2012-01-04: Enter only the key which does not exists yet
    ''' </remarks>
    Public Function KeyAdd(ByVal KeyName As String, Optional ByVal KeyValue As String = "", Optional ByVal Comment As String = "") As Boolean
        If KeyName.Length > 0 Then
            If KeyExists(KeyName) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If
        Dim oObject As New [Key](KeyName, KeyValue, Comment)
        AddHandler oObject.Dirty, AddressOf KeyDirtyEvent
        _aKeys.Add(oObject)
        OnSectionChanged(New INIEventArgs(oObject, INIEventArgs.EventAction.Create))
        Return True
    End Function
    ''' <summary>
    ''' Adds new Keys to the existing keys
    ''' </summary>
    ''' <param name="KeyName">Name of the key</param>
    ''' <param name="KeyValues">Array of values for the key</param>
    ''' <remarks>
    ''' The file type ensures, that the key is only added to a standard file and fixfoto files,
    ''' once or multiple time. Those is stronly discouraged for standard files, because
    ''' the result could not be specific, when reading this file back in into an ini
    ''' object
    ''' Rules:
    ''' Standard  : ÷ = Add only the key object once
    ''' Windows   : ÷ = Add only the key object once
    ''' Fixed Foto: > = Add as much keyobjects as values available
    ''' 2012-01-04: Enter only the key which does not exists yet
    ''' </remarks>
    Public Function KeyAdd(ByVal KeyName As String, ByVal KeyValues() As String) As Boolean
        If KeyValues Is Nothing Then Return False

        If KeyName.Length > 0 Then
            If KeyExists(KeyName) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If

        Select Case mv_lType
            Case IniType.FixFoto
            Case Else
                If KeyValues.Length > 1 Then Return False
        End Select

        Dim bResult As Boolean = False
        Dim kObject As Key
        For lSearchPos As Integer = 0 To KeyValues.GetUpperBound(0)
            kObject = New [Key](KeyName, KeyValues(lSearchPos), "")
            _aKeys.Add(kObject)
            AddHandler kObject.Dirty, AddressOf KeyDirtyEvent
            OnSectionChanged(New INIEventArgs(kObject, INIEventArgs.EventAction.Create))
            bResult = True
        Next

        Return bResult
    End Function
    ''' <summary>
    ''' Insert a key on a certain position
    ''' </summary>
    ''' <param name="lIndex">Index before which the key should be included</param>
    ''' <param name="KeyObject">Key object which should be inserted</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyInsert(ByVal lIndex As Integer, ByVal KeyObject As Key) As Boolean
        If KeyObject.Name.Length > 0 Then
            If KeyExists(KeyObject.Name) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If

        Select Case lIndex
            Case -1
                lIndex = _aKeys.Count
        End Select
        If lIndex <= _aKeys.Count Then
            _aKeys.Insert(lIndex, KeyObject)
        Else
            Return False
        End If
        AddHandler KeyObject.Dirty, AddressOf KeyDirtyEvent
        OnSectionChanged(New INIEventArgs(KeyObject, INIEventArgs.EventAction.Add))

        Return True
    End Function
    ''' <summary>
    ''' Insert existing keys on a certain position
    ''' </summary>
    ''' <param name="lIndex">Index before which the keys should be inserted</param>
    ''' <param name="KeyName">Name of the key</param>
    ''' <param name="KeyValue">Value of the key</param>
    ''' <param name="Comment">Inline comment of the key</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyInsert(ByVal lIndex As Integer, ByVal KeyName As String, Optional ByVal KeyValue As String = "", Optional ByVal Comment As String = "") As Boolean
        If KeyName.Length > 0 Then
            If KeyExists(KeyName) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If

        Select Case lIndex
            Case -1
                lIndex = _aKeys.Count
        End Select
        Dim oObject As [Key]
        If lIndex <= _aKeys.Count Then
            oObject = New [Key](KeyName, KeyValue, Comment)
            AddHandler oObject.Dirty, AddressOf KeyDirtyEvent
            _aKeys.Insert(lIndex, oObject)
        Else
            Return False
        End If
        OnSectionChanged(New INIEventArgs(oObject, INIEventArgs.EventAction.Create))

        Return True
    End Function
    ''' <summary>
    ''' Insert existing keys on a certain position
    ''' </summary>
    ''' <param name="lIndex">Index before which the key should be included</param>
    ''' <param name="KeyName">Name of the key</param>
    ''' <param name="KeyValues">Values of the key (could be have a limit, depending on typ of the ini file)</param>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyInsert(ByVal lIndex As Integer, ByVal KeyName As String, ByVal KeyValues() As String) As Boolean
        If KeyValues Is Nothing Then Return False

        If KeyName.Length > 0 Then
            If KeyExists(KeyName) Then
                Select Case mv_lType
                    Case IniType.FixFoto
                    Case Else
                        Return False
                End Select
            End If
        End If

        Select Case mv_lType
            Case IniType.FixFoto
            Case Else
                If KeyValues.Length > 1 Then Return False
        End Select

        Select Case lIndex
            Case -1
                lIndex = _aKeys.Count
        End Select
        If lIndex > _aKeys.Count Then Return False

        Dim bResult As Boolean = False
        Dim kObject As [Key]
        For lSearchPos As Integer = 0 To KeyValues.GetUpperBound(0)
            kObject = New [Key](KeyName, KeyValues(lSearchPos), "")
            _aKeys.Insert(lIndex, kObject)
            AddHandler kObject.Dirty, AddressOf KeyDirtyEvent
            OnSectionChanged(New INIEventArgs(kObject, INIEventArgs.EventAction.Create))
            bResult = True
            lIndex += 1
        Next
        Return bResult
    End Function
    ''' <summary>
    ''' Try to find the first or the next key in the section
    ''' </summary>
    ''' <param name="KeyName">Name for which should be searched (in ESCape format)</param>
    ''' <returns>Positions of the key, or an empty array if not found</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyPos(ByVal KeyName As String) As Integer()
        Dim lSearchName As Integer = KeyName.ToLower().GetHashCode()
        If mv_lSearchPos > (_aKeys.Count - 1) Then mv_lSearchPos = 0

        Select Case mv_lType
            Case IniType.Standard, IniType.Windows
                For lSearchPos As Integer = mv_lSearchPos To _aKeys.Count - 1
                    If _aKeys(lSearchPos).GetHashCode = lSearchName AndAlso StrComp(KeyName, _aKeys(lSearchPos).Name, CompareMethod.Text) = 0 Then
                        mv_lSearchPos = lSearchPos
                        Return New Integer() {lSearchPos}
                    End If
                Next
                For lSearchPos As Integer = 0 To (mv_lSearchPos - 1)
                    If _aKeys(lSearchPos).GetHashCode = lSearchName AndAlso StrComp(KeyName, _aKeys(lSearchPos).Name, CompareMethod.Text) = 0 Then
                        mv_lSearchPos = lSearchPos
                        Return New Integer() {lSearchPos}
                    End If
                Next
                If Not KeyName.Contains("/") Then
                    mv_lSearchPos = 0
                End If
            Case IniType.FixFoto
                Dim CreateList As New List(Of Integer)
                For lSearchPos As Integer = 0 To (_aKeys.Count - 1)
                    If _aKeys(lSearchPos).GetHashCode = lSearchName AndAlso StrComp(KeyName, _aKeys(lSearchPos).Name, CompareMethod.Text) = 0 Then CreateList.Add(lSearchPos)
                Next
                Try
                    Return CreateList.ToArray
                Finally
                    CreateList.Clear()
                End Try
        End Select

        Return New Integer() {}
    End Function
    ''' <summary>
    ''' Returns index value of argument item
    ''' </summary>
    ''' <param name="Key">Value to get index of.</param>
    ''' <returns>Index of the value parameter if found; otherwise, -1.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function IndexOf(ByVal Key As Key) As Integer
        Return _aKeys.IndexOf(Key)
    End Function
    ''' <summary>
    ''' Copies the elements of the collection to a new array
    ''' </summary>
    ''' <returns>An array containing copies of the elements of the collection</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Keys() As [Key]()
        Return _aKeys.ToArray()
    End Function
    ''' <summary>
    ''' Move a key inside your own section before or after another key
    ''' </summary>
    ''' <param name="lPosition">Index of line-number, where the key should be placed to.
    ''' If this index is negative, the key is moved to the end of the section
    ''' </param>
    ''' <param name="KeyName">If this parameter is empty or Nothing, 
    ''' nothing is moved
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function KeyMove(ByVal lPosition As Integer, ByVal KeyName As String) As Boolean
        Dim bResult As Boolean = True
        If String.IsNullOrEmpty(KeyName) Then Return False

        Dim lIndex As Integer, oMove As [Key] = Me.Item(KeyName)
        If oMove Is Nothing Then Return False

        Select Case lPosition
            Case < 0
                lPosition = _aKeys.Count
            Case 0 To _aKeys.Count
            Case Else
                [Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorKeyIndexOutOfRange), "", lPosition.ToString & "." & KeyName)
                Return False
        End Select

        lIndex = _aKeys.IndexOf(oMove)

        If lIndex = lPosition Then Return True

        _aKeys.Remove(oMove)
        If lPosition > _aKeys.Count Then
            _aKeys.Add(oMove)
        Else
            _aKeys.Insert(lPosition, oMove)
        End If

        OnSectionChanged(New INIEventArgs(oMove, INIEventArgs.EventAction.Move))

        bResult = True

        Return bResult
    End Function
    ''' <summary>
    ''' Move a key inside your own section before or after another key
    ''' </summary>
    ''' <param name="lPosition">Index of line-number, where the key should be placed to.
    ''' If this index is negative, the key is moved to the end of the section
    ''' </param>
    ''' <param name="KeyObject">Keyobject, which should be moved.
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function KeyMove(ByVal lPosition As Integer, ByVal KeyObject As [Key]) As Boolean
        Static KeyUsed As String = ""

        Dim lIndex As Integer, oMove As [Key] = KeyObject
        If oMove Is Nothing Then Return False

        lIndex = _aKeys.IndexOf(oMove)
        If lIndex = -1 Then
            [Error].Raise(-2147221502, _Resources(ResourceIndex.ErrorKeyNotFound), KeyUsed, lPosition.ToString & "." & KeyObject.Name)
            Return False
        End If

        Select Case lPosition
            Case < 0
                lPosition = _aKeys.Count
            Case 0 To _aKeys.Count
            Case Else
                [Error].Raise(-2147221503, _Resources(ResourceIndex.ErrorKeyNotFound), KeyUsed, lPosition.ToString & "." & KeyObject.Name)
                Return False
        End Select

        If lIndex = lPosition Then Return True

        _aKeys.Remove(oMove)
        If lPosition > _aKeys.Count Then
            _aKeys.Add(oMove)
        Else
            _aKeys.Insert(lPosition, oMove)
        End If

        OnSectionChanged(New INIEventArgs(oMove, INIEventArgs.EventAction.Move))

        Return True
    End Function
    ''' <summary>
    ''' Returns a string array with all keynames
    ''' </summary>
    ''' <returns>String array, in which every element contains the keyname of the provided line</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function KeyNames() As String()
        Dim lHigh As Integer = _aKeys.Count - 1
        Dim sResult(lHigh) As String
        For i As Integer = 0 To lHigh
            sResult(i) = _aKeys.Item(i).Name
        Next
        Return sResult
    End Function
    ''' <summary>
    ''' Returns or sets the name of the section
    ''' </summary>
    Public Property Name() As String
        Get
            Return mv_sSection
        End Get
        Set(ByVal Value As String)
            mv_sSection = Value
            IsChanged = True
            If bParent Then _Parent.OnModified(New INIEventArgs(Me, INIEventArgs.EventAction.Modified))
        End Set
    End Property
    ''' <summary>
    ''' Property for internal fast value change
    ''' </summary>
    ''' <value>New name of the section</value>
    ''' <remarks>
    ''' This name is not controled and so you must be sure, that the result is a valid
    ''' section name. This function is used while importing sections from a file
    ''' </remarks>
    Protected Friend WriteOnly Property _Name() As String
        Set(ByVal Value As String)
            mv_sSection = Value
        End Set
    End Property

    Public Function KeyTrimStart(ParamArray KeyNames As String()) As Boolean
        Dim bResult As Boolean = False
        If KeyNames.Length = 0 Then ReDim KeyNames(0) : KeyNames(0) = ""
        While (_aKeys.Count > 0) AndAlso (Array.FindIndex(KeyNames, Function(sName) _aKeys(0).Name.Equals(sName, StringComparison.OrdinalIgnoreCase)) > -1)
            Try
                RemoveHandler _aKeys(0).Dirty, AddressOf KeyDirtyEvent
                OnSectionChanged(New INIEventArgs(_aKeys(0), INIEventArgs.EventAction.Delete))
            Catch ex As Exception
            End Try
            _aKeys.RemoveAt(0)
            bResult = True
        End While
        Return bResult
    End Function
    Public Function KeyTrimEnd(ParamArray KeyNames As String()) As Boolean
        Dim bResult As Boolean = False
        While (_aKeys.Count > 0) AndAlso (Array.FindIndex(KeyNames, Function(sName) _aKeys(_aKeys.Count - 1).Name.Equals(sName, StringComparison.OrdinalIgnoreCase)) > -1)
            Try
                RemoveHandler _aKeys(_aKeys.Count - 1).Dirty, AddressOf KeyDirtyEvent
                OnSectionChanged(New INIEventArgs(_aKeys(_aKeys.Count - 1), INIEventArgs.EventAction.Delete))
            Catch ex As Exception
            End Try
            _aKeys.RemoveAt(_aKeys.Count - 1)
            bResult = True
        End While
        Return bResult
    End Function
    ''' <summary>
    ''' Remove keys with the given names at the begin and end of the section
    ''' </summary>
    ''' <remarks>
    ''' Remove matching lines till the first other line and remove
    ''' all matching lines behind the last other line
    ''' </remarks>
    Public Function KeyTrim(ParamArray KeyNames As String()) As Boolean
        Return KeyTrimStart(KeyNames) Or KeyTrimEnd(KeyNames)
    End Function
    ''' <summary>
    ''' Remove large empty area between realentries
    ''' </summary>
    ''' <remarks>
    ''' If two or more empty lines are following each other, they were moved like this:
    ''' xxx
    ''' xxx 
    ''' xxx => 
    ''' xxx 
    ''' xxx 
    ''' xxx
    ''' </remarks>
    Public Sub TrimLargeEmptyAreas()
        Dim i As Integer = 0
        Dim bWasEmpty As Boolean = False
        While i < _aKeys.Count
            If _aKeys(i).IsEmpty Then
                If bWasEmpty Then
                    Try
                        RemoveHandler _aKeys(i).Dirty, AddressOf KeyDirtyEvent
                        OnSectionChanged(New INIEventArgs(_aKeys(i), INIEventArgs.EventAction.Delete))
                    Catch ex As Exception
                    End Try
                    _aKeys.RemoveAt(i)
                    Continue While
                Else
                    bWasEmpty = True
                End If
            Else
                bWasEmpty = False
            End If
            i += 1
        End While
    End Sub

    Public Function Values() As String()
        Dim lHigh As Integer = _aKeys.Count - 1
        Dim sResult(lHigh) As String
        For i As Integer = 0 To lHigh
            sResult(i) = _aKeys.Item(i)._Value
        Next
        Return sResult
    End Function
#Region "IComparable"
    Public Function CompareToObj(ByVal oSection As Object) As Integer Implements IComparable.CompareTo
        If (Me Is oSection) Then Return 0
        Dim s As Section = TryCast(oSection, Section)
        If s Is Nothing Then Return 1
        Return String.Compare(Me.mv_sSection, DirectCast(oSection, Section).Name, True)
    End Function
#End Region
#Region "IComparable(Of Section)"
    Public Function CompareTo(ByVal oSection As Section) As Integer Implements IComparable(Of Section).CompareTo
        If (Me Is oSection) Then Return 0
        If oSection Is Nothing Then Return 1
        Return String.Compare(Me.mv_sSection, oSection.Name, True)
    End Function
    Public Shared Function Compare(ByVal oSection1 As Section, ByVal oSection2 As Section) As Integer
        If oSection1 Is oSection2 Then Return 0
        If oSection2 Is Nothing Then Return 1
        If oSection1 Is Nothing Then Return -1
        Return String.Compare(oSection1.Name, oSection2.Name, True)
    End Function
#End Region
#Region "IComparer(Of Section)"
    ''' <summary>
    ''' Predicate for searching a section by its name
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SectionNameFilter
        Private _Search As String = Nothing
        Public Sub New(ByVal SearchTerm As String)
            MyBase.New()
            _Search = SearchTerm
        End Sub
        Public Function ByName(ByVal oSection As Section) As Boolean
            If oSection Is Nothing Then Return (oSection Is _Search)
            Return _Search.Equals(oSection.Name, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
#End Region
#Region "Error handling"
    Public Event AutoLoad(ByVal sender As Object, ByVal e As INIEventArgs)
    ''' <summary>
    ''' Class which is used to handle errors inside the class
    ''' </summary>
    ''' <remarks></remarks>
    Public [Error] As ErrorContainer
#End Region
#Region "Tag"
    ''' <summary>
    ''' You can use this variable for linking information to your section
    ''' </summary>
    ''' <remarks>
    ''' This variable should be moved to the parent FileBase
    ''' </remarks>
    Public Tag As Object
#End Region
#Region "Class search"
    ''' <summary>
    ''' Class for quick searches
    ''' </summary>
    ''' <remarks>
    ''' Also allow usage of regular expressions
    ''' </remarks>
    Private Class KeyMatcher
        ''' <summary>
        ''' Name to search
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' Contains a valid regular expression object
        ''' </summary>
        Public RegExp As Regex

        Public Sub New()
            MyBase.New()
            Name = ""
        End Sub
        Public Sub New(ByVal sName As String)
            MyBase.New()
            Name = sName
        End Sub
        Public Function TestKeyName(ByVal oKey As Key) As Boolean
            Return StrComp(Me.Name, oKey.Name, CompareMethod.Text) = 0
        End Function
        Public Function KeyFindNameSimple(ByVal oKey As Key) As Boolean
            Return InStr(oKey.Name, Me.Name, CompareMethod.Text) > 0
        End Function
        Public Function KeyStartWith(ByVal oKey As Key) As Boolean
            Return oKey.Name.StartsWith(Me.Name, StringComparison.CurrentCultureIgnoreCase)
        End Function
        Public Function KeyEndsWith(ByVal oKey As Key) As Boolean
            Return oKey.Name.EndsWith(Me.Name, StringComparison.CurrentCultureIgnoreCase)
        End Function
        Public Function KeyFindNameByExp(ByVal oKey As Key) As Boolean
            Return Me.RegExp.IsMatch(oKey.Name)
        End Function
    End Class
#End Region

End Class
End Namespace
