''' <summary>
''' Packs a Long into an eight-character little-endian string, one byte per character, and shows a
''' Binary read in a message box.
''' </summary>
Public Module ConvModule
    ''' <summary>exchanges integer to string type, with little endian</summary>
    Public Function MKL(Value As Long) As String
        Dim o(7) As Char : For i As Integer = 0 To 7
            ' The low byte goes in first, then a shift; 256 gives characters 0, 1, then six zeros.
            o(i) = ChrW(Value And 255) : Value = Value >> 8 : Next
        Return New String(o)
    End Function

    Public Sub BinaryTest()
        Dim rd As New Binary("moom", Nothing, "", BinaryCharSet.Default, -1)
        MsgBox(rd.getASCIIZ(0, 0))
    End Sub

End Module
