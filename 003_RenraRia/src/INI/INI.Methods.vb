' Resolves a caller-supplied folder name to an absolute path through one shared function on the
' partial FileBase class. The name is lowercased and then matched, in order, against case labels
' that are computed on every call. Most branches ask the framework for a known special folder and
' return at once. The other branches read a registry value into a local, fall back to a fixed
' string when that read fails, and leave the Select so that the single Return at the end hands the
' value back. Nothing is kept between calls, so calls may come in any order.
Option Explicit On
Option Strict On
Option Infer Off


Namespace INI
    Partial Public Class FileBase
        Implements RenraRia.Localization.ILocalizationResource

#Region "Constructor(s)"

#End Region

#Region "Methods - Private"

        ''' <summary>
        ''' Takes a name, not a SpecialFolder value, so callers can use plain strings. FolderName
        ''' must not be Nothing, because the ToLower call below would throw NullReferenceException,
        ''' and nothing in this method catches that.
        ''' </summary>
        Public Shared Function GetSpecialFolderPath(ByVal FolderName As String) As String
            ' Used only by the registry branches. Each of them assigns it in either its Try or its
            ' Catch, so it always holds a value by the time the final Return reads it.
            Dim Results As String

            ' ToLower uses the current culture, so the caller's casing stops mattering as long as
            ' each label is itself lowercase. Case expressions are evaluated top to bottom until
            ' one matches. If two labels ever produce the same text, the earlier branch wins.
            Select Case FolderName.ToLower
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                ' Two labels share one branch, so either spelling leads to the same desktop
                ' directory.
                Case qi.gdo(""), qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyMusic)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
                Case qi.gdo("")
                    ' Builds the path by expanding %name% references in a string rather than by
                    ' asking for a SpecialFolder. A reference to a variable that is not defined
                    ' stays in the result exactly as written.
                    Return System.Environment.ExpandEnvironmentVariables(qi.gdo(""))
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
                Case qi.gdo("")
                    ' The Try wraps both the lookup and the ToString call. If the key or root is
                    ' invalid, GetValue throws. If the key is missing, GetValue returns Nothing
                    ' and ToString then throws. Both cases land in the Catch.
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        ' Replaces a failed registry read with a fixed fallback instead of passing
                        ' the exception on. For example, when GetValue returns Nothing, ToString
                        ' throws, this line sets Results, and control continues to the Return
                        ' after End Select.
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Cookies)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.History)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Programs)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Recent)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.StartMenu)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Startup)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Templates)
                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                ' A registry branch reached by either of two labels. It follows the same
                ' read-or-fall-back pattern as the branches above and returns through the final
                ' Return.
                Case qi.gdo(""), qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo(""), qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo(""), qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo(""), qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                Case qi.gdo("")
                    Try
                        Results = My.Computer.Registry.GetValue(qi.gdo(""), qi.gdo(""), qi.gdo("")).ToString()
                    Catch ex As Exception
                        Results = qi.gdo("")
                    End Try

                ' The last two named branches ask for machine-wide common folders rather than
                ' per-user ones.
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                Case qi.gdo("")
                    Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)
                ' An unmatched name returns a fallback immediately, so it never reaches the final
                ' Return and never reads Results.
                Case Else
                    Return qi.gdo("")
            End Select

            ' Only the registry branches get here, because every other branch has already returned
            ' from inside the Select.
            Return Results
        End Function

#End Region

#Region "Methods - Delegated"


#End Region

    End Class
End Namespace
