Namespace INI

    Partial Public Class Section

        ''' <summary>
        ''' Die Wurzeln der Schlüsselobjekte, deren Namen mit Root beginnen: ein Schlüsselobjekt ist eine
        ''' Gruppe von Schlüsseln "Wurzel.Teil" (etwa "Server(0).Type" und "Server(0).Server"); jede
        ''' Wurzel steht einmal, mit dem Punkt, in der Reihenfolge der Schlüssel ("Server(0).").
        ''' </summary>
        Public Function KeyObjectRootNameArray(ByVal Root As String) As String()
            Dim Result As New List(Of String)
            For Each kv As Key In Keys()
                If Not kv.Name.StartsWith(Root, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim Dot As Integer = kv.Name.IndexOf("."c, Root.Length)
                If Dot < 0 Then Continue For
                Dim Name As String = kv.Name.Substring(0, Dot + 1)
                If Not Result.Contains(Name, StringComparer.OrdinalIgnoreCase) Then Result.Add(Name)
            Next
            Return Result.ToArray()
        End Function

    End Class

End Namespace
