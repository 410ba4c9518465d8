' Reads and changes NTFS access rules as they apply to the current Windows user.
' SetFolderNTFSPermissions maps an NTFSInherit choice to inheritance and propagation flags and
' merges one access rule into a folder's ACL. AccessRights sorts the rules that name the current
' user or one of its groups into arrays of allowed and denied rights, and Join can turn such an
' array into one string. FileRightsReader gives a yes or no for read or write on one file by
' walking its rules until one decides. Every method is Shared and keeps no state between calls.
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace RenraRia.Security
''' <summary>
''' Permission functions.
''' </summary>
Public Class Permissions
    ''' <summary>
    ''' Sets the applications NTFS permissions for the specified folder.
    ''' </summary>
    ''' <param name="Folder">The root folder</param>
    ''' <param name="ID">The identity to set the permissions for. (Domain\User or Group)</param>
    ''' <param name="Inheritance">The ACE inheritance.</param>
    ''' <param name="FileSystemRights">The file system rights.</param>
    ''' <param name="AccessControlType">The access control type.</param>
    ''' <param name="Exception">If anything goes wrong, this will contain the error.</param>
    ''' <returns>Boolean success of the function.</returns>
    ''' <remarks>To remove a users access rule, remove access. Do not set to Deny.</remarks>
    Public Shared Function SetFolderNTFSPermissions(ByVal Folder As String, ByVal ID As String, ByVal Inheritance As NTFSInherit,
                                                    ByVal FileSystemRights As AccessControl.FileSystemRights, ByVal AccessControlType As AccessControl.AccessControlType,
                                                    Optional ByRef [Exception] As Exception = Nothing) As Boolean
        Try
            Dim di As New System.IO.DirectoryInfo(Folder)
            Dim ds As DirectorySecurity = di.GetAccessControl
            Dim user As System.Security.Principal.SecurityIdentifier = WindowsIdentity.GetCurrent.User
            Dim FileSystemAccessRule As FileSystemAccessRule
            ' CType(Nothing, ...) gives the zero value, None; if Inheritance matches no Case (an
            ' integer cast outside the enum), both flags stay None and the rule acts like
            ' ThisFolderOnly.
            Dim InheritanceFlags As AccessControl.InheritanceFlags = CType(Nothing, AccessControl.InheritanceFlags)
            Dim PropagationFlags As AccessControl.PropagationFlags = CType(Nothing, AccessControl.PropagationFlags)
            Select Case Inheritance
                ' Every choice without "ThisFolder" uses InheritOnly, so the ACE is passed to
                ' children but does not apply to the folder itself; the "ThisFolder" choices use
                ' None, so it applies here as well.
                Case NTFSInherit.FilesOnly
                    InheritanceFlags = InheritanceFlags.ObjectInherit
                    PropagationFlags = PropagationFlags.InheritOnly
                Case NTFSInherit.SubFoldersAndFiles
                    InheritanceFlags = AccessControl.InheritanceFlags.ContainerInherit Or AccessControl.InheritanceFlags.ObjectInherit
                    PropagationFlags = PropagationFlags.InheritOnly
                Case NTFSInherit.SubFoldersOnly
                    InheritanceFlags = AccessControl.InheritanceFlags.ContainerInherit
                    PropagationFlags = PropagationFlags.InheritOnly
                Case NTFSInherit.ThisFolderAndFiles
                    InheritanceFlags = AccessControl.InheritanceFlags.ObjectInherit
                    PropagationFlags = PropagationFlags.None
                Case NTFSInherit.ThisFolderAndSubFolders
                    InheritanceFlags = InheritanceFlags.ContainerInherit
                    PropagationFlags = PropagationFlags.None
                Case NTFSInherit.ThisFolderSubFoldersAndFiles
                    InheritanceFlags = InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit
                    PropagationFlags = PropagationFlags.None
                Case NTFSInherit.ThisFolderOnly
                    InheritanceFlags = InheritanceFlags.None
                    PropagationFlags = PropagationFlags.None
            End Select
            ' ID is a name string rather than a SID; a name that cannot be resolved, a missing
            ' folder or missing rights raise an exception that the Catch turns into False.
            FileSystemAccessRule = New FileSystemAccessRule(ID, FileSystemRights, InheritanceFlags, PropagationFlags, AccessControlType)
            ' Add merges the rights into an existing rule with the same identity, type and flags,
            ' or appends a new rule; the modified flag is passed a literal, so its result is not
            ' kept.
            ds.ModifyAccessRule(AccessControlModification.Add, FileSystemAccessRule, True)
            ' ModifyAccessRule only changed the in-memory copy; nothing reaches the disk until the
            ' security descriptor is written back here.
            di.SetAccessControl(ds)
            Return True
        Catch ex As Exception
            ' The caller gets the error through the optional ByRef argument, and the function
            ' returns False.
            [Exception] = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get a users access rights to a particular path.
    ''' </summary>
    ''' <param name="Path">The path to check</param>
    ''' <param name="AllowedRights">The allowed rights</param>
    ''' <param name="DeniedRights">The denied rights</param>
    ''' <returns>Success</returns>
    Public Shared Function AccessRights(ByVal Path As String, ByRef AllowedRights() As FileSystemRights, ByRef DeniedRights() As FileSystemRights) As Boolean
        Dim CurrentUser As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim rules As AuthorizationRuleCollection
        Dim groupMatch As Boolean
        Dim allowedAccessList As New Generic.List(Of FileSystemRights)
        Dim deniedTmp As FileSystemRights
        Dim deniedAccessList As New Generic.List(Of FileSystemRights)
        Try
            If System.IO.Directory.Exists(Path) Then
                ' Rules come back in canonical order, explicit rules first and then inherited
                ' ones, with identities as SIDs so they can be compared with the token's SIDs.
                rules = New System.IO.DirectoryInfo(Path).GetAccessControl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            ElseIf System.IO.File.Exists(Path) Then
                rules = New System.IO.FileInfo(Path).GetAccessControl.GetAccessRules(True, True, GetType(SecurityIdentifier))
            Else
                ' A path that is neither a folder nor a file returns False and leaves both ByRef
                ' arrays as they were.
                Return False
            End If
            'Loop all security permissions
            Dim FileSystemRights() As FileSystemRights = CType([Enum].GetValues(GetType(FileSystemRights)), FileSystemRights())
            For Each rule As FileSystemAccessRule In rules
                'Loop groups
                groupMatch = False
                Dim irg As IdentityReference = rule.IdentityReference
                Dim irc As IdentityReferenceCollection = CurrentUser.Groups
                ' A rule counts when it names the user's own SID or any group SID in the token;
                ' rules for anyone else are skipped.
                If CurrentUser.User.Equals(irg) Then
                    groupMatch = True
                Else
                    For Each g As IdentityReference In irc
                        If g.Equals(irg) Then
                            groupMatch = True
                            Exit For
                        End If
                    Next
                End If
                If Not groupMatch Then
                    Continue For
                End If
                ' Despite its name, deniedTmp holds the bits of the current rule that are still
                ' unexplained, for Allow rules as well as Deny rules.
                deniedTmp = rule.FileSystemRights
                If [Enum].Equals(AccessControl.AccessControlType.Deny, rule.AccessControlType) Then
                    For FSRI As Integer = 0 To FileSystemRights.GetUpperBound(0)
                        ' A value matches when it shares any bit with what remains, and then its
                        ' bits are cleared. For example, a mask of 3 first matches the value 1,
                        ' which leaves 2, and then matches the value 2, which leaves 0.
                        If CInt(deniedTmp) And CInt(FileSystemRights(FSRI)) Then
                            If Not deniedAccessList.Contains(FileSystemRights(FSRI)) Then
                                deniedAccessList.Add(FileSystemRights(FSRI))
                            End If
                            'Remove any denied right from the temp rights variable
                            deniedTmp = deniedTmp And Not FileSystemRights(FSRI)
                        End If
                    Next
                    ' Case Nothing compares against zero. Bits that no named value covered are
                    ' added as one raw FileSystemRights value.
                    Select Case deniedTmp
                        Case Nothing
                        Case Else
                            deniedAccessList.Add(deniedTmp)
                    End Select
                ElseIf [Enum].Equals(AccessControl.AccessControlType.Allow, rule.AccessControlType) Then
                    For FSRI As Integer = 0 To FileSystemRights.GetUpperBound(0)
                        If CInt(deniedTmp) And CInt(FileSystemRights(FSRI)) Then
                            If Not allowedAccessList.Contains(FileSystemRights(FSRI)) Then
                                allowedAccessList.Add(FileSystemRights(FSRI))
                            End If
                            'Remove any allowed right from the temp rights variable
                            deniedTmp = deniedTmp And Not FileSystemRights(FSRI)
                        End If
                    Next
                    Select Case deniedTmp
                        Case Nothing
                        Case Else
                            allowedAccessList.Add(deniedTmp)
                    End Select
                End If
            Next
            ' The lists are built across all matching rules, so one right can show up in both
            ' arrays when one rule allows it and another denies it.
            AllowedRights = allowedAccessList.ToArray()
            DeniedRights = deniedAccessList.ToArray()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Joins an Filessystemrights array in a particular manor. Used to check permissions.
    ''' </summary>
    ''' <param name="Seperator">Character(s) to seperate</param>
    ''' <param name="FileSystemRights">FileSystemArray</param>
    Public Shared Function Join(ByVal Seperator As String, ByVal FileSystemRights() As FileSystemRights) As String
        If FileSystemRights Is Nothing Then Return ""
        ' Comparing Length with Nothing is comparing it with zero, so an empty array gives "" just
        ' as a null array does.
        If FileSystemRights.Length = Nothing Then
            Return ""
        End If
        If Seperator Is Nothing Then
            ' A null separator becomes "!", but an empty string is kept as it is.
            Seperator = "!"
        End If
        Dim strAR(FileSystemRights.GetUpperBound(0)) As String
        For FSRI As Integer = 0 To strAR.GetUpperBound(0)
            ' Each element is written with its enum name, so {Read, Write} joined with "," gives
            ' "Read,Write". A raw leftover value prints as flag names or as a number.
            strAR(FSRI) = FileSystemRights(FSRI).ToString
        Next
        Dim tmp As String = String.Join(Seperator, strAR)
        Return tmp
    End Function

    ''' <summary>
    ''' Returns true if the current permission is either local administrator or full administrator.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>Should always be run as the elevate option.</remarks>
    Public Shared Function isWindowsAdministrator() As Boolean
        ' InitializeWithWindowsUser points My.User at the current Windows principal, so the role
        ' check below uses the process's own token.
        My.User.InitializeWithWindowsUser()
        If My.User.IsAuthenticated AndAlso
            (My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Inheritance Style
    ''' </summary>
    Enum NTFSInherit
        ''' <summary>
        ''' Members have no explicit values, so SubFoldersAndFiles is 0 and is also the value of an
        ''' uninitialised NTFSInherit.
        ''' </summary>
        SubFoldersAndFiles
        ThisFolderSubFoldersAndFiles
        ThisFolderAndSubFolders
        SubFoldersOnly
        ThisFolderAndFiles
        FilesOnly
        ThisFolderOnly
    End Enum
End Class

''' <summary>
''' File reader functions.
''' </summary>
Public Class FileRightsReader
    ''' <summary>
    ''' Check a file has read permissions.
    ''' </summary>
    ''' <param name="FilePath">File path</param>
    ''' <returns>Boolean</returns>
    Public Shared Function IsReadable(ByVal FilePath As String) As Boolean
        Dim WindowsIdentity As WindowsIdentity = WindowsIdentity.GetCurrent
        ' Only files are checked here; a folder path or a missing file returns False.
        If Not System.IO.File.Exists(FilePath) Then
            Return False
        End If
        Dim fif As New System.IO.FileInfo(FilePath)
        ' The first rule below that names the user or one of its groups and holds all of the Read
        ' bits decides. Because explicit rules come before inherited ones, an explicit rule
        ' overrides an inherited one.
        Dim rules As AuthorizationRuleCollection = fif.GetAccessControl.GetAccessRules(True, True, GetType(SecurityIdentifier))
        For FSR As Integer = 0 To rules.Count - 1
            Dim rule As FileSystemAccessRule = CType(rules.Item(FSR), FileSystemAccessRule)
            ' Rules naming the user's own SID or any group in the user's token are consulted.
            If WindowsIdentity.User.Equals(rule.IdentityReference) OrElse
                (WindowsIdentity.Groups IsNot Nothing AndAlso WindowsIdentity.Groups.Contains(rule.IdentityReference)) Then
                If [Enum].Equals(AccessControlType.Deny, rule.AccessControlType) Then
                    ' Every bit of the composite Read right must be present. A rule that grants
                    ' only ReadData does not decide, and the loop moves on to the next rule.
                    If (FileSystemRights.Read And rule.FileSystemRights) = FileSystemRights.Read Then
                        Return False
                    End If
                ElseIf [Enum].Equals(AccessControlType.Allow, rule.AccessControlType) Then
                    If (FileSystemRights.Read And rule.FileSystemRights) = FileSystemRights.Read Then
                        Return True
                    End If
                End If
            End If
        Next
        ' If no matching rule holds the full Read set, the answer is not readable.
        Return False
    End Function

    ''' <summary>
    ''' Check a file has write permissions.
    ''' </summary>
    ''' <param name="FilePath">File path</param>
    ''' <returns>Boolean</returns>
    Public Shared Function IsWriteable(ByVal FilePath As String) As Boolean
        Dim WindowsIdentity As WindowsIdentity = WindowsIdentity.GetCurrent
        If Not System.IO.File.Exists(FilePath) Then
            Return False
        End If
        Dim fif As New System.IO.FileInfo(FilePath)
        ' The read-only attribute is checked before the ACL; a read-only file is reported as not
        ' writeable even if its rules allow writing.
        If fif.IsReadOnly Then Return False
        Dim rules As AuthorizationRuleCollection = fif.GetAccessControl.GetAccessRules(True, True, GetType(SecurityIdentifier))
        For FSR As Integer = 0 To rules.Count - 1
            Dim rule As FileSystemAccessRule = CType(rules.Item(FSR), FileSystemAccessRule)
            If WindowsIdentity.User.Equals(rule.IdentityReference) OrElse
                (WindowsIdentity.Groups IsNot Nothing AndAlso WindowsIdentity.Groups.Contains(rule.IdentityReference)) Then
                ' The boxed Deny value is compared with the rule's type through Enum.Equals, which
                ' needs both the type and the value to match, just like the Allow test below.
                Dim dpd As [Enum] = CType(AccessControlType.Deny, [Enum])
                If dpd.Equals(CType(rule, FileSystemAccessRule).AccessControlType) Then
                    ' All Write bits must be present; the first qualifying rule for the user's SID
                    ' or one of the user's groups decides.
                    If (FileSystemRights.Write And rule.FileSystemRights) = FileSystemRights.Write Then
                        Return False
                    End If
                ElseIf [Enum].Equals(AccessControlType.Allow, rule.AccessControlType) Then
                    ' A rule that allows only some Write bits, such as WriteData alone, does not
                    ' decide, and the search goes on.
                    If (FileSystemRights.Write And rule.FileSystemRights) = FileSystemRights.Write Then
                        Return True
                    End If
                End If
            End If
        Next
        ' Reached when no rule for the user or its groups holds all of the Write bits.
        Return False
    End Function
End Class
End Namespace
