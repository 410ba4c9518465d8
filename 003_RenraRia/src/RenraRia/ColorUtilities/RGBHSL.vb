Namespace RenraRia.ColorUtilities

''' <summary>
''' Farbumrechnung RGB &lt;-&gt; HSL (Farbton, Sättigung, Helligkeit) für die Zeichenroutinen.
''' </summary>
Public NotInheritable Class RGBHSL

    ''' <summary>
    ''' The class has only shared members, so it is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Setzt die Helligkeit (0..1) der Farbe.</summary>
    Public Shared Function SetBrightness(ByVal c As System.Drawing.Color, ByVal brightness As Double) As System.Drawing.Color
        ' Keeps alpha, hue and saturation and replaces the HSL lightness, which is what
        ' Color.GetBrightness returns. SetBrightness(c, c.GetBrightness()) therefore gives back c,
        ' up to rounding.
        Return FromHSL(c.A, c.GetHue(), c.GetSaturation(), brightness)
    End Function

    ''' <summary>Multipliziert die Helligkeit der Farbe mit <paramref name="brightness"/>.</summary>
    Public Shared Function ModifyBrightness(ByVal c As System.Drawing.Color, ByVal brightness As Double) As System.Drawing.Color
        ' Scales the lightness, so 0.4 × 1.5 gives 0.6. Results above 1 are clamped by FromHSL and
        ' turn white.
        Return FromHSL(c.A, c.GetHue(), c.GetSaturation(), c.GetBrightness() * brightness)
    End Function

    Private Shared Function FromHSL(ByVal alpha As Integer, ByVal hue As Double, ByVal saturation As Double, ByVal luminance As Double) As System.Drawing.Color
        luminance = Math.Max(0.0, Math.Min(1.0, luminance))
        ' Zero saturation gives grey; for example, lightness 0.5 gives 128 in all three channels.
        If saturation = 0 Then
            Dim grey As Integer = CInt(Math.Round(luminance * 255))
            Return System.Drawing.Color.FromArgb(alpha, grey, grey, grey)
        End If
        Dim q As Double = If(luminance < 0.5, luminance * (1 + saturation), luminance + saturation - luminance * saturation)
        Dim p As Double = 2 * luminance - q
        Dim h As Double = hue / 360.0
        ' Red, green and blue sample the hue a third of a turn ahead of it, at it, and behind it.
        Return System.Drawing.Color.FromArgb(alpha, ToByte(p, q, h + 1 / 3.0), ToByte(p, q, h), ToByte(p, q, h - 1 / 3.0))
    End Function

    Private Shared Function ToByte(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Integer
        ' t is first wrapped into 0..1. Across that range the channel rises from p to q, holds q,
        ' falls back to p, and then holds p.
        If t < 0 Then t += 1
        If t > 1 Then t -= 1
        Dim v As Double
        If t < 1 / 6.0 Then
            v = p + (q - p) * 6 * t
        ElseIf t < 0.5 Then
            v = q
        ElseIf t < 2 / 3.0 Then
            v = p + (q - p) * (2 / 3.0 - t) * 6
        Else
            v = p
        End If
        Return CInt(Math.Round(Math.Max(0.0, Math.Min(1.0, v)) * 255))
    End Function
End Class

End Namespace
