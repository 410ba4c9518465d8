#Region "Direktes imports"

Imports Microsoft.VisualBasic

#End Region

Namespace RenraRia.Extensions
    Public Module extColor
#Region "Farbfunktionen"

        ''' <summary>Prüft, ob die Farbe in Graustufen ist</summary>
        ''' <param name="as">Farbinstanz</param>
        ''' <returns>Wahr, wenn die Farbe grau ist, ansonsten falsch</returns>
        ''' <remarks>Diese Ergebnisse sind bspw. grau
        ''' <ul>
        '''   <li>r = 30, g = 30, b = 30</li>
        '''   <li>r = 30.30.30</li>
        ''' </ul>
        ''' andere nicht
        ''' <ul>
        '''   <li>r = 20, g = 20, b = 25</li>
        '''   <li>r = 30, g = 10, b = 30</li>
        ''' </ul>
        ''' </remarks>
        Public Function IsGrayScale(ByVal [as] As Color) As Boolean
            Select Case [as].R
                Case [as].G
                    Select Case [as].B
                        Case [as].R
                            Return True
                    End Select
            End Select
            Return False
        End Function


        ''' <summary>Prüft die Farbtonänderung</summary>
        ''' <param name="as">Farbinstanz</param>
        ''' <param name="by">Zu testende Farbe</param>
        ''' <param name="do">Erlaubte Farbänderung in Richtung der anderen Farbe</param>
        ''' <returns>Wahr, wenn die Farbtonänderung max. [do] beträgt</returns>
        Public Function IsSimilarly(ByVal [as] As Color, ByVal by As Color, ByVal [do] As Integer) As Boolean
            If ((Math.Abs((CInt([as].R) - by.R))) > [do]) Then Return False
            If ((Math.Abs((CInt([as].G) - by.G))) > [do]) Then Return False
            If ((Math.Abs((CInt([as].B) - by.B))) > [do]) Then Return False
            Return True
        End Function

        ''' <summary>Ermittelt den Farbabstand</summary>
        ''' <param name="as">Farbinstanz</param>
        ''' <param name="by">Zu testende Farbe</param>
        ''' <returns>Gibt die Distanz der beiden Farben zurück. 0 = beide Farben identisch</returns>
        Public Function ColorDistance(ByVal [as] As Color, ByVal by As Color) As Integer
            Dim DeltaRGB As Integer = CInt([as].R) - by.R
            Dim DeltaGG As Integer = CInt([as].G) - by.G
            Dim DeltaBG As Integer = CInt([as].B) - by.B
            Return DeltaRGB * DeltaRGB + DeltaGG * DeltaGG + _
            DeltaBG * DeltaBG
        End Function

#End Region
    End Module
End Namespace
