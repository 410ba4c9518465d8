' Sharpens a bitmap by working on hue alone: each pixel's hue is pushed away from the mean hue of
' its square neighbourhood, and the push is scaled by that mean divided by the neighbourhood's
' standard deviation. Sharpen locks the source bitmap and a new output bitmap as 32-bit ARGB and
' finds each pixel through CalcOffset. It converts each pixel to hue, luminance and saturation
' with ReadHSL and writes the result back with WriteRGB. Both conversions go through the shlwapi
' colour routines, and the ARGB class lets a pixel be handled as one integer or as separate bytes.
' Progress is reported through the Percent event once per row.
Imports System.Drawing.Imaging, System.Runtime.InteropServices

Namespace RenraRia.Picture.Manipulate


    Public Class clsPicManipulate

        ''' <summary>
        ''' Raised at the start of each processed row with y * 100 \ (height - 1); for a height of
        ''' 101, row 50 reports 50.
        ''' </summary>
        Public Event Percent(ByVal Percent As Integer)

#Region "APIs"
        Private Declare Ansi Sub ColorRGBToHLS Lib "shlwapi.dll" (ByVal clrRGB As Integer, ByRef Hue As Short, ByRef Luminance As Short, ByRef Saturation As Short)
        Private Declare Ansi Function ColorHLSToRGB Lib "shlwapi.dll" (ByVal Hue As Short, ByVal Luminance As Short, ByVal Saturation As Short) As Integer
#End Region

