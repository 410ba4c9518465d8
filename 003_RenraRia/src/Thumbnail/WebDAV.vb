Namespace RenraRia.File

    ''' <summary>
    ''' Dateien einer WebDAV-Sammlung (http/https): Name, Ordner und FileInfo einer Datei aus ihrer Adresse
    ''' </summary>
    Public Class WebDAV

        ''' <summary>
        ''' Der Dateiname (letzter Teil des Pfades, entschlüsselt)
        ''' </summary>
        Public Shared Function FileNameFromUri(ByVal Uri As String) As String
            Dim Address As New System.Uri(Uri)
            Dim Path As String = Address.AbsolutePath.TrimEnd("/"c)
            Return System.Uri.UnescapeDataString(Path.Substring(Path.LastIndexOf("/"c) + 1))
        End Function

        ''' <summary>
        ''' Die Adresse des Ordners der Datei (ohne abschließenden Schrägstrich)
        ''' </summary>
        Public Shared Function DirectoryPathFromUri(ByVal Uri As String) As String
            Dim Address As New System.Uri(Uri)
            Dim Path As String = Address.AbsolutePath.TrimEnd("/"c)
            Return String.Concat(Address.Scheme, "://", Address.Authority, Path.Substring(0, Math.Max(0, Path.LastIndexOf("/"c))))
        End Function

        Public Shared Function FileInfoFromUri(ByVal Uri As String) As FileInfo
            Return New FileInfo(Uri, FileNameFromUri(Uri), AccessType.WebDAVCollection)
        End Function

    End Class

End Namespace
