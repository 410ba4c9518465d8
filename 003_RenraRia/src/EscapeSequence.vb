''' <summary>
''' Holds a named code page entry with an optional escape string; ToString returns the full Name, so
''' lists display it.
''' </summary>
Public Class EscapeSequence
  Public Name As String = ""
  Public ShortName As String = ""
  ''' <summary>
  ''' Stays -1 when the parameterless constructor is used.
  ''' </summary>
  Public CodePage As Integer = -1
  Public Escape As String = ""

  Public Sub New()

  End Sub

  Public Sub New(ByVal sName As String, ByVal vCodePage As Integer, Optional ByVal sEscape As String = "")
    Me.Name = sName
    ' Without a separate short name, ShortName repeats the full name.
    Me.ShortName = sName
    Me.CodePage = vCodePage
    Me.Escape = sEscape
  End Sub

  Public Sub New(ByVal sName As String, ByVal sShortName As String, ByVal vCodePage As Integer, Optional ByVal sEscape As String = "")
    Me.Name = sName
    Me.ShortName = sShortName
    Me.CodePage = vCodePage
    Me.Escape = sEscape
  End Sub

  Public Overrides Function ToString() As String
    Return Name
  End Function
End Class
