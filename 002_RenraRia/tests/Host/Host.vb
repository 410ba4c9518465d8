' Test host: runs the launcher's own Sub Main (App.Launcher.Main) in this process, so that the launcher's
' End ends this process and not the test runner. Every dialog that the launcher shows is written to standard
' output ("FORM <class>") and answered with the next button named in LAUNCHER_ANSWERS (comma-separated
' control names, e.g. "cmdOk,Cancel"); an exception is written as "EXCEPTION <type>", and one that ends
' Sub Main also as "AT <class>.<method>", the launcher's frame it came through.
Imports System.Reflection

Module Host
    Private _Answers As New Queue(Of String)
    Private ReadOnly _Seen As New HashSet(Of Form)

    <STAThread()>
    Sub Main(ByVal args As String())
        For Each answer As String In (If(Environment.GetEnvironmentVariable("LAUNCHER_ANSWERS"), "")).Split(","c)
            If answer.Length > 0 Then _Answers.Enqueue(answer)
        Next
        AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("EXCEPTION " & e.Exception.GetType().Name)
        Dim poll As New Timer With {.Interval = 200}
        AddHandler poll.Tick, AddressOf Answer
        poll.Start()
        Dim launcher As Type = Assembly.Load("Launcher").GetType("App.Launcher", True)
        Try
            launcher.GetMethod("Main", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(Nothing, {args})
            Console.WriteLine("RETURNED")
        Catch ex As TargetInvocationException
            Console.WriteLine("EXCEPTION " & ex.InnerException.GetType().Name)
            Dim frame As MethodBase = New StackTrace(ex.InnerException).GetFrames().Select(Function(f) f.GetMethod()).First(Function(m) m.DeclaringType.Assembly Is launcher.Assembly)
            Console.WriteLine("AT " & frame.DeclaringType.Name & "." & frame.Name)
        End Try
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not f.Visible OrElse _Seen.Contains(f) Then Continue For
            _Seen.Add(f)
            Console.WriteLine("FORM " & f.GetType().Name)
            Dim found As Control() = If(_Answers.Count > 0, f.Controls.Find(_Answers.Dequeue(), True), New Control() {})
            If found.Length > 0 Then
                DirectCast(found(0), Button).PerformClick()
            Else
                f.Close()
            End If
        Next
    End Sub
End Module
