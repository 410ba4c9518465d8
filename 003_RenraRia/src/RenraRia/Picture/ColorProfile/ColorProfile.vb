' Wraps single raw values, either text codes or 32-bit numbers, each in its own small class that
' stores the value and turns it into display text through a read-only Description property. The
' classes share no state and never call one another, so a caller builds each one from a raw value
' and reads Description whenever it needs the text. The text wrappers match the stored code
' against a fixed Select Case table and fall back to the code itself. The numeric wrappers test
' individual bits and append one piece of text per tested bit with a StringBuilder.
Imports System.Text

Namespace RenraRia.Picture.ColorProfile
Public Class Device
    Private _Device As String
    ''' <summary>
    ''' Device has no parameterless constructor, unlike most of the other text wrappers, so a value
    ''' must always be supplied when it is built.
    ''' </summary>
    Public Sub New(Device As String)
        _Device = Device
    End Sub
    Public Property Device() As String
        Get
            Return _Device
        End Get
        Set(value As String)
            _Device = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' In Visual Basic string comparison Nothing equals "", so a null and an empty device
            ' both take the first branch; any other value is returned as it is.
            Select Case _Device
                Case Nothing, ""
                    Return "Cťɨ͢ѽԨ٠ݣࡶॡ" & ChrW(&HA77) & ChrW(&HB78) & ChrW(&HC75)
                Case Else
                    Return _Device
            End Select
        End Get
    End Property
End Class
Public Class ProfileClass
    ''' <summary>
    ''' Starting the field at "" means an object built with the parameterless constructor still
    ''' reaches a defined branch of Description.
    ''' </summary>
    Private _Class As String = ""
    Public Sub New()
    End Sub
    Public Sub New([Class] As String)
        _Class = [Class]
    End Sub
    Public Property [Class]() As String
        Get
            Return _Class
        End Get
        Set(value As String)
            _Class = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Each Case compares the whole stored string, so a code matches only if every
            ' character is equal; a code listed nowhere falls through to Case Else.
            Select Case _Class
                Case Nothing, ""
                    Return ""
                Case "wŠɬͳ"
                    Dim x As String = ""
                    Return x
                Case "iŭɶͳ"
                    Return ""
                Case "tűɶͳ"
                    Return ""
                Case "hŪɬͪ"
                    Return ""
                Case "wųɣ͢"
                    Return ""
                Case "ešɱ͵"
                    Return ""
                Case "jŮɡͭ"
                    Return ""
                Case Else
                    ' Concatenating onto the literal hands back the stored code itself for an
                    ' unrecognised class, so callers still see the raw value.
                    Return "" & _Class
            End Select
        End Get
    End Property
End Class
Public Class PlatformSignature
    Private _Platform As String = ""
    Public Sub New()
    End Sub
    Public Sub New(Platform As String)
        _Platform = Platform
    End Sub
    Public Property Platform() As String
        Get
            Return _Platform
        End Get
        Set(value As String)
            _Platform = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' One label below has three characters rather than four, so it can only match a stored
            ' value of exactly that length.
            Select Case _Platform
                Case Nothing, ""
                    Return ""
                Case "Eœɒ͍"
                    Return ""
                Case "IŐɄ͕"
                    Return ""
                Case "PŅɈ"
                    Return ""
                Case "WŖɌ͖"
                    Return ""
                Case "PńɌ͕"
                    Return ""
                Case Else
                    Return "" & _Platform
            End Select
        End Get
    End Property
End Class
Public Class FileSignature
    Private _Signature As String = ""
    Public Sub New()
    End Sub
    Public Sub New(Signature As String)
        _Signature = Signature
    End Sub
    Public Property Signature() As String
        Get
            Return _Signature
        End Get
        Set(value As String)
            _Signature = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Only one signature code has its own branch; every other non-empty value goes to Case
            ' Else and comes back unchanged.
            Select Case _Signature
                Case Nothing, ""
                    Return ""
                Case "eŠɱͱ"
                    Dim x As String = ""
                    Return x
                Case Else
                    Return "" & _Signature
            End Select
        End Get
    End Property
