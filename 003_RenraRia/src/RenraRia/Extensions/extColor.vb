Namespace RenraRia.Extensions
#Region "Color"
    ''' <summary>Alle erweiterten Funktionen von Color</summary>
    Public Module extColor
#Region "Color"
        ''' <summary>Überprüft ob die Farbe ein Grauton ist.</summary>
        Public Function IsGrayScale(compareColor As System.Drawing.Color) As Boolean
            With compareColor
                If .R.Equals(.G) Then
                    If .B.Equals(.R) Then
                        Return True
                    End If
                End If
                Return False
            End With
        End Function
        ''' <summary>Überprüft ob es die gleiche Farbe ist.</summary>
        ''' <param name="compareColor1">Die Farbe 1</param>
        ''' <param name="compareColor2">Die Farbe 2</param>
        ''' <param name="tolerance">Die Toleranz</param>
        Public Function IsSimilarly(compareColor1 As System.Drawing.Color, compareColor2 As System.Drawing.Color, tolerance As Integer) As Boolean
            If Math.Abs(CInt(compareColor1.R) - compareColor2.R) <= tolerance Then
                If Math.Abs(CInt(compareColor1.G) - compareColor2.G) <= tolerance Then
                    If Math.Abs(CInt(compareColor1.B) - compareColor2.B) <= tolerance Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function
        ''' <summary>Bestimmt den korrekten Abstand zwischen zwei Farben. </summary> 
        Public Function ColorDistance(compareColor1 As Color, compareColor2 As Color) As Integer
            Dim vtRed As Integer = CInt(compareColor1.R) - compareColor2.R
            Dim vtGreen As Integer = CInt(compareColor1.G) - compareColor2.G
            Dim vtBlue As Integer = CInt(compareColor1.B) - compareColor2.B
            Return (vtRed * vtRed) + (vtGreen * vtGreen) + (vtBlue * vtBlue)
        End Function
#End Region
    End Module
#End Region
End Namespace
