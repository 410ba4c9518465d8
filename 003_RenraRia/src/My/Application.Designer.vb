Namespace My

    ''' <summary>
    ''' Start des Hauptprogramms über das Anwendungsframework (MyType WindowsForms): das
    ''' Hauptfenster frmWPIPTC ist das Hauptformular; die Befehlszeile geht an
    ''' My.CommandLine.AlternativeCommandLine, die das Hauptfenster auswertet.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Function OnInitialize(ByVal commandLineArgs As Global.System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            My.CommandLine.AlternativeCommandLine.AddRange(commandLineArgs)
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = My.Forms.frmWPIPTC
        End Sub

    End Class

End Namespace
