Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports RenraRia.Localization
Imports IxteRio.Meta_Resources
Imports System.Drawing.Drawing2D

Partial Public Class frmPrint
    Inherits Form
    Implements ILocalizationResource


    ''' <summary>
    ''' Both branches set key and return the same shape of result: an array declared with upper
    ''' bound 86, so it has 87 elements (indices 0 to 86). Callers can index any position from 0
    ''' through 86 without going out of range, whatever name is passed. The Select Case on the first
    ''' two characters of name only ever chooses between two identical outcomes.
    ''' </summary>
    Public Shared Function GetLocalResources(name As String, ByRef key As String) As String()
        Select Case Microsoft.VisualBasic.Left(name, 2)
            Case ""
                key = ""
                Return New String(86) {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
        End Select

        key = ""
        Return New String(86) {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
    End Function
End Class
