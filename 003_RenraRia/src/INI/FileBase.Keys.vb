Imports System.IO
Imports RenraRia.Localization
Imports RenraRia.Win32

Namespace INI
	Partial Public Class FileBase
		Implements ILocalizationResource

		Public Property INIType As Typ
			Get
				Return mv_lType
			End Get

			Set(value As Typ)
				Select Case value
					Case Typ.Standard
						mv_lType = value

						mv_aPlaceHolder = New String() {".<Data_Path>.", ".<FF_Path>.", "<", ">"}

					Case Typ.Windows, Typ.FixFoto
						mv_lType = value
						mv_aPlaceHolder = New String() {"<", ">"}

					Case Else
						Me.Error.Raise(vbObjectError + 3, _Resources(9) & "", "", value.ToString)

						Exit Property
				End Select

				For Each aSection In _aSections
					aSection.INIType = mv_lType

				Next aSection

			End Set

		End Property

		''' <summary>
		''' Determines if the 
		''' <see cref="T:INI.FileBase">file base</see>
		''' has unsaved changes
		''' </summary>
		''' <value><c>true</c> if <em>changes</em> were made
		''' and <c>false</c> if the <em>last save</em> is up to date</value>
		''' <returns>a <see cref="T:System.Boolean">Boolean</see></returns>
		Public Property IsChanged As Boolean
			Get

				Try

					If mv_bDirty Then Return True

					For Each aSection As Section In _aSections

						If aSection.IsChanged Then
							mv_bDirty = True

							Return True

						End If

					Next aSection

				Catch ex As Exception
					Return False

				End Try

				Return mv_bDirty

			End Get
			Set(ByVal bVal As Boolean)
				If bVal Then
					Call OnModified(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.Modified, Nothing))

				Else
					mv_bDirty = False

					For aSection As Integer = 0 To _aSections.Count - 1 Step 1
						_aSections(aSection).IsChanged = False

					Next aSection

				End If

			End Set

		End Property

		''' <summary>
		''' Reads a <seealso cref="Section"/> in the current <seealso cref="FileBase"/>
		''' </summary>
		''' <param name="sName">the <em>name</em> of a <seealso cref="Section"/>, which value you need</param>
		''' <param name="bRaiseError">if <b>True</b> an error is raised if the <seealso cref="Section"/> doesn't exists</param>
		''' <returns>
		''' <b>Nothing</b> if the <seealso cref="Section"/> doesn't exists<br /><br />
		''' or the name is <b>empty</b><br /><br />
		''' or the requested <seealso cref="Section"/>
		''' </returns>
		Default Public ReadOnly Property Item(sName As String, Optional bRaiseError As Boolean = True) As Section
			Get
				If String.IsNullOrEmpty(sName) Then Return Nothing

				Dim xFilter As New Section.SectionSearch(sName)
				Dim xSection As Section = _aSections.Find(AddressOf xFilter.ByName)

				If xSection Is Nothing And bRaiseError Then
					Me.Error.Raise(vbObjectError + 12, _Resources(10), "", sName)
					OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, sName))

				End If

				Return xSection

			End Get

		End Property

		''' <summary>
		''' Reads a <seealso cref="Section"/> in the current <seealso cref="FileBase"/>
		''' </summary>
		''' <param name="iSectionIndex">the <em>index</em> of a <seealso cref="Section"/>, which value you need</param>
		''' <returns>
		''' <b>Nothing</b> if the <seealso cref="Section"/> doesn't exists or the requested <seealso cref="Section"/>
		''' </returns>
		Default Public ReadOnly Property Item(iSectionIndex As Integer) As Section
			Get
				If iSectionIndex < 0 Or iSectionIndex >= _aSections.Count Then
					Me.Error.Raise(vbObjectError + 12, _Resources(10), "", iSectionIndex.ToString)
					OnSectionNotFound(New INIEventArgs(INIEventArgs.EventCreator.INIBase, INIEventArgs.EventAction.SearchSection, iSectionIndex.ToString))

					Return Nothing

				Else

					Return _aSections(iSectionIndex)

				End If

			End Get

		End Property


		''' <summary>
		''' Access to the value of a <see cref="Key" /> in the active <see cref="Section" />
		''' </summary>
		''' <returns>
		''' <b>Nothing</b> if no <see cref="Section" /> is active,
		''' otherwise the value of the requested <see cref="Key" />
		''' </returns>
		Public Property Key(sKeyName As String) As Object
			Get
				If _ActiveSection Is Nothing Then
					Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)
					Return Nothing

				Else
					Return _ActiveSection.Key(sKeyName)

				End If

			End Get

			Set(value As Object)
				If _ActiveSection Is Nothing Then
					Dim sValString As String

					If TypeOf value Is String() Then
						sValString = String.Join(Chr(ListSeparators.KeyValues), DirectCast(value, String()))

					ElseIf TypeOf value Is Object Then
						sValString = "" & TypeName(value)

					Else
						sValString = value.ToString

					End If

					Me.Error.Raise(vbObjectError + 7, _Resources(2), "",
								   sKeyName & "<" & sValString)

				Else
					_ActiveSection.Key(sKeyName) = value

				End If

			End Set

		End Property

		Public Property Key(iKeyIndex As Integer) As Key
			Get
				If _ActiveSection Is Nothing Then
					Me.Error.Raise(vbObjectError + 7, _Resources(2), "", iKeyIndex.ToString)
					Return Nothing

				Else
					Return _ActiveSection.Key(iKeyIndex)

				End If


			End Get

			Set(value As Key)
				If _ActiveSection Is Nothing Then
					Me.Error.Raise(vbObjectError + 7, _Resources(2), "", iKeyIndex.ToString & "<" & value.Name)

				Else
					_ActiveSection.Key(iKeyIndex) = value

				End If

			End Set

		End Property

		''' <summary>
		''' Entfernt einen Eintrag (Key)
		''' </summary>
		''' <param name="sKeyName">der Name des zu entfernenden Eintrages</param>
		''' <returns>
		''' False, wenn der Eintrag nicht entfernt werden konnte oder nicht existiert<br /><br />
		''' True, wenn der Eintrag entfernt wurde
		''' </returns>
		Public Function KeyDelete(ByVal sKeyName As String) As Boolean
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)
				Return False

			Else
				Return _ActiveSection.KeyDelete(sKeyName)

			End If

		End Function

		''' <summary>
		''' Entfernt einen Eintrag (Key)
		''' </summary>
		''' <param name="iKeyIndex">der Index des zu entfernenden Eintrages</param>
		''' <returns>
		''' False, wenn der Eintrag nicht entfernt werden konnte oder nicht existiert<br /><br />
		''' True, wenn der Eintrag entfernt wurde
		''' </returns>
		Public Function KeyDelete(ByVal iKeyIndex As Integer) As Boolean
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", iKeyIndex.ToString)
				Return False

			Else
				Return _ActiveSection.KeyDelete(iKeyIndex)

			End If

		End Function

		''' <overloads>
		''' Überprüft ob ein Eintrag existiert
		''' </overloads>
		''' <param name="sKeyName">der Name des zu überprüfenden Eintrages</param>
		''' <returns>
		''' True, wenn der Eintrag existiert<br /><br />
		''' False, wenn der Eintrag nicht existiert
		''' </returns>
		Public Function KeyExists(ByVal sKeyName As String) As Boolean
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)
				Return False

			Else
				Return _ActiveSection.KeyExists(sKeyName)

			End If

		End Function

		''' <overloads>
		''' Überprüft ob ein Eintrag existiert
		''' </overloads>
		''' <param name="iKeyIndex">der Index des zu überprüfenden Eintrages</param>
		''' <returns>
		''' True, wenn der Eintrag existiert<br /><br />
		''' False, wenn der Eintrag nicht existiert
		''' </returns>
		Public Function KeyExists(ByVal iKeyIndex As Integer) As Boolean
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", iKeyIndex.ToString)
				Return False

			Else
				Return _ActiveSection.KeyExists(iKeyIndex)

			End If

		End Function

		Public Function KeyExt(ByVal sKeyName As String, ByVal sDefault As String) As String

			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)

			Else
				Return _ActiveSection.KeyExt(sKeyName, sDefault)

			End If

			Return sDefault

		End Function

		Public Function KeyExt(ByVal sKeyName As String, ByVal iDefault As Integer) As Integer

			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)

			Else
				Return _ActiveSection.KeyExt(sKeyName, iDefault)

			End If

			Return iDefault

		End Function

		Public Function KeyExt(ByVal sKeyName As String, ByVal bDefault As Boolean) As Boolean

			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sKeyName)

			Else
				Return _ActiveSection.KeyExt(sKeyName, bDefault)

			End If

			Return bDefault

		End Function

		Public Function KeyFind(ByVal sStr As String, ByVal bMatch As Boolean) As Key()
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", sStr)
				Return Nothing

			Else
				Return _ActiveSection.KeyFind(sStr, bMatch)

			End If

		End Function

		''' <summary>
		''' Gets all Keys from the current section in the current file base
		''' </summary>
		''' <returns>returns an array of keys or Nothing if no section is active</returns>
		Public Function Keys() As Key()
			If _ActiveSection Is Nothing Then
				Me.Error.Raise(vbObjectError + 7, _Resources(2), "", "")

			Else
				Return _ActiveSection.Keys

			End If

			Return Nothing

		End Function

		Public Function NormPath(sPath As String) As String
			Dim sNewPath As String = sPath

			sPath = Normalize(sPath)

			If String.IsNullOrEmpty(sPath) Then
				Return Nothing

			End If

			If sPath.Contains("*") Then
				Me.Error.Raise(vbObjectError + 13, _Resources(11) & ": " & _Resources(12),
							   "", sNewPath & "(" & sPath & ")")

				Return ""

			End If

			If Not sPath.Contains(";") Then
				If sPath.StartsWith(CStr(IO.Path.DirectorySeparatorChar)) Then
					If sPath.Length > 1 Then
						sPath = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.CurrentDirectory).Name & sPath.Substring(1)

					Else
						sPath = My.Computer.FileSystem.GetDriveInfo(My.Computer.FileSystem.CurrentDirectory).Name

					End If

				Else
					Dim sCurPath As String = Path.GetDirectoryName(mv_sFile)

					If sCurPath.EndsWith(CStr(IO.Path.DirectorySeparatorChar)) Then
						sCurPath = sCurPath.TrimEnd("\"c)

					End If

					sPath = sCurPath & CStr(IO.Path.DirectorySeparatorChar) & sPath

				End If

			End If

			Return My.Computer.FileSystem.GetFileInfo(sPath).FullName

		End Function

		Public Function Normalize(sPath As String) As String
			Dim iStart, iEnd, iCount As Integer
			Dim sFolder, sSpecFolder, sNewPath As String

			Static s_NormError As String = ""

			'erst die Indicator-Strings in echte Pfade umwandeln

			For stack As Integer = 0 To mv_aPlaceHolder.GetUpperBound(0) Step 2
				Try
					sSpecFolder = FFPath()

					If Not String.IsNullOrEmpty(sSpecFolder) Then
						sPath = Replace(sPath, mv_aPlaceHolder(stack) & "FF" & mv_aPlaceHolder(stack + 1), sSpecFolder, 1, -1, CompareMethod.Text)
					End If

				Catch
				End Try

				Try
					sSpecFolder = FFDataPath()

					If Not String.IsNullOrEmpty(sSpecFolder) Then
						sPath = Replace(sPath, mv_aPlaceHolder(stack) & "FFData" & mv_aPlaceHolder(stack + 1), sSpecFolder, 1, -1, CompareMethod.Text)
					End If

				Catch
				End Try

				iCount = 0
				Do

					iStart = InStr(sPath, mv_aPlaceHolder(stack), CompareMethod.Binary)

					If iStart <= 0 Then
						Exit Do

					End If

					iEnd = InStr(iStart + 1, sPath, mv_aPlaceHolder(stack + 1), CompareMethod.Binary)

					If iEnd = 0 Then
						iEnd = Len(sPath) + 1
						sPath = sPath & mv_aPlaceHolder(stack + 1)

					End If

					sFolder = Mid(sPath, iStart + 1, iEnd - iStart - 1)

					sSpecFolder = GetSpecialFolderPath(sFolder)

					If Not String.IsNullOrEmpty(sSpecFolder) Then
						sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), sSpecFolder, 1, -1, CompareMethod.Text)

					Else

						Select Case LCase(sFolder)
							Case "", "windir"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.SystemDirectory, 1, -1, CompareMethod.Text)

								Exit Select

							Case "", "systemroot", ""
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

								Exit Select

							Case "windows4"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

								Exit Select

							Case "windows_data"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

								Exit Select

							Case "int_inst_path"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.ExpandEnvironmentVariables(""), 1, -1, CompareMethod.Text)

								Exit Select

							Case "fix_path"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), 1, -1, CompareMethod.Text)

								Exit Select

							Case "app_path"
								sNewPath = RegFF("", "", "")

								If sNewPath.Length = 0 Then
									Me.Error.Raise(vbObjectError + 14, _Resources(13) & "!" & _Resources(14),
												   s_NormError, sFolder)

								Else
									sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), sNewPath, 1, -1, CompareMethod.Text)

								End If

							Case "appdata_path"
								sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1),
												Environment.ExpandEnvironmentVariables("") & "\Software\Geek Software\FixWindows", 1, -1, CompareMethod.Text)

							Case "ini_file"
								sNewPath = RegFF("", "", "")

								If sNewPath.Length = 0 Then
									Me.Error.Raise(vbObjectError + 14, _Resources(13) & "!" & _Resources(14),
										   s_NormError, sFolder)

								Else
									sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), sNewPath, 1, -1, CompareMethod.Text)

								End If

							Case Else
								If SectionExists("") Then
									If Item("", True).KeyExists(sFolder) Then
										Dim iRootKey As String = CType(Me.Item("", True).Key(sFolder), Key)._Value
										If mv_lType > 0 Then
											If iRootKey.Contains("#") Then
												iRootKey = iRootKey.Trim(""""c)
											End If
										End If
										sPath = Replace(sPath, mv_aPlaceHolder(stack) & sFolder & mv_aPlaceHolder(stack + 1), iRootKey, 1, -1, CompareMethod.Text)
									End If
								Else
									Me.Error.Raise(vbObjectError + 14, _Resources(15) & "!" & _Resources(12),
										   s_NormError, sFolder)

									Exit Do
								End If
						End Select

					End If

					If iCount = 20 Then
						Exit Do
					Else
						iCount += 1
					End If

				Loop While iStart <> 0

			Next stack

			Return sPath

		End Function

	End Class

End Namespace