End Class
Public Class ColorSpace
    Private _Space As String = ""
    Public Sub New()
    End Sub
    Public Sub New(Space As String)
        _Space = Space
    End Sub
    Public Property Space() As String
        Get
            Return _Space
        End Get
        Set(value As String)
            _Space = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Only one code in this table has a fixed non-empty text of its own; unlisted codes
            ' reach Case Else, which returns the stored code.
            Select Case _Space
                Case Nothing, ""
                    Return ""
                Case "\Śɘ̡"
                    Dim x As String = ""
                    Return x
                Case "HŢɠ̡"
                    Return ""
                Case "HŶɴ̡"
                    Return ""
                Case "]ŀɠͳ"
                    Return "WŎɮ͈ѸԤَݦࡴ१੶ୢ౷൬"
                Case "]Żɻ̡"
                    Return ""
                Case "Vńɀ̡"
                    Return ""
                Case "CőɃ͘"
                    Return ""
                Case "LŐɔ̡"
                    Return ""
                Case "Lŏɑ̡"
                    Return ""
                Case "GŎɛ͊"
                    Return ""
                ' This label differs from the one just above only in its last character, so the
                ' two are separate cases and both must stay listed.
                Case "GŎɛ̡"
                    Return ""
                ' The labels from here to Case Else share their last three characters and differ
                ' only in the first, so a single wrong leading character selects a different
                ' branch or none.
                Case "6ŀɎ͓"
                    Return ""
                Case "7ŀɎ͓"
                    Return ""
                Case "0ŀɎ͓"
                    Return ""
                Case "1ŀɎ͓"
                    Return ""
                Case "2ŀɎ͓"
                    Return ""
                Case "3ŀɎ͓"
                    Return ""
                Case "<ŀɎ͓"
                    Return ""
                Case "=ŀɎ͓"
                    Return ""
                Case "EŀɎ͓"
                    Return ""
                Case "FŀɎ͓"
                    Return ""
                Case "GŀɎ͓"
                    Return ""
                Case "@ŀɎ͓"
                    Return ""
                Case "AŀɎ͓"
                    Return ""
                Case "BŀɎ͓"
                    Return ""
                Case Else
                    Return "" & _Space
            End Select
        End Get
    End Property
End Class
Public Class ProfileFlags
    Private _Flags As UInt32
    Public Sub New(Flags As UInt32)
        _Flags = Flags
    End Sub
    Public Property Flags() As UInt32
        Get
            Return _Flags
        End Get
        Set(value As UInt32)
            _Flags = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Bit 0 is tested first and then bit 1, and each test appends text whether the bit is
            ' set or clear, so the result always has two parts in that order. Higher bits are
            ' ignored. For example, Flags = 3 takes the first branch of both tests, while Flags =
            ' 4 takes both Else branches.
            Dim sb As New StringBuilder
            ' Masking with a single bit and checking for a result above zero isolates that bit;
            ' all other bits are cleared by the And.
            If (_Flags And &B1) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            If (_Flags And &B10) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            Return sb.ToString
        End Get
    End Property
End Class
Public Class DeviceAttributes
    Private _Attributes As UInt32
    Public Sub New(Attributes As UInt32)
        _Attributes = Attributes
    End Sub
    Public Property Attributes() As UInt32
        Get
            Return _Attributes
        End Get
        Set(value As UInt32)
            _Attributes = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Bits 0 to 3 are tested in that order and each adds one piece of text, set or clear.
            ' For example, Attributes = 5 (binary 101) takes the set branch for bits 0 and 2 and
            ' the clear branch for bits 1 and 3.
            Dim sb As New StringBuilder
            If (_Attributes And &B1) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            If (_Attributes And &B10) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            If (_Attributes And &B100) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            If (_Attributes And &B1000) > 0 Then
                sb.Append("")
            Else
                sb.Append("")
            End If
            Return sb.ToString
        End Get
    End Property
End Class
Public Class RenderIntent
    Private _RenderType As UInt32
    Public Sub New(RenderType As UInt32)
        _RenderType = RenderType
    End Sub
    Public Property RenderType() As UInt32
        Get
            Return _RenderType
        End Get
        Set(value As UInt32)
            _RenderType = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' Only the values 0 through 3 have their own case. A larger value such as 7 goes to
            ' Case Else instead of raising an error.
            Select Case _RenderType
                Case 0
                    Return ""
                Case 1
                    Return ""
                Case 2
                    Return ""
                Case 3
                    Return ""
                Case Else
                    Return ""
            End Select
        End Get
    End Property
End Class
Public Class ProfileID
    Private _ID As String = ""
    Public Sub New()
    End Sub
    Public Sub New(ID As String)
        _ID = ID
    End Sub
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(value As String)
            _ID = value
        End Set
    End Property
    Public ReadOnly Property Description As String
        Get
            ' As with Device, a null ID and an empty ID both take the first branch, and any other
            ' ID is returned as stored.
            Select Case _ID
                Case Nothing, ""
                    Return "Cťɨ͢ѽԨ٠ݣࡶॡ" & ChrW(&HA77) & ChrW(&HB78) & ChrW(&HC75)
                Case Else
                    Return _ID
            End Select
        End Get
    End Property
End Class
End Namespace
