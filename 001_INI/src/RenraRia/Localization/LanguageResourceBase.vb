' Loads and saves localized strings kept in INI-style files, with one section per resource class
' and culture. The File property holds the open file. LoadLocaleFromDir finds a culture folder and
' sets File, after which LoadResourceDataSection picks a section and LoadLocalizationFromSection
' reads its values by key. SaveResourceDataSection and SaveLocalizationToSection write a section
' back, and SaveLocaleToDir stores or deletes a whole file. The export methods scan loaded
' assemblies by reflection for ILocalizationResource implementers and collect their strings into
' an INI file on disk, an in-memory file or a .resource file.
Imports INI
Imports System.Windows.Forms
Imports System.IO
Imports System.Resources
Imports System.Reflection

Namespace RenraRia.Localization
    ''' <summary>
    ''' _INI is the shared file that every non-shared method reads, and it stays Nothing until File
    ''' is given an existing path.
    ''' </summary>
    Public Class LanguageResourceBase
        Protected _INI As INI.FileBase

#Region "Properties"
        ''' <summary>
        ''' The setter only replaces _INI when the path exists, so a missing path keeps whatever
        ''' file was loaded before; the getter returns Nothing while no file is loaded.
        ''' </summary>
        Public Property File() As String
            Get
                If _INI IsNot Nothing Then
                    Return _INI.FileName
                Else
                    Return Nothing
                End If
            End Get
            Set(value As String)
                If System.IO.File.Exists(value) Then _INI = New INI.File(value, AppFunctions.INIKey)
            End Set
        End Property

#End Region

