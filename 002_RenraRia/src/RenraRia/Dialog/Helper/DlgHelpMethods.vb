' Walks a control and all its descendants depth-first and turns each control's name into text:
' either the bare name or a generated Visual Basic line, which can be a Dim declaration, a Me.
' assignment or a Me. = Nothing line. That text is then put on the clipboard. Both builders
' recurse the same way. Each child is rendered first with one more space of indentation, and the
' results are appended after the parent's entry, separated by tabs.
Namespace RenraRia.Dialog.Helper

''' <summary>
''' Dient als Helfer zur Codierung / Recherche am PC
''' </summary>
<HideModuleName()> _
Public Module DlgHelpMethods
    ''' <summary>
    ''' Selects the generated line form: Definition gives a Dim declaration, Zuweisung an open Me.
    ''' assignment, Aufheben an assignment of Nothing.
    ''' </summary>
    Public Enum ToDo
        Definition
        Zuweisung
        Aufheben
    End Enum
    Public Sub ListControlsToClipboard(ByVal sender As Control, _
                              Optional ByVal showMessage As Boolean = False)
        Dim t As String = ListControls(sender)
        Clipboard.SetText(t)
        If showMessage Then
            MessageBox.Show("Controlliste für '" & _
                            sender.Name & "' in die Zwischenablage kopiert!")
        End If
        ' Mit Strg+V kann man das irgendwo in den Code einfügen
        ' Hier sucht man die Ids nach But_ und ähnlichem durch
        ' dann erstellt man auch die Freigabefunktionen
    End Sub
    Public Function ListControls(ByVal sender As Control,
                                 Optional ByVal einzug As Integer = 0,
                                 Optional ByVal index As Integer = -1) As String
        If Not sender Is Nothing Then
            ' A control without children gets a zero-length array, so the join adds only a
            ' trailing tab; e.g. Form1 with one childless Button1 yields "Form1", tab, " Button1",
            ' tab.
            Dim GetChildren(sender.Controls.Count - 1) As String
            For i As Integer = 0 To sender.Controls.Count - 1
                GetChildren(i) = ListControls(sender.Controls.Item(i), _
                                                       einzug + 1, i)
            Next
            Dim rt As String = sender.Name
            ' Unnamed SplitterPanels are labelled from the index passed by the parent: the first
            ' panel (index 0) becomes " - Panel1", while a root call keeps index -1.
            If rt.Length = 0 AndAlso TypeOf sender Is SplitterPanel Then
                rt = " - Panel" & index + 1
            End If
            rt = Space(einzug) & rt & vbTab & String.Join(vbTab, GetChildren)
            Do While rt.Contains("Ω")
                rt = rt.Replace("Ω", "")
            Loop
            ' Only line feeds and carriage returns are trimmed from the ends, so indentation
            ' spaces and trailing tabs stay.
            Return rt.Trim(New Char() {vbLf, vbCr})
        End If
        Return String.Empty
    End Function
    Public Sub ListDefinitionsFromControlsToClipboard(ByVal sender As Control,
                              Optional ByVal showMessage As Boolean = False,
                              Optional ByVal mode As ToDo = ToDo.Definition)
        Dim t As String = CreateVariableDefinitionFromControls(sender, , , mode)
        Clipboard.SetText(t)
        If showMessage Then
            MessageBox.Show(mode.ToString & " Controlliste für '" &
                            sender.Name & "' in die Zwischenablage kopiert!")
        End If
    End Sub
    Public Function CreateVariableDefinitionFromControls(ByVal sender As Control,
                                                         Optional ByVal einzug As Integer = 0,
                                                         Optional ByVal index As Integer = -1,
                                                         Optional ByVal mode As ToDo = ToDo.Definition) As String
        If Not sender Is Nothing Then
            Dim GetChildren(sender.Controls.Count - 1) As String
            For i As Integer = 0 To sender.Controls.Count - 1
                GetChildren(i) = CreateVariableDefinitionFromControls(sender.Controls.Item(i),
                                                                      einzug + 1, i, mode)
            Next
            Dim rt As String = sender.Name
            If rt.Length = 0 AndAlso TypeOf sender Is SplitterPanel Then
                rt = " - Panel" & index + 1
            End If
            ' For a Button1 of type Button at depth 1 the modes give " Dim Button1 As Button", "
            ' Me.Button1 = " and " Me.Button1 = Nothing"; TypeName supplies the runtime class
            ' name.
            Select Case mode
                Case ToDo.Definition
                    rt = Space(einzug) & "Dim " & rt & " As " & TypeName(sender)

                Case ToDo.Zuweisung
                    rt = Space(einzug) & "Me." & rt & " = "

                Case ToDo.Aufheben
                    rt = Space(einzug) & "Me." & rt & " = Nothing"
            End Select
            rt &= vbTab & Join(GetChildren, vbTab)
            Do While InStr(rt, "Ω") > 0
                rt = Replace(rt, "Ω", "")
            Loop
            rt.Trim(New Char() {vbLf, vbCr})
            Return rt
        End If
        Return String.Empty
    End Function

End Module
End Namespace
