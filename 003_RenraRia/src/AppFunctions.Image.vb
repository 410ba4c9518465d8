' The raw converters that the picture editor (frmWorkImage, area 5-IMG) runs for camera raw files
' (written new from its callers): found beside the program or on the search path, Nothing where
' none is installed (the editor then decodes the raw file itself).
Partial Public Module AppFunctions

    Private Function FindProgram(ByVal ParamArray Names As String()) As String
        Dim folders As New List(Of String)
        folders.Add(AppDomain.CurrentDomain.BaseDirectory)
        Dim pathVar As String = Environment.GetEnvironmentVariable("PATH")
        If Not String.IsNullOrEmpty(pathVar) Then folders.AddRange(pathVar.Split(IO.Path.PathSeparator))
        For Each folder As String In folders
            If String.IsNullOrEmpty(folder) Then Continue For
            For Each name As String In Names
                For Each candidate As String In {name, name & ".exe"}
                    Try
                        Dim f As String = IO.Path.Combine(folder.Trim(""""c), candidate)
                        If IO.File.Exists(f) Then Return f
                    Catch ex As ArgumentException
                    End Try
                Next
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The dcraw program, Nothing where it is not installed.
    ''' </summary>
    Public Function dcRAWPath() As String
        Return FindProgram("dcraw")
    End Function

    ''' <summary>
    ''' LibRaw's converter (writes a TIFF beside the raw file), Nothing where it is not installed.
    ''' </summary>
    Public Function LibRawPath() As String
        Return FindProgram("dcraw_emu", "simple_dcraw")
    End Function

    ' The main window's members that the picture windows of 5-IMG call (moved here from AppFunctions.Browse.vb and
    ' AppFunctions.Window.vb, which wait for the main window): the print and save dialogs' document folder, the main
    ' window's status line, the word list and favourites of the IPTC input that the region dialog offers.

    ''' <summary>Der Dokumentenordner des Benutzers.</summary>
    Public Function DocumentPath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    End Function

#Region "Hauptfenster"

    ''' <summary>Name der Statuszeile des Hauptfensters.</summary>
    Private Const STATUSLINENAME As String = "Statuszeile"

    ''' <summary>Die Statuszeile des Hauptfensters, solange es offen ist, sonst Nothing.</summary>
    Public Function StatusLine() As StatusStrip
        For Each f As Form In Application.OpenForms
            Dim Found As Control() = f.Controls.Find(STATUSLINENAME, True)
            For Each c As Control In Found
                If TypeOf c Is StatusStrip Then Return DirectCast(c, StatusStrip)
            Next
        Next
        Return Nothing
    End Function

#End Region

    ''' <summary>Die Wortliste zum Autovervollständigen der IPTC-Eingaben des Hauptfensters.</summary>
    Public Property AutoComplete As Global.AutoComplete

    ''' <summary>Die Favoriten der IPTC-Eingaben des Hauptfensters.</summary>
    Public Property IPTCFavorites As INI.Section

End Module