#Region "Structures"
        ''' <summary>
        ''' The overlapping fields let a pixel be read or written as one Integer through Color,
        ''' while A names its top byte.
        ''' </summary>
        <StructLayout(LayoutKind.Explicit, Pack:=1, Size:=4)> _
        Public Class ARGB
            <FieldOffset(2)> Public B As Byte
            <FieldOffset(1)> Public G As Byte
            <FieldOffset(0)> Public R As Byte
            <FieldOffset(3)> Public A As Byte
            <FieldOffset(0)> Public Color As Integer
        End Class
        ''' <summary>
        ''' Filled by ColorRGBToHLS; A carries the alpha across because the HLS conversion has none.
        ''' </summary>
        Public Class AHSL
            Public H As Short
            Public S As Short
            Public L As Short
            Public A As Byte
        End Class
#End Region

#Region "Sharpness"
        ' Note - Structures and API's can be appended to the end of this file

        Public Function Sharpen(ByVal bmpImg As Bitmap, ByVal intNum As Integer) As Bitmap
            If bmpImg Is Nothing Then
                Return Nothing
            End If
            Dim intHeight As Integer = bmpImg.Height
            Dim intWidth As Integer = bmpImg.Width
            Dim bmpNew As New Bitmap(intWidth, intHeight, bmpImg.PixelFormat)
            Dim bdInput As BitmapData = Nothing
            Dim bLocked As Boolean = False
            Dim bdOutput As BitmapData = Nothing
            Dim bLockedBack As Boolean = False
            Try
                ' Locking both bitmaps as 32bppArgb makes every pixel four bytes wide, which
                ' CalcOffset assumes whatever the source format is.
                bdInput = bmpImg.LockBits(New Rectangle(Point.Empty, bmpImg.Size), ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
                bLocked = True
                bdOutput = bmpNew.LockBits(New Rectangle(Point.Empty, bmpNew.Size), ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
                bLockedBack = True
                Dim inSt As Integer = bdInput.Stride
                Dim outSt As Integer = bdOutput.Stride
                Dim objAHSL As New AHSL
                Dim pIn As IntPtr = bdInput.Scan0
                Dim pOut As IntPtr = bdOutput.Scan0
                ' Average Hue (ignores saturation, lumenance or alpha value)
                Dim dblAveHue As Double
                Dim intNumberOfHues As Integer
                Dim intChangeInHue As Double
                Dim dblDegreeSaturation As Double
                Dim intOffset As Integer
                Dim lngNewHue As Long
                Dim strMsg As String

                ' Rows and columns within intNum of an edge are skipped so the patch never leaves
                ' the image; those border pixels are never written to bmpNew.
                For y As Integer = intNum To intHeight - 1 - intNum
                    RaiseEvent Percent(y * 100 \ (intHeight - 1))
                    For x As Integer = intNum To intWidth - 1 - intNum
                        intNumberOfHues = 0
                        dblAveHue = 0.0#
                        ' The patch holds (2 * intNum + 1) squared pixels, so intNum = 1 averages
                        ' 9 hues.
                        For yPatch As Integer = y - intNum To y + intNum
                            For xPatch As Integer = x - intNum To x + intNum
                                intNumberOfHues += 1
                                ' Any failure while reading a patch pixel is rethrown with the
                                ' row, column and patch coordinates in the message.
                                Try
                                    dblAveHue += ReadHSL(pIn + CalcOffset(xPatch, yPatch, inSt)).H
                                Catch ex As Exception
                                    strMsg = "x=" & y.ToString & "zļ" & x.ToString & "?Ĥɺ̰м" & yPatch.ToString & "?Ĥɻ̰м" & xPatch.ToString
                                    Throw New ApplicationException(strMsg, ex)
                                End Try
                            Next xPatch
                        Next yPatch
                        dblAveHue = dblAveHue / intNumberOfHues
                        intOffset = CalcOffset(x, y, inSt)
                        objAHSL = ReadHSL(pIn + intOffset)
                        intChangeInHue = objAHSL.H - dblAveHue
                        ' Standard Deviation.
                        dblDegreeSaturation = 0
                        For yPatch As Integer = y - intNum To y + intNum
                            For xPatch As Integer = x - intNum To x + intNum
                                dblDegreeSaturation += (ReadHSL(pIn + CalcOffset(xPatch, yPatch, inSt)).H - dblAveHue) ^ 2
                            Next
                        Next
                        ' Sample standard deviation with divisor N - 1. With intNum = 0 the patch
                        ' is one pixel, so this becomes Sqrt(0 / 0) = NaN, the test below is false
                        ' and the hue stays unchanged.
                        dblDegreeSaturation = Math.Sqrt(dblDegreeSaturation / (intNumberOfHues - 1))
                        ' Example: mean 100, pixel hue 110 and deviation 20 give a change of 10 *
                        ' (100 / 20) = 50, so the new hue is 160.
                        If dblDegreeSaturation > 0.0# Then intChangeInHue = intChangeInHue * (dblAveHue / dblDegreeSaturation)
                        lngNewHue = CInt(intChangeInHue) + objAHSL.H
                        Try
                            ' The hue is clamped to 0..240, the hue range of the shlwapi HLS
                            ' scale, so CShort below gets a value that fits.
                            If lngNewHue > 240 Then lngNewHue = 240
                            If lngNewHue < 0 Then lngNewHue = 0
                            objAHSL.H = CShort(lngNewHue)
                            WriteRGB(pOut + intOffset, objAHSL)
                        Catch ex As OverflowException
                            Throw New ApplicationException("" & lngNewHue.ToString, ex)
                        End Try
                    Next x
                Next y
            Catch
            Finally
                ' The flags ensure that only a bitmap that was actually locked gets unlocked, even
                ' when an exception stopped the second lock from happening.
                If bLocked Then bmpImg.UnlockBits(bdInput)
                If bLockedBack Then bmpNew.UnlockBits(bdOutput)
            End Try
            Return bmpNew
        End Function

        ''' <summary>
        ''' Example: x = 3, y = 2 and stride 400 give 800 + 12 = 812; stride is used rather than
        ''' width * 4 because rows may be padded.
        ''' </summary>
        Public Function CalcOffset(ByVal x As Integer, ByVal y As Integer, ByVal intstride As Integer) As Integer
            Return y * intstride + (x << 2)
        End Function

        Public Shared Function ReadHSL(ByVal ptrDataIn As IntPtr) As AHSL
            ' Read the data as usual
            Dim objARGB As New ARGB
            Dim objAHSL As New AHSL
            Try
                objARGB.Color = Marshal.ReadInt32(ptrDataIn)
                ' The arguments are passed in the API's own hue, luminance, saturation order,
                ' which differs from the field order of AHSL.
                ColorRGBToHLS(objARGB.Color, objAHSL.H, objAHSL.L, objAHSL.S)
                objAHSL.A = objARGB.A
            Catch
            End Try
            Return objAHSL
        End Function

        Public Shared Sub WriteRGB(ptrDataOut As IntPtr, ByVal objInAHSL As AHSL)
            ' Write the data out as usual
            Dim objARGB As New ARGB
            ' ColorHLSToRGB returns a colour without alpha, so A must be set after Color is
            ' assigned, or this write would overwrite it.
            objARGB.Color = ColorHLSToRGB(objInAHSL.H, objInAHSL.L, objInAHSL.S)
            objARGB.A = objInAHSL.A
            Marshal.WriteInt32(ptrDataOut, objARGB.Color)
        End Sub
#End Region

    End Class
End Namespace
