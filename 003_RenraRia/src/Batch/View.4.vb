Imports RenraRia.Localization

Namespace Batch
Partial Public Class View
    Implements IDisposable, ILocalizationResource

    Public Shared Function GetLocalResources(lngcode As String, ByRef fontname As String) As String()

        'switch based on language code
        Select Case lngcode.Substring(0, 2)
            Case qi.gdo("") 'german
                Dim s As String() = {
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
                }
                fontname = qi.gdo("")
                Return s
            Case Else
                'english
                Dim s As String() = {
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""),
                    qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
                }
                fontname = qi.gdo("")
                Return s
        End Select
    End Function

End Class
End Namespace
