' Loads and exports localized strings kept in INI-style resource files. A LanguageResourceBase
' holds one opened INI file. LoadResourceDataSection picks a section from it, falling back from
' the full culture name to its first two letters and then to the bare section name. The shared
' section helpers map parallel key and value arrays onto such a section. The export routines scan
' every loaded assembly for types whose interfaces match ILocalizationResource, read each type's
' private static SectionName field, and call its static GetStrings and GetKeys by reflection; the
' resulting pairs go into a new INI file, an in-memory INI object, or a .resources file.
Namespace RenraRia.Localization

    ''' -------------------------------------------------------------------------------------
    ''' Localization Base class
    ''' -------------------------------------------------------------------------------------
    <HideModuleName()>
    Public Module LocalizationBase

        ''' <summary>
        ''' Shared instance for the whole application; it starts with no file, so its load methods
        ''' return Nothing or False until File or LoadLocaleFromDir opens one.
        ''' </summary>
        Public LanguageResource As New LanguageResourceBase

        ''' <summary>
        ''' Prüfung beim Entwickeln: zu jedem Namen einer Sprachressource gibt es einen eingebauten Text.
        ''' </summary>
        Public Sub DoTestTranslation(ByVal Values As String(), ByVal Names As String())
            ' Debug.Assert runs only in Debug builds, so in a Release build a mismatch between the
            ' two arrays passes silently.
            System.Diagnostics.Debug.Assert(Values IsNot Nothing AndAlso Names IsNot Nothing AndAlso Values.Length = Names.Length,
                                            "Sprachressourcen und ihre Namen passen nicht zusammen")
        End Sub

    End Module

    Public Class LanguageResourceBase

        ''' <summary>
        ''' The opened resource file; it stays Nothing until File is given an existing path, and
        ''' every section method checks it before use.
        ''' </summary>
        Protected _INI As INI.FileBase

        Public Sub New()

        End Sub

        Public Property File() As String
            Get
                ' With no file opened, the property reports Nothing rather than an empty string.
                If Not _INI Is Nothing Then Return _INI.FileName
                Return Nothing
            End Get
            Set(ByVal value As String)
                ' A path that does not exist is ignored without an error and leaves any previously
                ' opened file in place; the file is opened with AppFunctions.INIKey.
                If IO.File.Exists(value) = True Then _INI = New INI.File(value, AppFunctions.INIKey)
            End Set
        End Property

        ''' <summary>
        ''' Culture fallback example: SectionName "Main" with CultureName "de-CH" tries
        ''' "Main/de-CH", then "Main/de", and finally "Main". An empty or whitespace culture goes
        ''' straight to "Main".
        ''' </summary>
        Public Function LoadResourceDataSection(ByVal CultureName As String, ByVal SectionName As String) As INI.Section
            If _INI Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(SectionName) = True Then Return Nothing

            Dim SecName As String

            If String.IsNullOrWhiteSpace(CultureName) = True Then
                SecName = SectionName
            Else
                SecName = SectionName & "/" & CultureName
                If _INI.SectionExists(SecName) = False Then
                    Try
                        ' Substring(0, 2) throws for a one-character culture name; the Catch then
                        ' falls back to the bare section name.
                        SecName = SectionName & "/" & CultureName.Substring(0, 2)
                        If _INI.SectionExists(SecName) = False Then
                            SecName = SectionName
                        End If
                    Catch
                        SecName = SectionName
                    End Try
                End If
            End If

            Return _INI.Item(SecName, False)
        End Function

        Public Function SaveResourceDataSection(ByVal CultureName As String, ByVal SectionName As String) As INI.Section
            If _INI Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(SectionName) = True Then Return Nothing

            Dim SecName As String

            If String.IsNullOrWhiteSpace(CultureName) = True Then
                SecName = SectionName
            Else
                ' Saving uses only the trimmed full culture name, with no two-letter fallback, so
                ' a save for "de-CH" always targets "Main/de-CH".
                SecName = SectionName & "/" & CultureName.Trim
            End If

            ' The section is created first so that the Item call below has a section to return.
            _INI.SectionAddIfNotExist(SecName, True)
            Return _INI.Item(SecName, True)
        End Function

        ''' <summary>
        ''' Returns one string per key, taken from Section.KeyExt with Values(R) passed alongside
        ''' the key. Values may be longer than Keys, and the extra entries are ignored. Any Nothing
        ''' argument, or fewer values than keys, returns Nothing.
        ''' </summary>
        Public Shared Function LoadLocalizationFromSection(ByVal Section As INI.Section, ByVal Keys As String(), ByVal Values As String()) As String()
            If Section Is Nothing Then Return Nothing
            If Keys Is Nothing Then Return Nothing
            If Values Is Nothing Then Return Nothing

            If Keys.Length > Values.Length Then Return Nothing

            ' The array is sized from Keys; an empty Keys array gives an upper bound of -1, an
            ' empty result, and a loop that never runs.
            Dim Resources(Keys.GetUpperBound(0)) As String

            For R As Integer = 0 To Keys.GetUpperBound(0)
                Resources(R) = Section.KeyExt(Keys(R), Values(R))
            Next

            Return Resources
        End Function

        Public Shared Function SaveLocalizationToSection(ByVal Section As INI.Section, ByVal Keys As String(), ByVal Values As String()) As Boolean
            If Section Is Nothing Then Return False
            If Keys Is Nothing Then Return False
            If Values Is Nothing Then Return False

            If Keys.Length > Values.Length Then Return False

            Try
                ' Clearing first leaves the section holding exactly the given keys. An exception
                ' part way through returns False, and the section may then be left partly written.
                Section.Clear()
                For R As Integer = 0 To Keys.GetUpperBound(0)
                    Section.KeyAdd(Keys(R), Values(R), "")
                Next
                Return True
            Catch
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Example: DirPath "Lang" with culture "fr-FR" looks for the folder Lang\fr-FR, else
        ''' Lang\fr, then for the file named after the product with the .wpres_ini extension inside
        ''' it. It returns True only when that file exists and a file is held afterwards.
        ''' </summary>
        Public Function LoadLocaleFromDir(ByVal DirPath As String, Optional ByVal CultureName As String = Nothing) As Boolean
            If String.IsNullOrEmpty(DirPath) = True Then Return False
            If IO.Directory.Exists(DirPath) = False Then Return False
            If String.IsNullOrEmpty(CultureName) = True Then CultureName = My.Application.Culture.Name

            ' When no culture is passed, the application's current culture name is used.
            If IO.Directory.Exists(IO.Path.Combine(DirPath, CultureName)) = False Then
                If IO.Directory.Exists(IO.Path.Combine(DirPath, CultureName.Substring(0, 2))) Then
                    CultureName = CultureName.Substring(0, 2)
                Else
                    Return False
                End If
            End If

            DirPath = IO.Path.Combine(DirPath, CultureName, My.Application.Info.ProductName & ".wpres_ini")

            If IO.File.Exists(DirPath) = True Then
                Me.File = DirPath
                ' Reports whether File actually produced an opened file.
                If _INI Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Split is set only when a Locale is given and its Count is at least 2. Without Split,
        ''' nothing is written: missing folders count as success, and an existing culture file is
        ''' deleted. With Split, the missing folders are created and the locale is saved with
        ''' SaveAs.
        ''' </summary>
        Public Shared Function SaveLocaleToDir(ByVal DirPath As String, ByVal CultureName As String, ByVal Locale As INI.FileBase) As Boolean
            If String.IsNullOrEmpty(DirPath) = True Then Return False

            Dim Split As Boolean = False

            '***** Determine if we have to split the resources into culture specific files.
            If Locale IsNot Nothing Then
                If Locale.Count >= 2 Then Split = True
            End If

            '***** Create locale directory.
            If IO.Directory.Exists(DirPath) = False Then
                ' There is nothing to write and no folder that could hold a file to delete, so the
                ' method reports success.
                If Split = False Then Return True
                Try
                    IO.Directory.CreateDirectory(DirPath)
                Catch
                    Return False
                End Try
            End If

            If String.IsNullOrEmpty(CultureName) = True Then CultureName = My.Application.Culture.Name

            '***** Create culture directory.
            If IO.Directory.Exists(IO.Path.Combine(DirPath, CultureName)) = False Then
                If Split = False Then Return True
                Try
                    IO.Directory.CreateDirectory(IO.Path.Combine(DirPath, CultureName))
                Catch
                    Return False
                End Try
            End If

            DirPath = IO.Path.Combine(DirPath, CultureName, My.Application.Info.ProductName & ".wpres_ini")

            If Split = False Then
                '***** No locale to save therefore we are removing the base locale file.
                Try
                    ' File.Delete does not throw when the file is absent, so this fails only on
                    ' errors such as access or an invalid path.
                    IO.File.Delete(DirPath)
                Catch ex As Exception
                    Return False
                End Try
                Return True
            Else
                Return Locale.SaveAs(DirPath)
            End If

        End Function

        ''' <summary>
        ''' After the dialog returns OK, any existing file is deleted, a fresh file is created, and
        ''' that file is reopened. The author is written into its first section, and then one
        ''' section per localization type is filled before the file is saved.
        ''' </summary>
        Public Sub SaveLocaleStrings(ByVal AuthorName As String)
            Using SFD As New System.Windows.Forms.SaveFileDialog
                With SFD
                    .Filter = "XXXX.wpres_ini(.wpres_ini)|*.wpres_ini|All Files (*.*)|*.*"
                    .DefaultExt = "wpres_ini"
                    Select Case .ShowDialog
                        Case System.Windows.Forms.DialogResult.OK
                            If IO.File.Exists(.FileName) = True Then IO.File.Delete(.FileName)

                            Dim WPResFile As New INI.FileBase

                            '***** Create the default resources file.
                            WPResFile.Create(.FileName)
                            WPResFile = Nothing

                            '***** Add the Author of this locale.
                            WPResFile = New INI.FileBase(.FileName)
                            WPResFile.Item(0).Key("Author") = AuthorName

                            '***** Get default strings for RenraRia Library.
                            For Each Asm As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
                                For Each T As Type In Asm.GetTypes
                                    ' MyTypeFilter matches interfaces by name and namespace rather
                                    ' than by type identity, so an interface with the same full
                                    ' name from another assembly also qualifies.
                                    If T.FindInterfaces(AddressOf MyTypeFilter, GetType(ILocalizationResource)).Length = 0 Then Continue For

                                    Dim SectionName As String
                                    Try
                                        '***** Get the Section name, usually the namespace of the interface.
                                        SectionName = CStr(T.GetField("SectionName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing))
                                    Catch
                                        '***** Don't have a ILocalization type.
                                        Continue For
                                    End Try

                                    ' GetAsmStrings and GetAsmKeys throw ApplicationException when
                                    ' a type lacks the method. The empty Catch for that exception
                                    ' and the Continue For for any other exception both move on to
                                    ' the next type.
                                    Try
                                        Dim Resources As String() = GetAsmStrings(AuthorName, T)
                                        Dim Keys As String() = GetAsmKeys(T)

                                        ' A type whose strings and keys differ in count is skipped
                                        ' so that keys and values cannot be paired wrongly.
                                        If Resources.Length <> Keys.Length Then Continue For

                                        WPResFile.SectionAddIfNotExist(SectionName, True)
                                        Dim Sec As INI.Section = WPResFile.Item(SectionName, True)
                                        For R As Integer = 0 To Keys.GetUpperBound(0)
                                            ' The values written here are those that GetStrings
                                            ' returned for the given author name.
                                            Sec.Key(Keys(R)) = Resources(R)
                                        Next
                                        Sec = Nothing
                                    Catch ex As ApplicationException
                                    Catch ex As Exception
                                        Continue For
                                    End Try
                                Next
                            Next

                            WPResFile.Save(False)
                            WPResFile = Nothing
                    End Select
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Builds the same data as SaveLocaleStrings but only in memory, with no dialog or file. A
        ''' type without the field is skipped explicitly through the FieldInfo check.
        ''' </summary>
        Public Function ReadLocaleStrings(ByVal AuthorName As String) As INI.FileBase
            '***** Create the main section and add the Author of this locale.
            Dim WPResFile As New INI.FileBase
            WPResFile.Item(0).Key("Author") = AuthorName

            '***** Get default strings for RenraRia Library.
            For Each Asm As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
                For Each T As Type In Asm.GetTypes
                    If T.FindInterfaces(AddressOf MyTypeFilter, GetType(ILocalizationResource)).Length = 0 Then Continue For

                    Dim SectionName As String
                    Dim FI As Reflection.FieldInfo
                    Try
                        FI = T.GetField("SectionName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
                        ' GetField returns Nothing when the private static field is absent, so
                        ' this check skips the type before GetValue is reached.
                        If FI Is Nothing Then Continue For

                        '***** Get the Section name, usually the namespace of the interface.
                        SectionName = CStr(FI.GetValue(Nothing))
                    Catch
                        '***** Don't have a ILocalization type.
                        Continue For
                    End Try

                    Try
                        Dim Resources As String() = GetAsmStrings(AuthorName, T)
                        Dim Keys As String() = GetAsmKeys(T)

                        If Resources.Length <> Keys.Length Then Continue For

                        WPResFile.SectionAddIfNotExist(SectionName, True)
                        Dim Sec As INI.Section = WPResFile.Item(SectionName, True)
                        For R As Integer = 0 To Keys.GetUpperBound(0)
                            Sec.Key(Keys(R)) = Resources(R)
                        Next
                        Sec = Nothing
                    Catch ex As ApplicationException
                    Catch ex As Exception
                        Continue For
                    End Try
                Next
            Next

            Return WPResFile
        End Function

        ''' <summary>
        ''' Invokes the first public method named GetStrings with a Nothing target, so it must be
        ''' static; it gets two arguments, the name passed in and Nothing.
        ''' </summary>
        Private Function GetAsmStrings(ByVal AppName As String, ByVal T As Type) As String()
            For Each MI As System.Reflection.MethodInfo In T.GetMethods
                If MI.Name.Equals("GetStrings") Then Return CType(MI.Invoke(Nothing, New Object() {AppName, Nothing}), String())
            Next

            ' Thrown when no such method exists; the callers catch it and skip the type.
            Throw New ApplicationException
        End Function

        Private Function GetAsmKeys(ByVal T As Type) As String()
            For Each MI As System.Reflection.MethodInfo In T.GetMethods
                ' GetKeys is invoked as a static method with no arguments.
                If MI.Name.Equals("GetKeys") Then Return CType(MI.Invoke(Nothing, Nothing), String())
            Next

            Throw New ApplicationException
        End Function

        ''' <summary>
        ''' Writes the same strings to a binary resources file through ResourceWriter. Each resource
        ''' name is the section name, a slash, and the key; for example, section "Main" with key
        ''' "Title" becomes "Main/Title". The author name is stored under "Author".
        ''' </summary>
        Public Sub SaveLocaleResources(ByVal AuthorName As String)
            Using SFD As New System.Windows.Forms.SaveFileDialog
                With SFD
                    .Filter = "XXXX.wpres_ini(.wpres_ini)|*.wpres|All Files (*.*)|*.*"
                    .DefaultExt = ""
                    Select Case .ShowDialog
                        Case System.Windows.Forms.DialogResult.OK
                            If IO.File.Exists(.FileName) = True Then IO.File.Delete(.FileName)

                            Using RW As New System.Resources.ResourceWriter(.FileName)
                                RW.AddResource("Author", AuthorName)

                                '***** Get default strings for RenraRia Library.
                                For Each Asm As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
                                    For Each T As Type In Asm.GetTypes
                                        If T.FindInterfaces(AddressOf MyTypeFilter, GetType(ILocalizationResource)).Length = 0 Then Continue For

                                        Dim SectionName As String
                                        Try
                                            '***** Get the Section name, usually the namespace of the interface.
                                            SectionName = CStr(T.GetField("SectionName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)) & "/"
                                        Catch
                                            '***** Don't have a ILocalization type.
                                            Continue For
                                        End Try

                                        Try
                                            Dim Resources As String() = GetAsmStrings(AuthorName, T)
                                            Dim Keys As String() = GetAsmKeys(T)

                                            If Resources.Length <> Keys.Length Then Continue For

                                            For R As Integer = 0 To Keys.GetUpperBound(0)
                                                RW.AddResource(SectionName & Keys(R), Resources(R))
                                            Next
                                        Catch ex As ApplicationException
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    Next
                                Next

                                ' Close writes the collected resources into the file.
                                RW.Close()
                            End Using
                    End Select
                End With
            End Using
        End Sub

#Region "Section Type Filters"
        '***** We want only the Types that implement the ILocalizationResource interface.
        Private Shared Function MyTypeFilter(ByVal m As Type, ByVal filterCriteria As Object) As Boolean
            ' Compares only the Name and Namespace of the interface being tested with those of the
            ' type passed as filterCriteria.
            If m.Name = CType(filterCriteria, Type).Name AndAlso
               m.Namespace = CType(filterCriteria, Type).Namespace Then
                Return True
            Else
                Return False
            End If
        End Function
#End Region
    End Class

End Namespace