#Region "Methods"
        ''' <summary>
        ''' Picks the best section for a class and culture, falling back from the full culture name
        ''' to its first two letters and then to the bare class name. Example: class Main with
        ''' culture de-AT tries Main.de-AT, then Main.de, then Main. Returns Nothing when no file is
        ''' loaded or the class name is empty.
        ''' </summary>
        Public Function LoadResourceDataSection(Culturename As String, ResourceClassName As String) As INI.Section
            If _INI Is Nothing Then Return Nothing

            If String.IsNullOrEmpty(ResourceClassName) Then Return Nothing

            Dim SectionNme As String

            ' A blank culture goes straight to the culture-neutral section.
            If String.IsNullOrWhiteSpace(Culturename) Then
                SectionNme = ResourceClassName
            Else
                SectionNme = ResourceClassName & "." & Culturename
                If Not _INI.SectionExists(SectionNme) Then
                    Try
                        ' A culture name shorter than two characters makes Substring throw, and
                        ' the Catch then falls back to the bare class name.
                        SectionNme = ResourceClassName & "." & Culturename.Substring(0, 2)
                        If Not _INI.SectionExists(SectionNme) Then SectionNme = ResourceClassName
                    Catch : SectionNme = ResourceClassName
                    End Try
                End If
            End If

            ' The bare class-name fallback is passed on without an existence check, so the result
            ' for a missing section depends on Item.
            Return _INI.Item(SectionNme, False)
        End Function

        ''' <summary>
        ''' Unlike loading, saving targets exactly the trimmed culture name with no two-letter
        ''' fallback, and it creates the section first so that Item finds it.
        ''' </summary>
        Public Function SaveResourceDataSection(Culturename As String, ResourceClassName As String) As INI.Section
            If _INI Is Nothing Then Return Nothing

            If String.IsNullOrEmpty(ResourceClassName) Then Return Nothing

            Dim SectionNme As String

            If String.IsNullOrWhiteSpace(Culturename) Then
                SectionNme = ResourceClassName
            Else
                SectionNme = ResourceClassName & "." & Culturename.Trim
            End If

            _INI.SectionAddIfNotExist(SectionNme, True)

            Return _INI.Item(SectionNme, True)
        End Function

        ''' <summary>
        ''' Builds one string per entry of Enums, reading each key from the section and using the
        ''' Defaults entry at the same index as the fallback. Defaults may be longer than Enums but
        ''' not shorter, and extra defaults are ignored. An empty Enums yields an empty array,
        ''' because the upper bound -1 declares zero elements.
        ''' </summary>
        Public Shared Function LoadLocalizationFromSection(oSection As Section, Enums() As String, Defaults() As String) As String()
            If oSection Is Nothing OrElse Enums Is Nothing OrElse Defaults Is Nothing Then Return Nothing
            If Enums.Length > Defaults.Length Then Return Nothing

            Dim oResult(Enums.GetUpperBound(0)) As String

            For n As Integer = 0 To Enums.GetUpperBound(0)
                oResult(n) = oSection.KeyExt(Enums(n), Defaults(n))
            Next

            Return oResult
        End Function

        ''' <summary>
        ''' Replaces the section's contents with one key per entry of Enums, paired by index with
        ''' Values, and ignores any extra Values. Clear runs first, so keys not listed in Enums are
        ''' lost, and any exception from Clear or KeyAdd becomes False.
        ''' </summary>
        Public Shared Function SaveLocalizationToSection(oSection As Section, Enums() As String, Values() As String) As Boolean
            If oSection Is Nothing Then Return False
            If Enums Is Nothing OrElse Values Is Nothing Then Return False
            If Enums.Length > Values.Length Then Return False

            Try
                oSection.Clear()

                For n = 0 To Enums.GetUpperBound(0)
                    oSection.KeyAdd(Enums(n), Values(n), "")
                Next

                Return True
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Looks for BaseDir\&lt;culture&gt;\&lt;ProductName&gt;.resources.data, defaulting to the
        ''' application culture and falling back to a folder named by its first two letters.
        ''' Example: culture fr-CA with only a fr folder loads
        ''' BaseDir\fr\&lt;ProductName&gt;.resources.data. Returns False when no folder or file
        ''' matches.
        ''' </summary>
        Public Function LoadLocaleFromDir(BaseDir As String, Optional sCulture As String = Nothing) As Boolean
            If String.IsNullOrEmpty(BaseDir) Then Return False
            If Not Directory.Exists(BaseDir) Then Return False

            If String.IsNullOrEmpty(sCulture) Then sCulture = My.Application.Culture.Name
            If Not Directory.Exists(Path.Combine(BaseDir, sCulture)) Then
                If Directory.Exists(Path.Combine(BaseDir, sCulture.Substring(0, 2))) Then
                    sCulture = sCulture.Substring(0, 2)
                Else
                    Return False
                End If
            End If

            BaseDir = Path.Combine(BaseDir, sCulture, My.Application.Info.ProductName & ".resources.data")
            If System.IO.File.Exists(BaseDir) Then
                ' Assigning through File builds the INI object, and the check below reports
                ' whether one is held afterwards.
                Me.File = BaseDir
                Return _INI IsNot Nothing
            End If

            Return False
        End Function

        ''' <summary>
        ''' Writes oINI to the same folder layout that LoadLocaleFromDir reads, but without the
        ''' two-letter fallback. A missing oINI, or one whose Count is below 2, means the file is
        ''' deleted instead. In delete mode, missing folders mean there is nothing to delete and the
        ''' method returns True; in write mode they are created.
        ''' </summary>
        Public Shared Function SaveLocaleToDir(BaseDir As String, sCulture As String, oINI As FileBase) As Boolean
            If String.IsNullOrEmpty(BaseDir) Then Return False

            Dim bDelete As Boolean = False

            If oINI Is Nothing OrElse oINI.Count < 2 Then bDelete = True

            If Not Directory.Exists(BaseDir) Then
                If bDelete Then
                    Return True
                Else
                    Try
                        Directory.CreateDirectory(BaseDir)
                    Catch
                        Return False
                    End Try
                End If
            End If

            ' A blank culture defaults to the application culture, as it does when loading.
            If String.IsNullOrEmpty(sCulture) Then sCulture = My.Application.Culture.Name
            If Not Directory.Exists(Path.Combine(BaseDir, sCulture)) Then
                If bDelete Then
                    Return True
                Else
                    Try
                        Directory.CreateDirectory(Path.Combine(BaseDir, sCulture))
                    Catch
                        Return False
                    End Try
                End If
            End If

            BaseDir = Path.Combine(BaseDir, sCulture, My.Application.Info.ProductName & ".resources.data")

            If bDelete Then
                Try
                    ' File.Delete does not throw when the file is absent, so deleting a file that
                    ' is already missing still returns True.
                    System.IO.File.Delete(BaseDir)
                Catch ex As Exception
                    Return False
                End Try
                Return True
            Else
                Return oINI.SaveAs(BaseDir)
            End If
        End Function

        ''' <summary>
        ''' Lets the user pick a target file, then exports the strings of each discovered resource
        ''' class for Culture into that INI file. Any existing file is deleted, created again
        ''' through Create, then reopened through a new FileBase; the culture is written as a key in
        ''' section 0.
        ''' </summary>
        Public Sub SaveLocaleStrings(Culture As String)
            Using oDlgSave As New SaveFileDialog
                With oDlgSave
                    .Filter = "INI-Datei|*.ini"
                    .DefaultExt = "ini"

                    Select Case .ShowDialog
                        Case System.Windows.Forms.DialogResult.OK
                            If System.IO.File.Exists(.FileName) Then System.IO.File.Delete(.FileName)

                            Dim oINI As New FileBase
                            oINI.Create(.FileName)

                            oINI = Nothing

                            oINI = New FileBase(.FileName)
                            oINI(0)("Culture") = Culture

                            Dim CultureClass, Enums(), Values() As String

                            ' Every loaded assembly is scanned. A type counts when it implements
                            ' an interface whose name and namespace match ILocalizationResource,
                            ' so an identically named interface from another assembly also
                            ' matches.
                            For Each oAssembly As Assembly In My.Application.Info.LoadedAssemblies
                                For Each oType As Type In oAssembly.GetTypes()
                                    If oType.FindInterfaces(Function(typ As Type, filter As Object)
                                                                If typ.Name = DirectCast(filter, Type).Name AndAlso
                                                                    typ.Namespace = DirectCast(filter, Type).Namespace Then
                                                                    Return True
                                                                End If
                                                                Return False
                                                            End Function, GetType(ILocalizationResource)).Length = 0 Then Continue For

                                    Try
                                        ' The class name comes from a non-public shared field. For
                                        ' types without that field, GetField returns Nothing, the
                                        ' GetValue call throws, and the type is skipped.
                                        CultureClass = CType(oType.GetField("_ResourceClassName", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), String)
                                    Catch
                                        Continue For
                                    End Try

                                    ' A missing GetLocalResources or ResourceNames method raises
                                    ' ApplicationException, which the empty Catch swallows; either
                                    ' way the loop moves on to the next type.
                                    Try
                                        ' Enums here receives the localized strings and Values the
                                        ' resource names, which become the keys below; a type
                                        ' whose two arrays differ in length is skipped.
                                        Enums = GetResources(Culture, oType)
                                        Values = GetResourceIndicies(oType)

                                        If Enums.Length <> Values.Length Then Continue For

                                        oINI.SectionAddIfNotExist(CultureClass, True)
                                        With oINI.Item(CultureClass, True)
                                            For n As Integer = 0 To Values.GetUpperBound(0)
                                                .Key(Values(n)) = Enums(n)
                                            Next
                                        End With
                                    Catch ex As ApplicationException
                                    Catch ex As Exception
                                        Continue For
                                    End Try
                                Next
                            Next

                            oINI.Save(False)
                            oINI = Nothing
                    End Select
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Runs the same scan as SaveLocaleStrings, but builds the sections in a new in-memory
        ''' FileBase that is returned without being saved.
        ''' </summary>
        Public Function ReadLocaleStrings(Culture As String) As FileBase
            Dim oINI As New FileBase

            oINI(0)("Culture") = Culture

            Dim CultureClass, Enums(), Values() As String

            For Each oAssembly As Assembly In My.Application.Info.LoadedAssemblies
                For Each oType As Type In oAssembly.GetTypes()
                    If oType.FindInterfaces(Function(typ As Type, filter As Object)
                                                If typ.Name = DirectCast(filter, Type).Name AndAlso
                                                    typ.Namespace = DirectCast(filter, Type).Namespace Then
                                                    Return True
                                                End If
                                                Return False
                                            End Function, GetType(ILocalizationResource)).Length = 0 Then Continue For

                    Try
                        CultureClass = CType(oType.GetField("_ResourceClassName", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), String)
                    Catch
                        Continue For
                    End Try

                    Try
                        Enums = GetResources(Culture, oType)
                        Values = GetResourceIndicies(oType)

                        If Enums.Length <> Values.Length Then Continue For

                        oINI.SectionAddIfNotExist(CultureClass, True)
                        With oINI.Item(CultureClass, True)
                            For n As Integer = 0 To Values.GetUpperBound(0)
                                .Key(Values(n)) = Enums(n)
                            Next
                        End With
                    Catch ex As ApplicationException
                    Catch ex As Exception
                        Continue For
                    End Try
                Next
            Next

            Return oINI
        End Function

        ''' <summary>
        ''' Exports the same strings to a binary .resource file instead of INI sections. Each
        ''' resource is keyed ClassName.ResourceName, and Culture is stored under the key Culture.
        ''' </summary>
        Public Sub SaveLocaleResources(Culture As String)
            Using oDlgSave As New SaveFileDialog
                With oDlgSave
                    .Filter = "Resource-Datei|*.resource"
                    .DefaultExt = "resource"

                    Select Case .ShowDialog
                        Case System.Windows.Forms.DialogResult.OK
                            If System.IO.File.Exists(.FileName) Then System.IO.File.Delete(.FileName)

                            Dim oReader As New System.Resources.ResourceWriter(.FileName)
                            Using oReader

                                oReader.AddResource("Culture", Culture)

                                Dim CultureClass, Enums(), Values() As String

                                For Each oAssembly As Assembly In My.Application.Info.LoadedAssemblies
                                    For Each oType As Type In oAssembly.GetTypes()
                                        If oType.FindInterfaces(Function(typ As Type, filter As Object)
                                                                    If typ.Name = DirectCast(filter, Type).Name AndAlso
                                                                        typ.Namespace = DirectCast(filter, Type).Namespace Then
                                                                        Return True
                                                                    End If
                                                                    Return False
                                                                End Function, GetType(ILocalizationResource)).Length = 0 Then Continue For

                                        Try
                                            ' The trailing dot is appended here so that each key
                                            ' below reads ClassName.ResourceName.
                                            CultureClass = CType(oType.GetField("_ResourceClassName", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), String) & "."
                                        Catch
                                            Continue For
                                        End Try

                                        Try
                                            Enums = GetResources(Culture, oType)
                                            Values = GetResourceIndicies(oType)

                                            If Enums.Length <> Values.Length Then Continue For

                                            For n As Integer = 0 To Values.GetUpperBound(0)
                                                oReader.AddResource(CultureClass & Values(n), Enums(n))
                                            Next
                                        Catch ex As ApplicationException
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    Next
                                Next

                                ' Close writes the collected resources to the file, and the Using
                                ' block then disposes the writer.
                                oReader.Close()
                            End Using
                    End Select
                End With
            End Using
        End Sub

        ''' <summary>
        ''' Invokes the first public method named GetLocalResources with Culture and Nothing as
        ''' arguments and no target instance, so that method must be Shared. The Object result is
        ''' converted to a string array. Throws ApplicationException when no such method exists.
        ''' </summary>
        Private Function GetResources(Culture As String, oType As Type) As String()
            Dim oMethod As System.Reflection.MethodInfo

            For Each oMethod In oType.GetMethods()
                If Not oMethod.Name.Equals("GetLocalResources") Then Continue For

                Return oMethod.Invoke(Nothing, New Object() {Culture, Nothing})
            Next

            Throw New ApplicationException
        End Function

        ''' <summary>
        ''' Uses the same lookup for a parameterless Shared ResourceNames method, whose result
        ''' supplies the resource names used as keys.
        ''' </summary>
        Private Function GetResourceIndicies(oType As Type) As String()
            Dim oMethod As System.Reflection.MethodInfo

            For Each oMethod In oType.GetMethods()
                If Not oMethod.Name.Equals("ResourceNames") Then Continue For

                Return oMethod.Invoke(Nothing, Nothing)
            Next

            Throw New ApplicationException
        End Function
#End Region

    End Class
End Namespace
