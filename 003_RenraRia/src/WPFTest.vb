' Test form that shows a decoded image and text through a WPFDraw helper with GDI+ drawing also
' on. The constructor loads _Image, DrawContent draws the image with the client size as text, and
' PaintContent and Paint add GDI+ rectangles.
Option Strict On
Imports RenraRia.Dialog.Drawing
Imports System.Windows.Media.Imaging
Imports System.IO

Public Class WPFTest

  Public Shared Sub test()
    Dim DAK As New WPFTest

    DAK.ShowDialog()
  End Sub

  Protected WithEvents _WPFDraw As WPFDraw

  Private Sub WPF_DrawContent(sender As Object, e As WPFDraw.WPFPaintEventArgs) Handles _WPFDraw.DrawContent
    Dim tf As New System.Windows.Media.FormattedText(e.Control.ClientRectangle.Width & "y" & e.Control.ClientRectangle.Height, System.Globalization.CultureInfo.CurrentCulture, System.Windows.FlowDirection.LeftToRight, New System.Windows.Media.Typeface("DŶɪͣѭ"), 12, System.Windows.Media.Brushes.Red)

    'Show Width of Text
    Dim I As Double = tf.Width
    If _Image IsNot Nothing Then
      Dim dx As Integer = e.Control.ClientRectangle.Width - _Image.PixelWidth
      ' Shifting the spare width right by one halves it, which centres the image: a client width
      ' of 500 and an image width of 300 give dx 200, so the left edge is 100 past X.
      e.DrawingContext.DrawImage(_Image, New System.Windows.Rect((dx >> 1) + e.Control.ClientRectangle.X, ((e.Control.ClientRectangle.Height - _Image.PixelHeight) >> 1) + e.Control.ClientRectangle.Y, _Image.PixelWidth, _Image.PixelHeight))
    End If

        'Text right Justify on WPF Graphics
    e.DrawingContext.DrawText(tf, New System.Windows.Point(e.Control.ClientRectangle.Width + e.Control.ClientRectangle.X - 0 - I, 50))
    ' Both texts end near the right edge: with width 300, X 10 and text width 40, the first starts
    ' at 270 and this one at 260.
    e.DrawingContext.DrawText(tf, New System.Windows.Point(e.Control.ClientRectangle.Width + e.Control.ClientRectangle.X - tf.Width - e.Control.ClientRectangle.X, 50))
  End Sub


  Protected WithEvents _Image As System.Windows.Media.Imaging.BitmapSource

  Sub New()

    InitializeComponent()

    _WPFDraw = New WPFDraw(Me)
    _WPFDraw.UseAlsoGDIPlus = True

    Dim str1 As FileStream = File.Open("O:\RessourcenAlt\DNG_Recent\RIMG_0013.dng", FileMode.Open, FileAccess.Read)

    ' BitmapCacheOption.OnLoad reads the pixels while decoding, so the stream can be closed right
    ' after Frames(0) is taken.
    Dim dec1 As New WmpBitmapDecoder(str1, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)

    _Image = dec1.Frames(0)
    str1.Close()
    str1.Dispose()

  End Sub

  ''' <summary>
  ''' With this empty override, normal painting does not raise Paint; only the MyBase.OnPaint call
  ''' in WPFDraw_PaintContent does.
  ''' </summary>
  Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
  End Sub

  Private Sub WPFTest_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    e.Graphics.FillRectangle(Brushes.Yellow, 5, 100, 100, 50)
  End Sub

  Private Sub WPFDraw_PaintContent(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles _WPFDraw.PaintContent
    e.Graphics.FillRectangle(Brushes.Orange, 105, 5, 100, 50)
    MyBase.OnPaint(e)
  End Sub
End Class
