' Loads and saves localized strings through an INI file and exports every localization resource
' found in the loaded assemblies. The module exposes one shared LanguageResourceBase; its File
' property opens the INI file that the section methods use, and they return Nothing until a file
' is set. Loading picks the best section for a culture with fallback, while the Shared helpers map
' parallel key and value arrays onto a section. The two export methods ask for a target file, find
' ILocalizationResource types by reflection, and write each type's strings into a new INI file or
' a .resources file.
Imports System.Reflection
Imports System.Resources
Imports System.IO
Imports Microsoft.VisualBasic

Namespace RenraRia.Localization
<HideModuleName()> _
Module LocalizationBase
    ''' <summary>
    ''' HideModuleName lets callers write LanguageResource without the module name.
    ''' </summary>
    Public LanguageResource As New LanguageResourceBase


End Module
Public Class LanguageResourceBase

#Region "INI File"
    Protected _INI As INI.FileBase

    Public Property File As String
        Get
            ' Nothing until a file has been set successfully.
            If _INI Is Nothing Then Return Nothing
            Return _INI.FileName
        End Get
        Set(value As String)
            ' A path that does not exist is ignored and the previously opened file, if any, stays
            ' in use.
            If System.IO.File.Exists(value) Then
                _INI = New INI.FileBase(value)
            End If
        End Set
    End Property
#End Region

#Region "Load/Save INI Section"
    Function LoadResourceDataSection(cultureName As String, sectionName As String) As INI.Section
        If _INI Is Nothing Then Return Nothing

        If String.IsNullOrEmpty(sectionName) Then Return Nothing


        ' Empty or whitespace-only culture names skip the lookup and use the bare section.
        Select Case String.IsNullOrWhiteSpace(cultureName)
            Case False
                ' Tries the full culture first, then its two-letter prefix, then the bare section;
                ' for "Main" and "de-AT" that is Main+"de-AT", then Main+"de", then Main, each
                ' joined by the decoded string.
                Dim sectionPath As String = sectionName & StringDecoder.DecodeString("/") & cultureName

                If _INI.SectionExists(sectionPath) Then
                    '> language-block exists
                Else
                    Try
                        ' A culture name shorter than two characters makes Substring throw, which
                        ' the Catch turns into the bare section.
                        sectionPath = sectionName & StringDecoder.DecodeString("/") & cultureName.Substring(0, 2)
                        If _INI.SectionExists(sectionPath) Then
                            '> language-block exists
                        Else
                            '> cultureless-language-block does not exists, switch back to default
                            sectionPath = sectionName
                        End If
                    Catch
                        '> Cultureless string must have been with index out of bounds
                        sectionPath = sectionName
                    End Try
                End If

                Return _INI(sectionPath, True)
            Case Else
                '> Cultureless string is no string
                Return _INI(sectionName, True)
        End Select
    End Function
    Function SaveResourceDataSection(cultureName As String, sectionName As String) As INI.Section
        If _INI Is Nothing Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(sectionName) Then
            Return Nothing
        End If


        Dim sectionPath As String
        Select Case String.IsNullOrWhiteSpace(cultureName)
            Case False
                ' No fallback here: the section is named by the trimmed full culture and created
                ' if missing before it is fetched.
                sectionPath = sectionName & StringDecoder.DecodeString("/") & cultureName.Trim()
            Case Else
                '> Store in root-block (cultureless equals invariant!)
                sectionPath = sectionName
        End Select


        _INI.SectionAddIfNotExist(sectionPath, True)
        Return _INI(sectionPath, True)
    End Function

    Shared Function LoadLocalizationFromSection(section As INI.Section, keys As String(), defaultValues As String()) As String()
        If section Is Nothing Then Return Nothing

        If keys Is Nothing OrElse defaultValues Is Nothing Then Return Nothing

        ' defaultValues may be longer than keys and the extra defaults are ignored; a shorter
        ' array returns Nothing before any indexing.
        If keys.Length > defaultValues.Length Then Return Nothing


        ' An empty keys array gives GetUpperBound -1, so this declares an empty array and the loop
        ' does not run.
        Dim values(keys.GetUpperBound(0)) As String
        For i As Integer = 0 To keys.GetUpperBound(0) Step 1
            ' Each result keeps the position of its key, so the returned array lines up with keys.
            values(i) = section.KeyExt(keys(i), defaultValues(i))
        Next i

        Return values
    End Function
    Shared Function SaveLocalizationToSection(section As INI.Section, keys As String(), Values As String()) As Boolean
        If section Is Nothing Then Return False

        If keys Is Nothing OrElse Values Is Nothing Then Return False

        If keys.Length > Values.Length Then Return False

        '// Save it
        Try
            ' Clear runs before the first KeyAdd, so an exception during the adds returns False
            ' with the section already cleared and partly refilled.
            section.Clear()
            For i As Integer = 0 To keys.GetUpperBound(0) Step 1
                ' Keys are added in array order with empty comments; extra Values entries are
                ' ignored.
                section.KeyAdd(keys(i), Values(i), "")
            Next i

            Return True
        Catch
            Return False
        End Try
    End Function

    Sub SaveLocaleStrings(cultureName As String)
        Using dialog As New SaveFileDialog()
            With dialog
                .Filter = ""
                .DefaultExt = StringDecoder.DecodeString("jŬɨ")
                Select Case .ShowDialog()
                    Case System.Windows.Forms.DialogResult.OK
                        ' Any existing target is deleted so Create starts a new file, which is
                        ' closed and then reopened below for writing.
                        If System.IO.File.Exists(.FileName) Then System.IO.File.Delete(.FileName)

                        '// Create
                        Using iniFile As New INI.FileBase()
                            iniFile.Create(.FileName)
                        End Using

                        '// Write
                        Using iniFile As New INI.FileBase(.FileName)

                            '// Seperate version strings
                            iniFile(0).Key("") = cultureName

                            '// Collect all resources
                            For Each loadedAssembly As Assembly In App.AppServices.Application.Info.LoadedAssemblies
                                ' Every type of every loaded assembly is checked; matchInterface
                                ' compares by name and namespace, so only types listing an
                                ' interface with that full name pass.
                                For Each resourceType As Type In loadedAssembly.GetTypes()
                                    '> Skip class without interface ... sry
                                    If resourceType.FindInterfaces(AddressOf matchInterface, GetType(ILocalizationResource)).Length = 0 Then Continue For


                                    '> Need the Culture
                                    Dim culture As String = CStr(resourceType.GetField("Culture", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
                                    ' Culture comes from a private Shared field of each resource
                                    ' type and names the INI section its strings go to.
                                    Dim localeStrings As String()
                                    Dim resourceKeys As String()

                                    ' An ApplicationException means the type lacks
                                    ' GetLocalizationStrings or GetResourceKeys and the type is
                                    ' skipped; any other exception reaches Debugger.Break and the
                                    ' scan goes on with the next type.
                                    Try
                                        '> Get default culture and the same resource keys of default culture
                                        localeStrings = GetLocalizationStringsFirst(cultureName, resourceType)
                                        ' Strings and keys are paired by index, so both arrays
                                        ' must have the same length for the loop below.
                                        resourceKeys = GetResourceKeys(resourceType)
                                        If localeStrings.Length <> resourceKeys.Length Then
                                            Debugger.Break()
                                        End If

                                        '> Save Locale strings into resource data of all other languages
                                        iniFile.SectionAddIfNotExist(culture, True)
                                        ' Types that share one Culture value write into the same
                                        ' section.
                                        Dim ini_section As INI.Section = iniFile(culture, True)
                                        For j As Integer = 0 To resourceKeys.GetUpperBound(0) Step 1
                                            ini_section.Key(resourceKeys(j)) = localeStrings(j)
                                        Next j

                                        '> Clean up
                                        ini_section = Nothing

                                    Catch ex As ApplicationException
                                        '> No strings
                                    Catch ex As Exception
                                        Debugger.Break()
                                    End Try
                                Next resourceType

                            Next loadedAssembly


                            '// Save
                            iniFile.Save(False)
                        End Using

                End Select

            End With
        End Using
    End Sub
    Sub SaveLocaleResources(cultureName As String)
        Using dialog As New SaveFileDialog()
            With dialog
                .Filter = ""
                .DefaultExt = ".resources"
                Select Case .ShowDialog()
                    Case System.Windows.Forms.DialogResult.OK
                        ' Any existing file is deleted before ResourceWriter creates it.
                        If System.IO.File.Exists(.FileName) Then System.IO.File.Delete(.FileName)

                        '// Write
                        Using writer As New ResourceWriter(.FileName)

                            '// Seperate version strings
                            writer.AddResource("", cultureName)

                            '// Collect all resources
                            For Each loadedAssembly As Assembly In App.AppServices.Application.Info.LoadedAssemblies
                                ' Same type scan as SaveLocaleStrings, but the output is one flat
                                ' resource list instead of sections.
                                For Each resourceType As Type In loadedAssembly.GetTypes()
                                    '> Skip class without interface ... sry
                                    If resourceType.FindInterfaces(AddressOf matchInterface, GetType(ILocalizationResource)).Length = 0 Then Continue For


                                    '> Need the Culture  plus trailing slash for virtual data block
                                    Dim culture As String = CStr(resourceType.GetField("Culture", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)) & StringDecoder.DecodeString("/")
                                    Dim localeStrings As String()
                                    Dim resourceKeys As String()

                                    Try
                                        '> Get default culture and the same resource keys of default culture
                                        localeStrings = GetLocalizationStringsFirst(cultureName, resourceType)
                                        resourceKeys = GetResourceKeys(resourceType)
                                        If localeStrings.Length <> resourceKeys.Length Then
                                            Debugger.Break()
                                        End If


                                        '> Save Locale strings into resource data of all other languages
                                        For j As Integer = 0 To resourceKeys.GetUpperBound(0) Step 1
                                            ' ResourceWriter rejects a repeated name, so two types
                                            ' with the same Culture and key make AddResource
                                            ' throw, and the general Catch handles it.
                                            writer.AddResource(culture & resourceKeys(j), localeStrings(j))
                                        Next j

                                    Catch ex As ApplicationException
                                        '> No strings
                                    Catch ex As Exception
                                        Debugger.Break()
                                    End Try
                                Next resourceType

                            Next loadedAssembly


                            '// Clean up
                            writer.Close()
                        End Using

                End Select

            End With
        End Using
    End Sub

    ''' <summary>
    ''' Takes the first public method named GetLocalizationStrings that GetMethods returns and
    ''' invokes it with no target object, so it must be Shared, passing cultureName and Nothing; no
    ''' match throws ApplicationException, which the callers treat as no strings.
    ''' </summary>
    Private Function GetLocalizationStringsFirst(cultureName As String, resourceType As Type) As String()
        '// Get method
        For Each method As MethodInfo In resourceType.GetMethods()
            If method.Name.Equals("GetLocalizationStrings") Then
                Return DirectCast(method.Invoke(Nothing, {cultureName, Nothing}), String())
            End If
        Next method

        Throw New ApplicationException()
    End Function
    ''' <summary>
    ''' Same lookup for a Shared GetResourceKeys that takes no arguments.
    ''' </summary>
    Private Function GetResourceKeys(resourceType As Type) As String()
        '// Get method
        For Each method As MethodInfo In resourceType.GetMethods()
            If method.Name.Equals("GetResourceKeys") Then
                Return DirectCast(method.Invoke(Nothing, Nothing), String())
            End If
        Next method

        '> Fail
        Throw New ApplicationException()
    End Function

    ''' <summary>
    ''' TypeFilter for FindInterfaces: it matches on simple name and namespace, not type identity,
    ''' so an interface with the same full name from a different assembly also matches.
    ''' </summary>
    Private Shared Function matchInterface(candidate As Type, criteria As Object) As Boolean
        If candidate.Name = CType(criteria, Type).Name AndAlso candidate.Namespace = CType(criteria, Type).Namespace Then
            Return True
        End If

        Return False
    End Function
#End Region

End Class
End Namespace
