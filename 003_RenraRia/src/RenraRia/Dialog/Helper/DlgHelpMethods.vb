' Walks a WinForms control tree depth-first and builds text for the clipboard: either an indented
' list of control names or one generated code line per control. Both builders first render every
' child, then put the control's own line on top and join the children's lines below it. The output
' therefore lists each parent before its children, and depth is shown as leading spaces.
Namespace RenraRia.Dialog.Helper
	<HideModuleName()>
	Public Module DlgHelpMethods
		''' <summary>
		''' Chooses the line format that CreateVariableDefinitionFromControls emits. The member name
		''' also becomes part of the plural word in the confirmation message.
		''' </summary>
		Public Enum ToDo
			Definition
			Zuweisung
			Aufheben
		End Enum

		Public Sub ListControlsToClipboard(ByVal ctrl As Control, Optional ByVal InMessagebox As Boolean = False)
			Clipboard.SetText(ListControls(ctrl))

			Select Case True
				Case InMessagebox : MessageBox.Show("Die gefundenen Kontrollen kamen im Zwischenspeicher unter """ & ctrl.Name & """ an.")
			End Select
		End Sub

		''' <summary>
		''' Level is the depth and gives the number of leading spaces. Index is the control's
		''' position in its parent and only labels unnamed SplitterPanels. Example: a form "Form1"
		''' holding a SplitContainer "sc" with two unnamed panels yields "Form1", " sc", "
		''' Unterkontrollen (1" and "  Unterkontrollen (2" on separate lines.
		''' </summary>
		Public Function ListControls(ByVal ctrl As Control, Optional ByVal Level As Integer = 0, Optional ByVal Index As Integer = -1) As String
			If ctrl Is Nothing Then Return ""

			Dim children As String() = New String(ctrl.Controls.Count - 1) {}

			For x As Integer = 0 To ctrl.Controls.Count - 1
				children(x) = ListControls(ctrl.Controls(x), Level + 1, x)
			Next

			ListControls = ctrl.Name
			If ListControls.Length = 0 AndAlso TypeOf ctrl Is SplitterPanel Then ListControls = "Unterkontrollen (" & Index + 1
			ListControls = Space(Level) & ListControls & Environment.NewLine & Join(children, Environment.NewLine)
			Do
				ListControls = ListControls.Replace(vbTab & "Unterkontrollen (", "")
			Loop Until Not ListControls.Contains(vbTab & "Unterkontrollen (")

			' For a childless control, the empty Join leaves a trailing newline. Trimming CR and
			' LF removes it while keeping the indentation spaces.
			Return ListControls.Trim(Chr(&HA), Chr(&HD))
		End Function

		Public Sub ListDefinitionsFromControlsToClipboard(ByVal ctrl As Control, Optional ByVal InMessagebox As Boolean = False, Optional ByVal Mode As ToDo = ToDo.Definition)
			Clipboard.SetText(CreateVariableDefinitionFromControls(ctrl, 0, -1, Mode))

			Select Case True
				Case InMessagebox : MessageBox.Show(CType(Mode, [Enum]).ToString & "en der gefundenen Kontrollen kamen im Zwischenspeicher unter """ & ctrl.Name & """ an.")
			End Select
		End Sub

		Public Function CreateVariableDefinitionFromControls(ByVal ctrl As Control, Optional ByVal Level As Integer = 0, Optional ByVal Index As Integer = -1, Optional ByVal Mode As ToDo = ToDo.Definition) As String
			If ctrl Is Nothing Then Return ""

			Dim children As String() = New String(ctrl.Controls.Count - 1) {}

			For y As Integer = 0 To ctrl.Controls.Count - 1
				children(y) = CreateVariableDefinitionFromControls(ctrl.Controls(y), Level + 1, y, Mode)
			Next

			CreateVariableDefinitionFromControls = ctrl.Name
			If CreateVariableDefinitionFromControls.Length = 0 AndAlso TypeOf ctrl Is SplitterPanel Then CreateVariableDefinitionFromControls = "Unterkontrollen (" & Index + 1
			Select Case Mode
				' TypeName gives the runtime class name, so a TextBox "txtName" at depth 1 becomes
				' " txtName As TextBox". In Zuweisung mode the same control becomes " Me.txtName
				' := #NA".
				Case ToDo.Definition : CreateVariableDefinitionFromControls = Space(Level) & CreateVariableDefinitionFromControls & " As " & TypeName(ctrl)
				Case ToDo.Zuweisung : CreateVariableDefinitionFromControls = Space(Level) & "Me." & CreateVariableDefinitionFromControls & " := #NA"
				Case ToDo.Aufheben : CreateVariableDefinitionFromControls = Space(Level) & "Me." & CreateVariableDefinitionFromControls & " = Nothing"
			End Select
			CreateVariableDefinitionFromControls &= Environment.NewLine & Join(children, Environment.NewLine)
			Do While InStr(CreateVariableDefinitionFromControls, vbTab & "Unterkontrollen (") > 0
				CreateVariableDefinitionFromControls = Replace(CreateVariableDefinitionFromControls, vbTab & "Unterkontrollen (", "")
			Loop

			Return CreateVariableDefinitionFromControls.Trim(Chr(&HA), Chr(&HD))
		End Function
	End Module
End Namespace
