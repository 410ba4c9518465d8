' Reads and writes PCX raster images. A 128-byte header is marshalled to and from PCXHeader, the
' encoded pixel bytes follow it, and 8-bit single-plane images may end with a 769-byte palette
' block that starts with byte 0x0C. ReadData splits the incoming buffer into _Header, _ImageData
' and _BigPalette, and the Picture getter decodes _ImageData into a GDI+ bitmap on first use by
' dispatching on compression and bits per plane. The Picture setter works the other way: it
' rebuilds the header from the bitmap's pixel format, picks the palette, and runs an encoder that
' fills _ImageData, after which Data joins header, pixel bytes and palette. Both directions share
' _DPI and record changes through SetChanged.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text
Imports RenraRia.Types

Namespace RenraRia.Picture
  ''' <summary>
  ''' Names Picture as the default member, which reflection and late-bound calls use when no member
  ''' name is given.
  ''' </summary>
  <System.Reflection.DefaultMember("Picture")>
  Public Class PCX
    Implements MetaPicture

#Region " Fields "

    ''' <summary>
    ''' Only the parameterless constructor and ReadData set this to True, so an instance built from
    ''' a bitmap leaves it False. Init returns it, Structure prints "(no data)" while it is False,
    ''' and the DPI getter will only build _DPI from the header once it is True.
    ''' </summary>
    Protected _Init As Boolean = False
    ''' <summary>
    ''' The 128-byte file header. ReadData marshals it in from the first 128 bytes, the Picture
    ''' setter replaces it with a fresh one, and WriteHeaderTo marshals it back out.
    ''' </summary>
    Protected _Header As PCXHeader
    ''' <summary>
    ''' Cached decoded bitmap. Width and Height prefer its size over the header's, and the Picture
    ''' getter returns it directly while its pixel format is defined.
    ''' </summary>
    Protected _Image As System.Drawing.Bitmap
    ''' <summary>
    ''' Accumulated ChangeType flags; SetChanged ORs new flags in and ClearChanges resets them.
    ''' </summary>
    Protected _Changed As ChangeType
    ''' <summary>
    ''' The encoded pixel bytes that sit between the header and the optional palette block, either
    ''' cut from the source or produced by one of the WriteBitmapAs encoders.
    ''' </summary>
    Protected _ImageData As Binary
    ''' <summary>
    ''' 256 three-byte colours, set only for 8-bit single-plane images; when present, Data appends
    ''' 769 bytes and ReadData removes 769 bytes from the pixel data length.
    ''' </summary>
    Protected _BigPalette As PCXHeader.PCXColor()
    ''' <summary>
    ''' Only stored and returned by UseEXIF3UTFTagTypes; nothing else in the class reads it.
    ''' </summary>
    Protected _UseEXIF3UTFTagTypes As Boolean = False
    ''' <summary>
    ''' Collects errors raised by the decoders and the setter, and errors reported by the Binary
    ''' that Data builds.
    ''' </summary>
    Public Property [Error] As New ErrorContainer
    Public Event IsDirty(sender As PCX, Type As ChangeType)
    ''' <summary>
    ''' Set by ErrorReadBinary when a target Binary reports an error while an RLE encoder writes to
    ''' it; the encoders check it after every byte and every row, and restart with a bigger buffer.
    ''' </summary>
    Protected _EncodeError As Boolean
    Private _UseICCProfile As Boolean
    ''' <summary>
    ''' Resolution shared by decoding and encoding: the DPI getter builds it from the header, the
    ''' Picture setter builds it from the bitmap, and the decoders convert it in place to DPI units
    ''' before applying it.
    ''' </summary>
    Private _DPI As DPI

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Goes through the Picture setter, which builds the header and encodes the bitmap at once. An
    ''' unsupported pixel format therefore throws NotSupportedException from this constructor.
    ''' </summary>
    Public Sub New(ByVal image As System.Drawing.Bitmap,
                   Optional ByVal compression As PCXHeader.PCXCompression = PCXHeader.PCXCompression.None,
                   Optional ByVal withAlpha As Boolean = False)
      Me.Picture(compression, withAlpha) = image
    End Sub

    ''' <summary>
    ''' Empty instance with a default header (ID 10, Version_3, no compression) and no pixel data,
    ''' so Picture returns Nothing until a bitmap is assigned.
    ''' </summary>
    Public Sub New()
      Me._Header = New PCXHeader
      Me._Init = True
    End Sub

    ''' <summary>
    ''' Wraps the raw file bytes in a Binary and parses them with ReadData.
    ''' </summary>
    Public Sub New(ByVal data As Byte())
      Me.ReadData(New Binary(data, Nothing, "0", BinaryCharSet.Default, -1))
    End Sub

    ''' <summary>
    ''' Parses an existing Binary; the source must hold at least the 128 header bytes.
    ''' </summary>
    Public Sub New(ByVal data As Binary)
      Me.ReadData(data)
    End Sub

#End Region

#Region " Read/Write Header and Palette "

    ''' <summary>
    ''' Serialises _Header into exactly 128 bytes and writes them at offset 0 of target, which must
    ''' already be large enough; Data resizes it first.
    ''' </summary>
    Private Sub WriteHeaderTo(ByVal target As Binary)
      Dim buffer As Byte() = New Byte(127) {}
      Dim handle As GCHandle
      Try
        ' Tells the host that an abort inside this block could affect other work, because the
        ' buffer is pinned until the Finally runs.
        System.Threading.Thread.BeginCriticalRegion()
        handle = GCHandle.Alloc(buffer, GCHandleType.Pinned)
        Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(buffer, 0)
        ' False because the buffer is fresh managed memory with no earlier structure whose
        ' resources need freeing.
        Marshal.StructureToPtr(Me._Header, ptr, False)
      Finally
        ' Released in Finally so the pin is dropped even if marshalling throws.
        handle.Free()
        System.Threading.Thread.EndCriticalRegion()
      End Try
      ' The header always goes at offset 0; the pixel data that Data writes next starts at 128.
      target.setByteArray(0, buffer, buffer.Length)
    End Sub

    ''' <summary>
    ''' Writes the palette block at offset: one marker byte 0x0C, then 768 colour bytes. Returns the
    ''' result of the final setByteArray, or False when there is no palette to write.
    ''' </summary>
    Private Function WriteBigPaletteTo(ByVal target As Binary, ByVal offset As Integer) As Boolean
      If Me._BigPalette IsNot Nothing Then
        Dim buffer As Byte() = New Byte(767) {}
        Dim handle As GCHandle
        Try
          System.Threading.Thread.BeginCriticalRegion()
          ' The copy reads raw memory from the pinned PCXColor array; this lines up because
          ' PCXColor is three packed bytes, so 256 entries fill exactly the 768-byte buffer.
          handle = GCHandle.Alloc(Me._BigPalette, GCHandleType.Pinned)
          Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(Me._BigPalette, 0)
          Marshal.Copy(ptr, buffer, 0, buffer.Length)
        Finally
          handle.Free()
          System.Threading.Thread.EndCriticalRegion()
        End Try
        ' ReadData recognises the palette block only by this marker, found 769 bytes before the
        ' end of the file.
        target.setByte(offset, &HC)
        offset += 1
        Return target.setByteArray(offset, buffer, buffer.Length)
      End If
      Return False
    End Function

    ''' <summary>
    ''' Splits a complete file into header, pixel data and optional palette, and marks the instance
    ''' initialised. No pixels are decoded here; that waits for the Picture getter.
    ''' </summary>
    Private Sub ReadData(ByVal source As Binary)
      ' The first 128 bytes are taken as the header whatever the file holds; ID and Version are
      ' not checked.
      Dim headerBytes As Byte() = source.getByteArray(0, 128)
      Dim dataLength As Integer
      Dim handle As GCHandle
      Try
        handle = GCHandle.Alloc(headerBytes, GCHandleType.Pinned)
        Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(headerBytes, 0)
        Me._Header = New PCXHeader
        ' Fills the already created class instance field by field from the pinned bytes, which is
        ' why _Header is assigned first.
        Marshal.PtrToStructure(ptr, Me._Header)
      Finally
        handle.Free()
      End Try
      ' A trailing palette is looked for only in one-plane, 8-bit files whose PaletteInfo is not
      ' Gray, and only if the byte 769 from the end is 0x0C. In every other case, including Gray
      ' files that carry a trailer, those last bytes stay part of the pixel data.
      If Me._Header.Planes = 1 AndAlso
         Me._Header.BitsPerPlane = 8 AndAlso
         Me._Header.PaletteInfo <> PCXHeader.PCXPaletteInfo.Gray AndAlso
         source.getByte(source.Count - 769) = &HC Then 'Palette present
        ' Upper bound 255 gives 256 colours, which is 768 bytes.
        Me._BigPalette = New PCXHeader.PCXColor(255) {}
        Try
          handle = GCHandle.Alloc(Me._BigPalette, GCHandleType.Pinned)
          Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(Me._BigPalette, 0)
          ' Copies the last 768 bytes of the source, the ones after the marker, straight into the
          ' pinned colour array.
          Marshal.Copy(source.getByteArray(source.Count - 768, -1), 0, ptr, 768)
        Finally
          handle.Free()
        End Try
      End If
      ' Example: a 10897-byte file with a palette gives 10897 - 128 - 769 = 10000 bytes of pixel
      ' data starting at offset 128.
      dataLength = source.Count - 128
      If Me._BigPalette IsNot Nothing Then
        dataLength -= 769
      End If
      ' Keeps only the encoded pixel bytes; decoding later reads them from offset 0.
      Me._ImageData = source.getSubBinary(128, dataLength, "0", Nothing)
      Me._Init = True
    End Sub

    ''' <summary>
    ''' Builds a complete file: the header at 0, the pixel bytes at 128, then the palette block when
    ''' _BigPalette is set. It needs _ImageData, which an instance from the parameterless
    ''' constructor lacks until a bitmap is assigned.
    ''' </summary>
    Public Function Data() As Binary
      Dim size As Integer = 128 + Me._ImageData.Count
      Dim offset As Integer
      Dim result As New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
      ' Copies the current resolution into the header at write time, so a later DPI assignment is
      ' reflected in the output. CUShort rounds each value to a whole number and throws
      ' OverflowException above 65535.
      If Me._DPI IsNot Nothing Then
        Me._Header.XResolution = CUShort(Me._DPI.XResolution.ToDouble())
        Me._Header.YResolution = CUShort(Me._DPI.YResolution.ToDouble())
      End If
      If Me._BigPalette IsNot Nothing Then
        ' One marker byte plus 768 palette bytes.
        size += 769
      End If
      ' Sized before writing, because the header, the data and the palette are each placed at
      ' fixed offsets.
      result.Resize(size)
      Me.WriteHeaderTo(result)
      offset = 128
      result.setByteArray(offset, Me._ImageData.toArray(), -1)
      offset += Me._ImageData.Count
      ' Here offset equals 128 plus the pixel byte count, which is where the marker byte goes.
      If Me._BigPalette IsNot Nothing Then
        Me.WriteBigPaletteTo(result, offset)
      End If
      ' Errors that the Binary collected while being written are copied to this object's Error so
      ' callers see them in one place.
      If result.Error.Count() > 0 Then
        Me.Error.Add(result.Error)
      End If
      Return result
    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' Decodes lazily. A cached bitmap with a defined pixel format is returned as it is; otherwise
    ''' the header selects a decoder, which stores its result in _Image. Compression or bit depths
    ''' that no Case matches, such as 2 bits per plane, return _Image unchanged without raising an
    ''' error.
    ''' </summary>
    Public ReadOnly Property Picture As System.Drawing.Bitmap
      Get
        If Me._Image IsNot Nothing AndAlso Me._Image.PixelFormat <> PixelFormat.Undefined Then
          Return Me._Image
        End If
        ' Nothing when there is no encoded data to decode, for example after the parameterless
        ' constructor.
        If Me._ImageData Is Nothing OrElse Me._Header Is Nothing Then
          Return Nothing
        End If
        Select Case Me._Header.Compression
          Case PCXHeader.PCXCompression.None
            Select Case Me._Header.BitsPerPlane
              Case 8
                Me.ReadAsNoCompressed8()
              Case 4
                Me.ReadAsNoCompressed4()
              Case 1
                Me.ReadAsNoCompressed1()
            End Select
          Case PCXHeader.PCXCompression.RLE
            Select Case Me._Header.BitsPerPlane
              Case 8
                Me.ReadAsRLECompressed8()
              Case 4
                Me.ReadAsRLECompressed4()
              Case 1
                Me.ReadAsRLECompressed1()
            End Select
        End Select
        Return Me._Image
      End Get
    End Property

    ''' <summary>
    ''' Handles 1 bit per plane. One plane gives a two-colour 1bpp bitmap filled row by row; four
    ''' planes are merged into 4bpp indices, each plane supplying one bit of every pixel. Other
    ''' plane counts raise NotSupportedFormat.
    ''' </summary>
    Private Sub ReadAsNoCompressed1()
      Select Case Me._Header.Planes
        Case 1
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format1bppIndexed)
          Dim pal As ColorPalette = bmp.Palette
          ' Header palette entries 0 and 1 become the two bitmap colours; a bitmap's palette is a
          ' copy, so it is assigned back afterwards.
          Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
          pal.Entries(0) = headerPalette(0).toColor()
          pal.Entries(1) = headerPalette(1).toColor()
          bmp.Palette = pal
          ' Reading the DPI property here may create _DPI from the header first. A resolution held
          ' in dots per metre is converted in place, so _DPI keeps the new unit afterwards.
          If Me.DPI IsNot Nothing Then
            If Me._DPI.Unit = DPIUnit.DPM Then
              Me._DPI.ConvertTo(DPIUnit.DPI)
            End If
            bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            ' One row of the locked bitmap. GDI+ aligns rows to 4 bytes, so for a width of 100 the
            ' stride is 16 while the file's BytesPerLine is usually 14.
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride - 1) {}
            Dim srcPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            For row As Integer = 0 To Me.Height() - 1
              ' At most min(bytesPerLine, buffer length) bytes are taken from srcPos, so file
              ' padding beyond the stride is never copied into the bitmap.
              Me._ImageData.WriteToByteArray(lineBuffer, 0, srcPos, Math.Min(bytesPerLine, lineBuffer.Length))
              Marshal.Copy(lineBuffer, 0, dest, Math.Min(bytesPerLine, stride))
              ' Always advances by the full file row, so each row starts at a multiple of
              ' BytesPerLine however much was copied.
              srcPos += bytesPerLine
              dest = dest + stride
            Next
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case 4
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format4bppIndexed)
          ' Version_2_5 and Version_2_8 files get the fixed EGAPalette instead of the header
          ' colours; other versions use a grey ramp when PaletteInfo is Gray and the 16 header
          ' colours otherwise. No resolution is applied in this branch.
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_5, PCXHeader.PCXVersion.Version_2_8}
          If versions.Contains(Me._Header.Version) Then
            bmp.Palette = EGAPalette(bmp.Palette)
          Else
            Select Case Me._Header.PaletteInfo
              Case PCXHeader.PCXPaletteInfo.Gray
                bmp.Palette = Gray16Palette(bmp.Palette)
              Case Else
                Dim pal As ColorPalette = bmp.Palette
                Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
                For i As Integer = 0 To 15
                  pal.Entries(i) = headerPalette(i).toColor()
                Next i
                bmp.Palette = pal
            End Select
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            ' Slack of Planes * 8 bytes past the stride, because every source byte expands into
            ' four output bytes and the last plane bytes of a row can reach beyond the stride.
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride + Me._Header.Planes * 8 - 1) {}
            Dim srcPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            For row As Integer = 0 To Me.Height() - 1
              ' Cleared each row because pixels are assembled by ORing one bit from each plane
              ' into the same bytes.
              Array.Clear(lineBuffer, 0, lineBuffer.Length)
              For plane As Integer = 0 To Me._Header.Planes - 1
                ' Plane p starts writing at output byte p >> 1, so planes 0 and 1 start at byte 0
                ' and planes 2 and 3 at byte 1.
                Dim dst As Integer = plane >> 1
                For col As Integer = 0 To bytesPerLine - 1
                  Dim value As Byte = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  Dim mask As Byte = &H80
                  ' Each pass takes two adjacent source bits: the first goes to the high nibble
                  ' and the second to the low nibble, both at bit position plane. Example for
                  ' plane 0 with value &HA0: bits 7 and 6 give output 0x10, bits 5 and 4 give
                  ' 0x10, and the next two outputs stay 0.
                  For bit As Integer = 7 To 0 Step -2
                    lineBuffer(dst) = lineBuffer(dst) Or ((((value And mask) >> bit) << plane) << 4)
                    mask >>= 1
                    lineBuffer(dst) = lineBuffer(dst) Or (((value And mask) >> (bit - 1)) << plane)
                    mask >>= 1
                    dst += 1
                  Next
                Next col
              Next plane
              ' Copies a whole stride, so the slack bytes past the stride are dropped.
              Marshal.Copy(lineBuffer, 0, dest, stride)
              dest = dest + stride
            Next row
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case Else
          ' The error is recorded and _Image is left as it was, so the getter returns it
          ' unchanged.
          Me.Error.Raise(CInt(ErrorNo.NotSupportedFormat), "Not supported format", "Built-in color palettes are supported for", "Planes: " & Me._Header.Planes)
      End Select
    End Sub

    ''' <summary>
    ''' Handles 4 bits per plane. One plane is already packed two pixels per byte and is copied row
    ''' by row into a 4bpp bitmap. Three or four planes build a 24bpp or 32bpp bitmap from 2-bit
    ''' fields, and any other count raises NotSupportedFormat with _Image cleared.
    ''' </summary>
    Private Sub ReadAsNoCompressed4()
      Select Case Me._Header.Planes
        Case 1
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format4bppIndexed)
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_5, PCXHeader.PCXVersion.Version_2_8}
          If versions.Contains(Me._Header.Version) Then
            bmp.Palette = EGAPalette(bmp.Palette)
          Else
            Select Case Me._Header.PaletteInfo
              Case PCXHeader.PCXPaletteInfo.Gray
                bmp.Palette = Gray16Palette(bmp.Palette)
              Case Else
                Dim pal As ColorPalette = bmp.Palette
                Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
                For i As Integer = 0 To 15
                  pal.Entries(i) = headerPalette(i).toColor()
                Next i
                bmp.Palette = pal
            End Select
          End If
          If Me.DPI IsNot Nothing Then
            If Me._DPI.Unit = DPIUnit.DPM Then
              Me._DPI.ConvertTo(DPIUnit.DPI)
            End If
            bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride - 1) {}
            Dim srcPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            For row As Integer = 0 To Me.Height() - 1
              Me._ImageData.WriteToByteArray(lineBuffer, 0, srcPos, Math.Min(bytesPerLine, lineBuffer.Length))
              Marshal.Copy(lineBuffer, 0, dest, Math.Min(bytesPerLine, stride))
              srcPos += bytesPerLine
              dest = dest + stride
            Next
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case Else
          Dim rgbBmp As Bitmap
          Select Case Me._Header.Planes
            Case 3
              rgbBmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format24bppRgb)
            Case 4
              rgbBmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format32bppArgb)
            Case Else
              Me.Error.Raise(CInt(ErrorNo.NotSupportedFormat), "Not supported format", "Built-in color palettes are supported for", "Planes: " & Me._Header.Planes)
              Me._Image = Nothing
              Exit Sub
          End Select
          Dim rgbData As BitmapData = rgbBmp.LockBits(New Rectangle(0, 0, rgbBmp.Width, rgbBmp.Height), ImageLockMode.ReadWrite, rgbBmp.PixelFormat)
          Try
            System.Threading.Thread.BeginCriticalRegion()
            ' Slack of Planes * 8 bytes past the stride, because each source byte produces four
            ' samples spaced planeCount bytes apart.
            Dim lineBuffer As Byte() = New Byte(rgbData.Stride + Me._Header.Planes * 8 - 1) {}
            Dim srcPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = rgbData.Scan0
            Dim stride As Integer = rgbData.Stride
            ' GDI+ stores pixels as B, G, R, A in memory, so file plane 0 is written at byte
            ' offset 2 (red), plane 1 at 1, plane 2 at 0 and plane 3 at 3 (alpha).
            Dim planeOrder As Integer() = New Integer(3) {}
            Dim planeCount As Integer = Me._Header.Planes
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
            planeOrder(3) = 3
            For row As Integer = 0 To Me.Height() - 1
              For plane As Integer = 0 To Me._Header.Planes - 1
                Dim dst As Integer = planeOrder(plane)
                For col As Integer = 0 To bytesPerLine - 1
                  Dim value As Byte = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  ' Splits a source byte into four 2-bit fields from the top down, each moved into
                  ' the top two bits of its own sample. Example: &HE4 becomes 0xC0, 0x80, 0x40 and
                  ' 0x00 in four successive pixels of the plane's channel.
                  Dim mask As Byte = &HC0
                  For bit As Integer = 6 To 0 Step -2
                    lineBuffer(dst) = ((value And mask) >> bit) << 6
                    mask >>= 2
                    ' Stepping by planeCount moves to the same channel of the next pixel, 3 bytes
                    ' for 24bpp and 4 for 32bpp.
                    dst += planeCount
                  Next
                Next col
              Next plane
              Marshal.Copy(lineBuffer, 0, dest, stride)
              dest = dest + stride
            Next row
          Finally
            rgbBmp.UnlockBits(rgbData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = rgbBmp
      End Select
    End Sub

    ''' <summary>
    ''' Decodes each plane into its own 8bpp indexed bitmap by copying lineWidth bytes per row (the
    ''' width rounded up to even). One plane becomes the image directly; with more, the first three
    ''' are drawn onto a 24bpp bitmap through colour matrices.
    ''' </summary>
    Private Sub ReadAsNoCompressed8Planes()
      Dim planes As Bitmap() = New Bitmap(Me._Header.Planes - 1) {}
      Dim lineWidth As Integer = Me.Width()
      ' Width rounded up to an even count of bytes per plane row, for example 101 becomes 102.
      If (lineWidth And 1) = 1 Then
        lineWidth += 1
      End If
      For i As Integer = 0 To planes.GetUpperBound(0)
        Dim planeBmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format8bppIndexed)
        Dim bmpData As BitmapData = Nothing
        Dim srcPos As Integer = 0
        If Me._DPI IsNot Nothing Then
          If Me._DPI.Unit = DPIUnit.DPM Then
            Me._DPI.ConvertTo(DPIUnit.DPI)
          End If
          planeBmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
        End If
        With planeBmp.Palette
          If Me._BigPalette IsNot Nothing Then
            For c As Integer = 0 To 255
              .Entries(c) = Me._BigPalette(c).toColor()
            Next
          Else
            For c As Integer = 0 To 255
              .Entries(c) = Color.FromArgb(c, c, c)
            Next
          End If
        End With
        Try
          System.Threading.Thread.BeginCriticalRegion()
          bmpData = planeBmp.LockBits(New Rectangle(0, 0, planeBmp.Width, planeBmp.Height), ImageLockMode.ReadWrite, planeBmp.PixelFormat)
          Dim stride As Integer = bmpData.Stride
          Dim dest As IntPtr = bmpData.Scan0
          For row As Integer = 0 To Me.Height() - 1
            Marshal.Copy(Me._ImageData.getByteArray(srcPos, lineWidth), 0, dest, lineWidth)
            srcPos += lineWidth
            dest = dest + stride
          Next
        Finally
          planeBmp.UnlockBits(bmpData)
          System.Threading.Thread.EndCriticalRegion()
        End Try
        planes(i) = planeBmp
      Next
      ' With a single plane that plane bitmap itself becomes the image.
      If planes.Length = 1 Then
        Me._Image = planes(0)
        planes(0) = Nothing
        planes = Nothing
      Else
        Me._Image = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format24bppRgb)
        If Me._DPI IsNot Nothing Then
          If Me._DPI.Unit = DPIUnit.DPM Then
            Me._DPI.ConvertTo(DPIUnit.DPI)
          End If
          Me._Image.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
        End If
        Dim rect As New Rectangle(0, 0, Me._Image.Width, Me._Image.Height)
        Using attributes As New ImageAttributes
          Using g As Graphics = Graphics.FromImage(Me._Image)
            g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver
            ' Keeps the red input channel and alpha and zeroes green and blue; the two matrices
            ' that follow do the same for green and for blue.
            Dim matrix As New ColorMatrix(New Single()() {
              New Single() {1, 0, 0, 0, 0},
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 0, 0, 1, 0},
              New Single() {0, 0, 0, 0, 1}})
            attributes.SetColorMatrix(matrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            g.DrawImage(planes(0), rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, attributes)
            matrix = New ColorMatrix(New Single()() {
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 1, 0, 0, 0},
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 0, 0, 1, 0},
              New Single() {0, 0, 0, 0, 1}})
            attributes.SetColorMatrix(matrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            g.DrawImage(planes(1), rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, attributes)
            matrix = New ColorMatrix(New Single()() {
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 0, 0, 0, 0},
              New Single() {0, 0, 1, 0, 0},
              New Single() {0, 0, 0, 1, 0},
              New Single() {0, 0, 0, 0, 1}})
            attributes.SetColorMatrix(matrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            g.DrawImage(planes(2), rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, attributes)
          End Using
        End Using
      End If
      For i As Integer = 0 To planes.GetUpperBound(0)
        planes(i).Dispose()
      Next
      planes = Nothing
    End Sub

    ''' <summary>
    ''' Decodes uncompressed 8-bit data. A row holds Planes blocks of BytesPerLine bytes, which are
    ''' interleaved into the bitmap's pixel order. One plane gives an 8bpp indexed bitmap, three
    ''' planes 24bpp and four planes 32bpp; any other count returns at once, leaving _Image as it
    ''' was and raising no error.
    ''' </summary>
    Private Sub ReadAsNoCompressed8()
      Dim bmpData As BitmapData
      Dim bmp As Bitmap
      Dim bytesPerLine As Integer = Me._Header.BytesPerLine
      Select Case Me._Header.Planes
        Case 1
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format8bppIndexed)
          ' For Version_2_8 and Windows files the bitmap keeps its default 256-colour palette.
          ' Other versions use _BigPalette when the file had one and a grey ramp otherwise.
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_8, PCXHeader.PCXVersion.Windows}
          If Not versions.Contains(Me._Header.Version) Then
            Dim pal As ColorPalette = bmp.Palette
            If Me._BigPalette IsNot Nothing Then
              For i As Integer = 0 To 255
                pal.Entries(i) = Me._BigPalette(i).toColor()
              Next i
            Else
              For i As Integer = 0 To 255
                pal.Entries(i) = Color.FromArgb(i, i, i)
              Next i
            End If
            bmp.Palette = pal
          End If
        Case 3
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format24bppRgb)
        Case 4
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format32bppArgb)
        Case Else
          Exit Sub
      End Select
      If Me.DPI IsNot Nothing Then
        If Me._DPI.Unit = DPIUnit.DPM Then
          Me._DPI.ConvertTo(DPIUnit.DPI)
        End If
        bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
      End If
      bmpData = Nothing
      Try
        Dim srcPos As Integer = 0
        System.Threading.Thread.BeginCriticalRegion()
        bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
        ' Maps file planes to byte offsets inside a pixel; one plane goes straight to offset 0,
        ' and three or four planes use the B, G, R, A memory order of GDI+.
        Dim planeOrder As Integer() = New Integer(Me._Header.Planes - 1) {}
        Dim planeCount As Integer = Me._Header.Planes
        Select Case Me._Header.Planes
          Case 1
            planeOrder(0) = 0
          Case 3
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
          Case 4
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
            planeOrder(3) = 3
          Case Else
            Exit Sub
        End Select
        Dim stride As Integer = bmpData.Stride
        Dim dest As IntPtr = bmpData.Scan0
        ' 16 bytes of slack for the padding sample of each plane, which lands just past the last
        ' pixel when BytesPerLine exceeds the width by one.
        Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
        For row As Integer = 0 To Me.Height() - 1
          Dim linePos As Integer = 0
          For plane As Integer = 0 To Me._Header.Planes - 1
            Dim dst As Integer = planeOrder(plane)
            linePos = 0
            ' Example with 3 planes, width 2 and BytesPerLine 2: the source row R0 R1 G0 G1 B0 B1
            ' becomes B0 G0 R0 B1 G1 R1 in lineBuffer. If the data runs out, the rest of the row
            ' keeps the previous row's bytes, since lineBuffer is not cleared.
            Do While srcPos < Me._ImageData.Count
              Dim value As Byte = Me._ImageData.getByte(srcPos)
              lineBuffer(dst) = value
              dst += planeCount
              linePos += 1
              srcPos += 1
              If linePos >= bytesPerLine Then
                Exit Do
              End If
            Loop
          Next plane
          Marshal.Copy(lineBuffer, 0, dest, stride)
          dest = dest + stride
        Next row
      Finally
        bmp.UnlockBits(bmpData)
        System.Threading.Thread.EndCriticalRegion()
      End Try
      Me._Image = bmp
    End Sub

    ''' <summary>
    ''' Decodes run-length data with 1 bit per plane. A byte of 192 or more is a run code whose low
    ''' six bits (0 to 63) count repeats of the next byte; any smaller byte is one literal byte. One
    ''' plane fills a 1bpp bitmap, four planes OR bits into 4bpp indices, and other counts raise
    ''' NotSupportedFormat.
    ''' </summary>
    Private Sub ReadAsRLECompressed1()
      Dim value As Byte
      Dim runLeft As Integer
      Dim planeByte As Byte
      Select Case Me._Header.Planes
        Case 1
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format1bppIndexed)
          Dim pal As ColorPalette = bmp.Palette
          Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
          pal.Entries(0) = headerPalette(0).toColor()
          pal.Entries(1) = headerPalette(1).toColor()
          bmp.Palette = pal
          If Me.DPI IsNot Nothing Then
            If Me._DPI.Unit = DPIUnit.DPM Then
              Me._DPI.ConvertTo(DPIUnit.DPI)
            End If
            bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride - 1) {}
            Dim srcPos As Integer = 0
            Dim dstPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            Dim lastByte As Integer = bytesPerLine - 1
            For row As Integer = 0 To Me.Height() - 1
              dstPos = 0
              ' A run that crossed the previous row's end is replayed at the start of this row,
              ' using the count saved in runLeft and the byte still held in value.
              If runLeft > 0 Then
                For i As Integer = 0 To runLeft - 1
                  lineBuffer(dstPos) = value
                  dstPos += 1
                Next
                runLeft = 0
              End If
              Do While srcPos < Me._ImageData.Count
                value = Me._ImageData.getByte(srcPos)
                srcPos += 1
                If value >= 192 Then ' coded as run
                  Dim runLength As Integer = value - 192
                  value = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  ' A run that reaches past the row end fills the row to its last byte, stores a
                  ' count in runLeft for the next row, and ends the row.
                  If dstPos + runLength > bytesPerLine Then ' encodes past end of line
                    For i As Integer = dstPos To lastByte
                      lineBuffer(i) = value
                      dstPos += 1
                    Next
                    runLeft = runLength - (bytesPerLine - dstPos)
                    Exit Do
                  Else ' encodes within line
                    For i As Integer = 0 To runLength - 1
                      lineBuffer(dstPos) = value
                      dstPos += 1
                    Next
                  End If
                Else ' single pixel
                  lineBuffer(dstPos) = value
                  dstPos += 1
                End If
                ' The row is complete once dstPos passes the last file byte of the line.
                If dstPos > lastByte Then
                  Exit Do
                End If
              Loop
              Marshal.Copy(lineBuffer, 0, dest, Math.Min(bytesPerLine, stride))
              dest = dest + stride
            Next row
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case 4
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format4bppIndexed)
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_5, PCXHeader.PCXVersion.Version_2_8}
          If versions.Contains(Me._Header.Version) Then
            bmp.Palette = EGAPalette(bmp.Palette)
          Else
            Select Case Me._Header.PaletteInfo
              Case PCXHeader.PCXPaletteInfo.Gray
                bmp.Palette = Gray16Palette(bmp.Palette)
              Case Else
                Dim pal As ColorPalette = bmp.Palette
                Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
                For i As Integer = 0 To 15
                  pal.Entries(i) = headerPalette(i).toColor()
                Next i
                bmp.Palette = pal
            End Select
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride + Me._Header.Planes * 8 - 1) {}
            Dim srcPos As Integer = 0
            ' lineLength counts file bytes for all planes of a row: BytesPerLine * Planes.
            Dim lineLength As Integer = Me._Header.BytesPerLine * Me._Header.Planes
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            Dim lastIndex As Integer = lineLength - 1
            For row As Integer = 0 To Me.Height() - 1
              Array.Clear(lineBuffer, 0, lineBuffer.Length)
              Dim planeRunLeft As Integer = 0
              For plane As Integer = 0 To Me._Header.Planes - 1
                ' Every plane starts again at output byte 0, because each plane adds its own bit
                ' to the same 4bpp bytes through OR.
                Dim dst As Integer = 0
                If planeRunLeft > 0 Then
                  Do
                    For i As Integer = 0 To planeRunLeft - 1
                      Dim mask As Byte = &H80
                      For bit As Integer = 7 To 0 Step -2
                        lineBuffer(dst) = lineBuffer(dst) Or ((((planeByte And mask) >> bit) << plane) << 4)
                        mask >>= 1
                        lineBuffer(dst) = lineBuffer(dst) Or (((planeByte And mask) >> (bit - 1)) << plane)
                        mask >>= 1
                        dst += 1
                      Next
                    Next
                  Loop While planeRunLeft <> 0
                  planeRunLeft = 0
                End If
                Do While srcPos < Me._ImageData.Count
                  planeByte = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  ' Runs and literals both expand as in the uncompressed decoder: each decoded
                  ' byte adds bit position plane to both nibbles of four successive output bytes.
                  If planeByte >= 192 Then ' coded as run
                    Dim runLength As Integer = planeByte - 192
                    planeByte = Me._ImageData.getByte(srcPos)
                    srcPos += 1
                    If dst + runLength > lineLength Then ' encodes past end of line
                      For i As Integer = dst To lastIndex
                        Dim mask As Byte = &H80
                        For bit As Integer = 7 To 0 Step -2
                          lineBuffer(dst) = lineBuffer(dst) Or ((((planeByte And mask) >> bit) << plane) << 4)
                          mask >>= 1
                          lineBuffer(dst) = lineBuffer(dst) Or (((planeByte And mask) >> (bit - 1)) << plane)
                          mask >>= 1
                          dst += 1
                        Next
                      Next
                      planeRunLeft = runLength - Math.Max(lineLength - dst, runLength)
                      Exit Do
                    Else ' encodes within line
                      For i As Integer = 0 To runLength - 1
                        Dim mask As Byte = &H80
                        For bit As Integer = 7 To 0 Step -2
                          lineBuffer(dst) = lineBuffer(dst) Or ((((planeByte And mask) >> bit) << plane) << 4)
                          mask >>= 1
                          lineBuffer(dst) = lineBuffer(dst) Or (((planeByte And mask) >> (bit - 1)) << plane)
                          mask >>= 1
                          dst += 1
                        Next
                      Next
                    End If
                  Else ' single pixel
                    Dim mask As Byte = &H80
                    For bit As Integer = 7 To 0 Step -2
                      lineBuffer(dst) = lineBuffer(dst) Or ((((planeByte And mask) >> bit) << plane) << 4)
                      mask >>= 1
                      lineBuffer(dst) = lineBuffer(dst) Or (((planeByte And mask) >> (bit - 1)) << plane)
                      mask >>= 1
                      dst += 1
                    Next
                  End If
                  ' The plane ends once dst passes lastIndex, and the next plane begins at the
                  ' next source byte.
                  If dst > lastIndex Then
                    Exit Do
                  End If
                Loop
              Next plane
              Marshal.Copy(lineBuffer, 0, dest, stride)
              dest = dest + stride
            Next row
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case Else
          Me.Error.Raise(CInt(ErrorNo.NotSupportedFormat), "Not supported format", "Built-in color palettes are supported for", "Planes: " & Me._Header.Planes)
      End Select
    End Sub

    ''' <summary>
    ''' Decodes run-length data with 4 bits per plane. One plane is packed two pixels per byte and
    ''' fills a 4bpp bitmap; three or four planes expand run bytes into 2-bit fields of a 24bpp or
    ''' 32bpp bitmap. runLeft and value persist across planes and rows.
    ''' </summary>
    Private Sub ReadAsRLECompressed4()
      Dim value As Byte
      Dim runLeft As Integer
      Select Case Me._Header.Planes
        Case 1
          Dim bmp As New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format4bppIndexed)
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_5, PCXHeader.PCXVersion.Version_2_8}
          If versions.Contains(Me._Header.Version) Then
            bmp.Palette = EGAPalette(bmp.Palette)
          Else
            Select Case Me._Header.PaletteInfo
              Case PCXHeader.PCXPaletteInfo.Gray
                bmp.Palette = Gray16Palette(bmp.Palette)
              Case Else
                Dim pal As ColorPalette = bmp.Palette
                Dim headerPalette As PCXHeader.PCXColor() = Me._Header.Palette
                For i As Integer = 0 To 15
                  pal.Entries(i) = headerPalette(i).toColor()
                Next i
                bmp.Palette = pal
            End Select
          End If
          If Me.DPI IsNot Nothing Then
            If Me._DPI.Unit = DPIUnit.DPM Then
              Me._DPI.ConvertTo(DPIUnit.DPI)
            End If
            bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
          End If
          Dim bmpData As BitmapData = Nothing
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
            Dim lineBuffer As Byte() = New Byte(bmpData.Stride - 1) {}
            Dim srcPos As Integer = 0
            Dim dstPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = bmpData.Scan0
            Dim stride As Integer = bmpData.Stride
            Dim lastByte As Integer = bytesPerLine - 1
            For row As Integer = 0 To Me.Height() - 1
              dstPos = 0
              Do While srcPos < Me._ImageData.Count
                Dim pixel As Byte = Me._ImageData.getByte(srcPos)
                srcPos += 1
                If pixel >= 192 Then ' coded as run
                  Dim runLength As Integer = pixel - 192
                  pixel = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  ' Here a run that reaches past the row end is cut at the last byte, and its
                  ' remainder is not carried into the next row.
                  If dstPos + runLength > bytesPerLine Then ' encodes past end of line
                    For i As Integer = dstPos To lastByte
                      lineBuffer(i) = pixel
                      dstPos += 1
                    Next
                    Exit Do
                  Else ' encodes within line
                    For i As Integer = 0 To runLength - 1
                      lineBuffer(dstPos) = pixel
                      dstPos += 1
                    Next
                  End If
                Else ' single pixel
                  lineBuffer(dstPos) = pixel
                  dstPos += 1
                End If
                If dstPos > lastByte Then
                  Exit Do
                End If
              Loop
              ' At most min(bytesPerLine, stride) bytes are copied, so file padding beyond the
              ' bitmap row is dropped.
              Marshal.Copy(lineBuffer, 0, dest, Math.Min(bytesPerLine, stride))
              dest = dest + stride
            Next row
          Finally
            bmp.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = bmp
        Case Else
          Dim rgbBmp As Bitmap
          Select Case Me._Header.Planes
            Case 3
              rgbBmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format24bppRgb)
            Case 4
              rgbBmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format32bppArgb)
            Case Else
              Me.Error.Raise(CInt(ErrorNo.NotSupportedFormat), "Not supported format", "Built-in color palettes are supported for", "Planes: " & Me._Header.Planes)
              Me._Image = Nothing
              Exit Sub
          End Select
          Dim rgbData As BitmapData = rgbBmp.LockBits(New Rectangle(0, 0, rgbBmp.Width, rgbBmp.Height), ImageLockMode.ReadWrite, rgbBmp.PixelFormat)
          Try
            System.Threading.Thread.BeginCriticalRegion()
            Dim lineBuffer As Byte() = New Byte(rgbData.Stride + (Me._Header.Planes << 3) - 1) {}
            Dim srcPos As Integer = 0
            Dim bytesPerLine As Integer = Me._Header.BytesPerLine
            Dim dest As IntPtr = rgbData.Scan0
            Dim stride As Integer = rgbData.Stride
            Dim lastByte As Integer = bytesPerLine - 1
            Dim planeOrder As Integer() = New Integer(3) {}
            Dim planeCount As Integer = Me._Header.Planes
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
            planeOrder(3) = 3
            For row As Integer = 0 To Me.Height() - 1
              For plane As Integer = 0 To Me._Header.Planes - 1
                Dim dst As Integer = planeOrder(plane)
                ' A count left over from the previous plane is replayed with the saved value,
                ' using the same 2-bit expansion.
                If runLeft > 0 Then
                  For i As Integer = 0 To runLeft - 1
                    Dim mask As Byte = &HC0
                    For bit As Integer = 6 To 0 Step -2
                      lineBuffer(dst) = ((value And mask) >> bit) << 6
                      mask >>= 2
                      dst += planeCount
                    Next
                  Next
                  runLeft = 0
                End If
                Do While srcPos < Me._ImageData.Count
                  value = Me._ImageData.getByte(srcPos)
                  srcPos += 1
                  ' A run byte is split into four 2-bit fields as in the uncompressed 3- and
                  ' 4-plane decoder, written planeCount bytes apart; a literal byte is stored as
                  ' it is in a single sample.
                  If value >= 192 Then ' coded as run
                    Dim runLength As Integer = value - 192
                    value = Me._ImageData.getByte(srcPos)
                    srcPos += 1
                    If dst + runLength > bytesPerLine Then ' encodes past end of line
                      For i As Integer = dst To lastByte
                        Dim mask As Byte = &HC0
                        For bit As Integer = 6 To 0 Step -2
                          lineBuffer(dst) = ((value And mask) >> bit) << 6
                          mask >>= 2
                          dst += planeCount
                        Next
                      Next
                      runLeft = runLength - (bytesPerLine - dst)
                      Exit Do
                    Else ' encodes within line
                      For i As Integer = 0 To runLength - 1
                        Dim mask As Byte = &HC0
                        For bit As Integer = 6 To 0 Step -2
                          lineBuffer(dst) = ((value And mask) >> bit) << 6
                          mask >>= 2
                          dst += planeCount
                        Next
                      Next
                    End If
                  Else ' single pixel
                    lineBuffer(dst) = value
                    dst += planeCount
                  End If
                  ' dst holds a byte offset into the interleaved row but is compared with the
                  ' file's per-plane byte count, so a plane ends when dst passes BytesPerLine - 1.
                  If dst > lastByte Then
                    Exit Do
                  End If
                Loop
              Next plane
              Marshal.Copy(lineBuffer, 0, dest, stride)
              dest = dest + stride
            Next row
          Finally
            rgbBmp.UnlockBits(rgbData)
            System.Threading.Thread.EndCriticalRegion()
          End Try
          Me._Image = rgbBmp
      End Select
    End Sub

    ''' <summary>
    ''' Decodes run-length 8-bit data into the same bitmap formats as the uncompressed 8-bit
    ''' decoder. Example: the bytes C3 7F 12 give three samples of 0x7F, then one sample of 0x12. A
    ''' literal of 192 or more must therefore be written as a run of one (C1 xx), which the encoders
    ''' do. linePos counts samples within the current plane, and runLeft carries a run across a
    ''' plane boundary.
    ''' </summary>
    Private Sub ReadAsRLECompressed8()
      Dim value As Byte
      Dim runLeft As Integer
      Dim bmpData As BitmapData
      Dim bmp As Bitmap
      Dim bytesPerLine As Integer = Me._Header.BytesPerLine
      Select Case Me._Header.Planes
        Case 1
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format8bppIndexed)
          Dim versions As PCXHeader.PCXVersion() = {PCXHeader.PCXVersion.Version_2_8, PCXHeader.PCXVersion.Windows}
          If Not versions.Contains(Me._Header.Version) Then
            Dim pal As ColorPalette = bmp.Palette
            If Me._BigPalette IsNot Nothing Then
              For i As Integer = 0 To 255
                pal.Entries(i) = Me._BigPalette(i).toColor()
              Next i
            Else
              For i As Integer = 0 To 255
                pal.Entries(i) = Color.FromArgb(i, i, i)
              Next i
            End If
            bmp.Palette = pal
          End If
        Case 3
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format24bppRgb)
        Case 4
          bmp = New Bitmap(Me.Width(), Me.Height(), PixelFormat.Format32bppArgb)
        Case Else
          Exit Sub
      End Select
      If Me.DPI IsNot Nothing Then
        If Me._DPI.Unit = DPIUnit.DPM Then
          Me._DPI.ConvertTo(DPIUnit.DPI)
        End If
        bmp.SetResolution(CSng(Me._DPI.XResolution.ToDouble()), CSng(Me._DPI.YResolution.ToDouble()))
      End If
      bmpData = Nothing
      Try
        Dim srcPos As Integer = 0
        System.Threading.Thread.BeginCriticalRegion()
        bmpData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, bmp.PixelFormat)
        Dim planeOrder As Integer() = New Integer(Me._Header.Planes - 1) {}
        Dim planeCount As Integer = Me._Header.Planes
        Select Case Me._Header.Planes
          Case 1
            planeOrder(0) = 0
          Case 3
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
          Case 4
            planeOrder(0) = 2
            planeOrder(1) = 1
            planeOrder(2) = 0
            planeOrder(3) = 3
          Case Else
            Exit Sub
        End Select
        Dim stride As Integer = bmpData.Stride
        Dim dest As IntPtr = bmpData.Scan0
        Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
        For row As Integer = 0 To Me.Height() - 1
          Dim linePos As Integer = 0
          For plane As Integer = 0 To Me._Header.Planes - 1
            Dim dst As Integer = planeOrder(plane)
            linePos = 0
            ' A count carried from the previous plane or row fills the start of this plane, and
            ' linePos continues after it.
            If runLeft > 0 Then
              For i As Integer = linePos To runLeft - 1
                lineBuffer(dst) = value
                dst += planeCount
              Next
              linePos = runLeft
              runLeft = 0
            End If
            Do While srcPos < Me._ImageData.Count
              value = Me._ImageData.getByte(srcPos)
              If value >= &HC0 Then
                Dim runLength As Integer = value - &HC0
                runLeft = 0
                srcPos += 1
                value = Me._ImageData.getByte(srcPos)
                srcPos += 1
                ' Example: BytesPerLine 10, linePos 8 and a run of 5 write 2 samples here and
                ' leave runLeft at 3 for the start of the next plane.
                If linePos + runLength > bytesPerLine Then ' encodes past end of line
                  For i As Integer = linePos To bytesPerLine - 1
                    lineBuffer(dst) = value
                    dst += planeCount
                  Next
                  runLeft = runLength - (bytesPerLine - linePos)
                  linePos = bytesPerLine
                  ' On the last plane of a row the read position steps back over the run code and
                  ' its value, so the next row reads that run code again.
                  If linePos >= bytesPerLine AndAlso plane = Me._Header.Planes - 1 Then
                    srcPos -= 2
                    Exit Do
                  End If
                Else ' coded as run
                  For i As Integer = linePos To linePos + runLength - 1
                    lineBuffer(dst) = value
                    dst += planeCount
                  Next
                  linePos += runLength
                End If
              Else ' coded as single pixel
                lineBuffer(dst) = value
                dst += planeCount
                linePos += 1
                srcPos += 1
              End If
              ' The plane is complete after BytesPerLine samples, including the padding sample;
              ' the next plane starts at the following source byte.
              If linePos >= bytesPerLine Then
                Exit Do
              End If
            Loop
          Next plane
          Marshal.Copy(lineBuffer, 0, dest, stride)
          dest = dest + stride
        Next row
      Catch ex As AccessViolationException
      Finally
        bmp.UnlockBits(bmpData)
        System.Threading.Thread.EndCriticalRegion()
      End Try
      Me._Image = bmp
    End Sub

#End Region

#Region " Properties : Setter "

    ''' <summary>
    ''' Encodes a bitmap into this object, replacing the header, _DPI and _ImageData and caching the
    ''' bitmap as _Image. Type selects the encoding (None, or RLE for any other value), and
    ''' withAlpha matters only for 32bpp ARGB, where it adds a fourth plane. Any pixel format
    ''' outside SupportedPixelFormats raises an error and then throws.
    ''' </summary>
    Public WriteOnly Property Picture(ByVal Type As PCXHeader.PCXCompression, Optional ByVal withAlpha As Boolean = False) As System.Drawing.Bitmap
      Set(ByVal value As System.Drawing.Bitmap)
        Dim twoColors As PCXHeader.PCXColor()
        Dim sixteenColors As PCXHeader.PCXColor()
        Dim t As Integer
        Dim bigPalette As PCXHeader.PCXColor()
        Dim isGray As Boolean
        Dim entry As PCXHeader.PCXColor
        If Me._Header Is Nothing Then
          Me._Header = New PCXHeader()
        End If
        Me._Image = value
        Me._DPI = New DPI
        ' The bitmap's resolution is rounded to five decimals before it is stored as a fraction;
        ' Data later rounds it again into the header.
        Me._DPI.XResolution = New Bruch_UINT(Math.Round(CDbl(Me._Image.HorizontalResolution), 5))
        Me._DPI.YResolution = New Bruch_UINT(Math.Round(CDbl(Me._Image.VerticalResolution), 5))
        Me._DPI.Unit = DPIUnit.DPI
        ' Flags are raised before encoding, so IsDirty handlers fire even if an unsupported format
        ' makes the setter throw afterwards.
        Me.SetChanged(ChangeType.Image Or ChangeType.Size Or ChangeType.DPI)
        Me._Header = New PCXHeader()
        Me._Header.Version = PCXHeader.PCXVersion.Version_3
        Me._Header.XMin = 0
        Me._Header.YMin = 0
        ' The image rectangle always starts at 0,0; Width and Height compute XMax - XMin + 1 and
        ' give back the bitmap size.
        Me._Header.XMax = CUShort(Me._Image.Width - 1)
        Me._Header.YMax = CUShort(Me._Image.Height - 1)
        Me._Header.Width = 0
        Me._Header.Height = 0
        Me._Header.XResolution = CUShort(Me._DPI.XResolution.ToDouble())
        Me._Header.YResolution = CUShort(Me._DPI.YResolution.ToDouble())
        Me._Header.Compression = Type
        Select Case Me._Image.PixelFormat
          Case PixelFormat.Format24bppRgb
            Me._Header.BitsPerPlane = 8
            Me._Header.Planes = 3
            ' In Visual Basic + binds tighter than >>, so this rounds the width up to an even byte
            ' count, for example 101 becomes 102.
            Me._Header.BytesPerLine = CUShort((Me._Image.Width + 1 >> 1) << 1)
            Me._BigPalette = Nothing
            Select Case Type
              Case PCXHeader.PCXCompression.None
                Me.WriteBitmapAsNoCompressed8(value)
              Case Else
                Me.WriteBitmapAsRLECompressed8(value)
            End Select
          Case PixelFormat.Format32bppArgb
            Me._Header.BitsPerPlane = 8
            If withAlpha Then
              Me._Header.Planes = 4
            Else
              Me._Header.Planes = 3
            End If
            Me._Header.BytesPerLine = CUShort((Me._Image.Width + 1 >> 1) << 1)
            Me._BigPalette = Nothing
            Select Case Type
              Case PCXHeader.PCXCompression.None
                Me.WriteBitmapAsNoCompressed8(value)
              Case Else
                Me.WriteBitmapAsRLECompressed8(value)
            End Select
          Case PixelFormat.Format1bppIndexed
            Me._Header.BitsPerPlane = 1
            Me._Header.Planes = 1
            ' Bytes for width/8 rounded up, then up to even: a width of 100 needs 13 bytes, stored
            ' as 14.
            Me._Header.BytesPerLine = CUShort(((Me._Image.Width + 7 >> 3) + 1 >> 1) << 1)
            twoColors = New PCXHeader.PCXColor(1) {}
            twoColors(0) = PCXHeader.PCXColor.fromColor(Me._Image.Palette.Entries(0))
            twoColors(1) = PCXHeader.PCXColor.fromColor(Me._Image.Palette.Entries(1))
            ' BlackWhite is chosen when entry 0 has all channels 0 and entry 1 all channels 1.
            ' BlackWhite and Color share the value 1 in PCXPaletteInfo, so the header stores 1
            ' either way.
            If twoColors(0).All() = 0 AndAlso twoColors(1).All() = 1 Then
              Me._Header.PaletteInfo = PCXHeader.PCXPaletteInfo.BlackWhite
            Else
              Me._Header.PaletteInfo = PCXHeader.PCXPaletteInfo.Color
            End If
            Me._Header.Palette = twoColors
            Me._BigPalette = Nothing
            Select Case Type
              Case PCXHeader.PCXCompression.None
                Me.WriteBitmapAsNoCompressed1(value)
              Case Else
                Me.WriteBitmapAsRLECompressed1(value)
            End Select
          Case PixelFormat.Format4bppIndexed
            Me._Header.BitsPerPlane = 4
            Me._Header.Planes = 1
            ' Two pixels per byte, rounded up to even: a width of 101 gives 51 bytes, stored as
            ' 52.
            Me._Header.BytesPerLine = CUShort(((Me._Image.Width + 1 >> 1) + 1 >> 1) << 1)
            sixteenColors = New PCXHeader.PCXColor(15) {}
            With Me._Image.Palette
              For t = 0 To 15
                sixteenColors(t) = PCXHeader.PCXColor.fromColor(.Entries(t))
              Next t
            End With
            Me._Header.PaletteInfo = PCXHeader.PCXPaletteInfo.Color
            Me._Header.Palette = sixteenColors
            Me._BigPalette = Nothing
            Select Case Type
              Case PCXHeader.PCXCompression.None
                Me.WriteBitmapAsNoCompressed4(value)
              Case Else
                Me.WriteBitmapAsRLECompressed4(value)
            End Select
          Case PixelFormat.Format8bppIndexed
            Me._Header.BitsPerPlane = 8
            Me._Header.Planes = 1
            Me._Header.BytesPerLine = CUShort((Me._Image.Width + 1 >> 1) << 1)
            bigPalette = New PCXHeader.PCXColor(255) {}
            isGray = True
            With Me._Image.Palette
              For t = 0 To 255
                entry = PCXHeader.PCXColor.fromColor(.Entries(t))
                bigPalette(t) = entry
                ' The palette counts as grey only if every entry t has all three channels equal to
                ' t; any colour entry, or one ramp step out of place, gives Color.
                If isGray AndAlso entry.All() <> t Then
                  isGray = False
                End If
              Next t
            End With
            Me._BigPalette = bigPalette
            If isGray Then
              Me._Header.PaletteInfo = PCXHeader.PCXPaletteInfo.Gray
            Else
              Me._Header.PaletteInfo = PCXHeader.PCXPaletteInfo.Color
            End If
            Select Case Type
              Case PCXHeader.PCXCompression.None
                Me.WriteBitmapAsNoCompressed8(value)
              Case Else
                Me.WriteBitmapAsRLECompressed8(value)
            End Select
          Case Else
            ' The error is recorded and the exception is then thrown, leaving _Image, _DPI and the
            ' flags already updated but the header without matching pixel data.
            Me.Error.Raise(CInt(ErrorNo.NotSupportedFormat), "Pixel format to encode of: " & Me._Image.PixelFormat.ToString(), "Cannot save a bitmap with this pixel format", Me._Image.PixelFormat.ToString())
            Throw New NotSupportedException("Pixel format to encode of: " & Me._Image.PixelFormat.ToString())
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Stores the 1bpp bitmap uncompressed: for each row it copies the locked stride and keeps the
    ''' first BytesPerLine bytes. BytesPerLine never exceeds the stride, because rounding up to 2
    ''' bytes stays within the 4-byte rounding of GDI+.
    ''' </summary>
    Private Sub WriteBitmapAsNoCompressed1(ByVal source As Bitmap)
      Dim outPos As Integer
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * source.Height * Me._Header.Planes
      Dim target As New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
      target.Resize(size)
      Try
        System.Threading.Thread.BeginCriticalRegion()
        bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
        Dim stride As Integer = bmpData.Stride
        Dim src As IntPtr = bmpData.Scan0
        Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
        Dim bytesPerLine As Integer = Me._Header.BytesPerLine
        For row As Integer = 0 To source.Height - 1
          Marshal.Copy(src, lineBuffer, 0, stride)
          src = src + stride
          ' The padding bytes after the last pixel come from the bitmap's own row padding.
          target.setByteArray(outPos, lineBuffer, 0, bytesPerLine)
          outPos += bytesPerLine
        Next
        ' Trims the buffer to the bytes written, which is BytesPerLine * Height.
        If target.Count <> outPos Then
          target.Resize(outPos)
        End If
      Finally
        source.UnlockBits(bmpData)
        System.Threading.Thread.EndCriticalRegion()
      End Try
      Me._ImageData = target
    End Sub

    ''' <summary>
    ''' Stores a 4bpp image uncompressed. One plane copies BytesPerLine bytes of each packed row;
    ''' three or four planes pack one channel of two adjacent pixels into each byte, plane after
    ''' plane. The setter only creates one-plane 4bpp headers, so it always takes the first branch.
    ''' </summary>
    Private Sub WriteBitmapAsNoCompressed4(ByVal source As Bitmap)
      Dim outPos As Integer
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * source.Height * Me._Header.Planes
      Dim target As New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
      target.Resize(size)
      If Me._Header.Planes = 1 Then
        Try
          System.Threading.Thread.BeginCriticalRegion()
          bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
          Dim stride As Integer = bmpData.Stride
          Dim src As IntPtr = bmpData.Scan0
          Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
          Dim bytesPerLine As Integer = Me._Header.BytesPerLine
          For row As Integer = 0 To source.Height - 1
            Marshal.Copy(src, lineBuffer, 0, stride)
            src = src + stride
            target.setByteArray(outPos, lineBuffer, 0, bytesPerLine)
            outPos += bytesPerLine
          Next
          If target.Count <> outPos Then
            target.Resize(outPos)
          End If
        Finally
          source.UnlockBits(bmpData)
          System.Threading.Thread.EndCriticalRegion()
        End Try
      ElseIf Me._Header.Planes = 3 OrElse Me._Header.Planes = 4 Then
        Dim planeOrder As Integer() = New Integer(3) {}
        planeOrder(0) = 2
        planeOrder(1) = 1
        planeOrder(2) = 0
        planeOrder(3) = 3
        Dim outIndex As Integer = 0
        Dim bytesPerPixel As Integer = 0
        Select Case Me._Image.PixelFormat
          Case PixelFormat.Format24bppRgb
            bytesPerPixel = 3
          Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb
            bytesPerPixel = 4
          Case Else
            Me.Error.Raise(CInt(ErrorNo.WrongPixelFormat2Encode), "Pixel format to encode of: " & source.PixelFormat.ToString(), "Pixel format not supported", source.PixelFormat.ToString())
            Exit Sub
        End Select
        Try
          System.Threading.Thread.BeginCriticalRegion()
          bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
          Dim stride As Integer = bmpData.Stride
          Dim src As IntPtr = bmpData.Scan0
          Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
          Dim lastPixel As Integer = source.Width - 1
          Dim padding As Integer = Me._Header.BytesPerLine - (Me.Width() + 1 >> 1)
          For row As Integer = 0 To source.Height - 1
            Marshal.Copy(src, lineBuffer, 0, stride)
            src = src + stride
            For plane As Integer = 0 To Me._Header.Planes - 1
              outPos = planeOrder(plane)
              For x As Integer = 0 To lastPixel Step 2 ' coded as 2 pixels / byte
                ' High nibble of this pixel's channel, then high nibble of the next pixel's:
                ' channel values 0xAB and 0x3C pack into 0xA3.
                Dim packed As Byte = CByte((lineBuffer(outPos) And &HF0) Or ((lineBuffer(outPos + bytesPerPixel) And &HF0) >> 4))
                target.setByte(outIndex, packed)
                outIndex += 1
                outPos += bytesPerPixel << 1
              Next
              ' Skips the bytes between the packed pixels and BytesPerLine, so every plane row
              ' starts at a multiple of BytesPerLine.
              outIndex += padding
            Next plane
          Next row
        Finally
          source.UnlockBits(bmpData)
          System.Threading.Thread.EndCriticalRegion()
        End Try
      End If
      Me._ImageData = target
    End Sub

    ''' <summary>
    ''' Writes uncompressed 8-bit planes: for every row, plane p takes width samples starting at
    ''' byte planeOrder(p) and stepping bytesPerPixel, then skips the padding. Example for 24bpp,
    ''' where memory holds B G R: plane 0 reads offset 2 (red), plane 1 offset 1, plane 2 offset 0.
    ''' For 32bpp with three planes the alpha byte is skipped.
    ''' </summary>
    Private Sub WriteBitmapAsNoCompressed8(ByVal source As Bitmap)
      Dim planeOrder As Integer()
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * source.Height * Me._Header.Planes
      Dim outPos As Integer
      Dim target As New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
      target.Resize(size)
      planeOrder = New Integer(3) {}
      planeOrder(0) = 2
      planeOrder(1) = 1
      planeOrder(2) = 0
      planeOrder(3) = 3
      outPos = 0
      Dim srcIndex As Integer
      Dim bytesPerPixel As Integer = 0
      Select Case Me._Image.PixelFormat
        Case PixelFormat.Format24bppRgb
          bytesPerPixel = 3
        Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb
          bytesPerPixel = 4
        Case PixelFormat.Format8bppIndexed
          ' An indexed image has one plane whose samples start at byte 0, one byte per pixel.
          planeOrder(0) = 0
          bytesPerPixel = 1
        Case Else
          Me.Error.Raise(CInt(ErrorNo.WrongPixelFormat2Encode), "Pixel format to encode of: " & source.PixelFormat.ToString(), "Pixel format not supported", source.PixelFormat.ToString())
          Exit Sub
      End Select
      Try
        System.Threading.Thread.BeginCriticalRegion()
        bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
        Dim stride As Integer = bmpData.Stride
        Dim src As IntPtr = bmpData.Scan0
        Dim lineBuffer As Byte() = New Byte(stride - 1) {}
        Dim lastPixel As Integer = source.Width - 1
        ' Zero or one byte, the gap between the width and the width rounded up to even.
        Dim padding As Integer = Me._Header.BytesPerLine - Me.Width()
        For row As Integer = 0 To source.Height - 1
          Marshal.Copy(src, lineBuffer, 0, stride)
          src = src + stride
          For plane As Integer = 0 To Me._Header.Planes - 1
            srcIndex = planeOrder(plane)
            For x As Integer = 0 To lastPixel
              target.setByte(outPos, lineBuffer(srcIndex))
              outPos += 1
              srcIndex += bytesPerPixel
            Next x
            outPos += padding
          Next plane
        Next row
      Finally
        source.UnlockBits(bmpData)
        System.Threading.Thread.EndCriticalRegion()
      End Try
      Me._ImageData = target
    End Sub

#Region " RLE compression "

    ''' <summary>
    ''' Run-length encodes a 1bpp bitmap row by row. `last` and `count` track the current run, which
    ''' is written as (192 Or count, value) when count is above one or when a single value is 192 or
    ''' more, and as the bare byte otherwise. If the target Binary reports an error, the buffer
    ''' grows and the whole image is encoded again.
    ''' </summary>
    Private Sub WriteBitmapAsRLECompressed1(ByVal source As System.Drawing.Bitmap)
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * source.Height * Me._Header.Planes
      Dim target As Binary
      Do
        target = New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
        target.Resize(size)
        If Me._Header.Planes = 1 Then
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
            Dim stride As Integer = Math.Abs(bmpData.Stride)
            Dim src As IntPtr = bmpData.Scan0
            Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
            ' Index of the last byte that holds pixels: width/8 rounded up, minus one.
            Dim lastByte As Integer = (source.Width + 7 >> 3) - 1
            Dim count As Integer = 0
            Dim last As Byte = 0
            Dim outPos As Integer = 0
            Dim padding As Integer = Me._Header.BytesPerLine - (lastByte + 1)
            target.Error.InstallErrhandler(New ErrorContainer.ErrHandler(AddressOf Me.ErrorReadBinary))
            For row As Integer = 0 To source.Height - 1
              Marshal.Copy(src, lineBuffer, 0, stride)
              src = src + bmpData.Stride
              count = 0
              For x As Integer = 0 To lastByte
                Dim current As Byte = lineBuffer(x)
                If current = last Then
                  count += 1
                  ' 63 is the largest count a run code holds, so a full run is written as 0xFF
                  ' followed by the value and counting starts again.
                  If count = 63 Then
                    target.setByte(outPos, CByte(count Or 192))
                    outPos += 1
                    target.setByte(outPos, last)
                    outPos += 1
                    count = 0
                  End If
                ElseIf count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  last = current
                  count = 1
                Else
                  If count > 0 Then
                    target.setByte(outPos, last)
                    outPos += 1
                  End If
                  last = current
                  count = 1
                End If
                ' Restarts from scratch with a buffer grown by half the height in rows. The
                ' Finally below unlocks the bitmap first, so the next pass can lock it again, and
                ' target is Nothing there so it skips ClearErrhandler.
                If Me._EncodeError Then
                  Me._EncodeError = False
                  size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                  target.Resize(0)
                  target.Error.ClearErrhandler()
                  target = Nothing
                  Continue Do
                End If
              Next x
              ' If the row ends in zeros and the padding still fits in one run, the padding joins
              ' that zero run.
              If last = 0 AndAlso count + padding < 64 Then
                count += padding
                If count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                Else
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                count = 0
              Else
                If count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                ElseIf count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                ' Otherwise one padding byte is skipped without being written, and longer padding
                ' writes a run code and moves past its value byte.
                If padding = 1 Then
                  outPos += 1
                ElseIf padding > 1 Then
                  target.setByte(outPos, CByte(padding Or 192))
                  outPos += 2
                End If
              End If
              If Me._EncodeError Then
                Me._EncodeError = False
                size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                target.Resize(0)
                target.Error.ClearErrhandler()
                target = Nothing
                Continue Do
              End If
            Next row
            ' The buffer was allocated with headroom; it is trimmed to the bytes actually
            ' produced.
            If target.Count <> outPos Then
              target.Resize(outPos)
            End If
          Finally
            source.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
            If target IsNot Nothing Then
              target.Error.ClearErrhandler()
            End If
          End Try
        End If
        Exit Do
      Loop
      Me._ImageData = target
    End Sub

    ''' <summary>
    ''' Run-length encodes a 4bpp bitmap, with packed bytes run-counted exactly as in the 1bpp
    ''' encoder. lastByte covers width/2 rounded up, the bytes that hold pixels.
    ''' </summary>
    Private Sub WriteBitmapAsRLECompressed4(ByVal source As System.Drawing.Bitmap)
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * source.Height * Me._Header.Planes
      Dim target As Binary
      Do
        target = New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
        target.Resize(size)
        If Me._Header.Planes = 1 Then
          Try
            System.Threading.Thread.BeginCriticalRegion()
            bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
            Dim stride As Integer = bmpData.Stride
            Dim src As IntPtr = bmpData.Scan0
            Dim lineBuffer As Byte() = New Byte(stride - 1 + 16) {}
            Dim lastByte As Integer = (source.Width + 1 >> 1) - 1
            Dim count As Integer = 0
            Dim last As Byte = 0
            Dim outPos As Integer = 0
            Dim padding As Integer = Me._Header.BytesPerLine - (lastByte + 1)
            target.Error.InstallErrhandler(New ErrorContainer.ErrHandler(AddressOf Me.ErrorReadBinary))
            For row As Integer = 0 To source.Height - 1
              Marshal.Copy(src, lineBuffer, 0, stride)
              src = src + stride
              count = 0
              For x As Integer = 0 To lastByte
                Dim current As Byte = lineBuffer(x)
                If current = last Then
                  count += 1
                  If count = 63 Then
                    target.setByte(outPos, CByte(count Or 192))
                    outPos += 1
                    target.setByte(outPos, last)
                    outPos += 1
                    count = 0
                  End If
                ElseIf count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  last = current
                  count = 1
                Else
                  If count > 0 Then
                    target.setByte(outPos, last)
                    outPos += 1
                  End If
                  last = current
                  count = 1
                End If
                If Me._EncodeError Then
                  Me._EncodeError = False
                  size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                  target.Resize(0)
                  target.Error.ClearErrhandler()
                  target = Nothing
                  Continue Do
                End If
              Next x
              If last = 0 AndAlso count + padding < 64 Then
                count += padding
                If count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                Else
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                count = 0
              Else
                If count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                ElseIf count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                If padding = 1 Then
                  outPos += 1
                ElseIf padding > 1 Then
                  target.setByte(outPos, CByte(padding Or 192))
                  outPos += 2
                End If
              End If
              If Me._EncodeError Then
                Me._EncodeError = False
                size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                target.Resize(0)
                target.Error.ClearErrhandler()
                target = Nothing
                Continue Do
              End If
            Next row
            If target.Count <> outPos Then
              target.Resize(outPos)
            End If
          Finally
            source.UnlockBits(bmpData)
            System.Threading.Thread.EndCriticalRegion()
            If target IsNot Nothing Then
              target.Error.ClearErrhandler()
            End If
          End Try
        End If
        Exit Do
      Loop
      Me._ImageData = target
    End Sub

    ''' <summary>
    ''' Run-length encodes 8-bit images plane by plane, with channel selection as in the
    ''' uncompressed 8-bit writer and runs counted as in the 1bpp encoder. Runs are flushed at the
    ''' end of every plane row, so no run crosses a plane or row boundary. The first buffer has room
    ''' for 8 extra rows and grows on error as in the other encoders.
    ''' </summary>
    Private Sub WriteBitmapAsRLECompressed8(ByVal source As System.Drawing.Bitmap)
      Dim planeOrder As Integer()
      Dim bmpData As BitmapData = Nothing
      Dim size As Integer = Me._Header.BytesPerLine * (source.Height + 8) * Me._Header.Planes
      planeOrder = New Integer(3) {}
      planeOrder(0) = 2
      planeOrder(1) = 1
      planeOrder(2) = 0
      planeOrder(3) = 3
      Dim outPos As Integer
      Dim target As Binary
      Dim srcIndex As Integer
      Dim bytesPerPixel As Integer = 0
      Select Case Me._Image.PixelFormat
        Case PixelFormat.Format24bppRgb
          bytesPerPixel = 3
        Case PixelFormat.Format32bppArgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppRgb
          bytesPerPixel = 4
        Case PixelFormat.Format8bppIndexed
          planeOrder(0) = 0
          bytesPerPixel = 1
        Case Else
          Me.Error.Raise(CInt(ErrorNo.WrongPixelFormat2Encode), "Pixel format to encode of: " & source.PixelFormat.ToString(), "Pixel format not supported", source.PixelFormat.ToString())
          Exit Sub
      End Select
      Do
        outPos = 0
        target = New Binary(Nothing, Nothing, "0", BinaryCharSet.Default, -1)
        target.Resize(size)
        Try
          System.Threading.Thread.BeginCriticalRegion()
          bmpData = source.LockBits(New Rectangle(0, 0, source.Width, source.Height), ImageLockMode.ReadWrite, source.PixelFormat)
          Dim stride As Integer = bmpData.Stride
          Dim src As IntPtr = bmpData.Scan0
          Dim lineBuffer As Byte() = New Byte(stride - 1) {}
          Dim lastPixel As Integer = source.Width - 1
          Dim padding As Integer = Me._Header.BytesPerLine - Me.Width()
          Dim count As Integer = 0
          Dim last As Byte = 0
          Dim current As Byte = 0
          target.Error.InstallErrhandler(New ErrorContainer.ErrHandler(AddressOf Me.ErrorReadBinary))
          For row As Integer = 0 To source.Height - 1
            Marshal.Copy(src, lineBuffer, 0, stride)
            src = src + stride
            ' count is reset per row but `last` carries over, so a row whose first byte equals the
            ' previous row's final value still starts a fresh run.
            count = 0
            For plane As Integer = 0 To Me._Header.Planes - 1
              srcIndex = planeOrder(plane)
              For x As Integer = 0 To lastPixel
                current = lineBuffer(srcIndex)
                srcIndex += bytesPerPixel
                If current = last Then
                  count += 1
                  If count = 63 Then
                    target.setByte(outPos, CByte(count Or 192))
                    outPos += 1
                    target.setByte(outPos, last)
                    outPos += 1
                    count = 0
                  End If
                ElseIf count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  last = current
                  count = 1
                Else
                  If count > 0 Then
                    target.setByte(outPos, last)
                    outPos += 1
                  End If
                  last = current
                  count = 1
                End If
                If Me._EncodeError Then
                  Me._EncodeError = False
                  size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                  target.Resize(0)
                  target.Error.ClearErrhandler()
                  target = Nothing
                  Continue Do
                End If
              Next x
              If last = 0 AndAlso count + padding < 64 Then
                count += padding
                If count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                Else
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                count = 0
              Else
                If count > 1 OrElse (last >= 192 AndAlso count = 1) Then
                  target.setByte(outPos, CByte(count Or 192))
                  outPos += 1
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                ElseIf count = 1 Then
                  target.setByte(outPos, last)
                  outPos += 1
                  count = 0
                End If
                If padding = 1 Then
                  outPos += 1
                ElseIf padding > 1 Then
                  target.setByte(outPos, CByte(padding Or 192))
                  outPos += 2
                End If
              End If
              If Me._EncodeError Then
                Me._EncodeError = False
                size += (Me.Height() >> 1) * Me._Header.BytesPerLine
                target.Resize(0)
                target.Error.ClearErrhandler()
                target = Nothing
                Continue Do
              End If
            Next plane
          Next row
          ' Trims the buffer to the bytes actually encoded.
          target.Resize(outPos)
        Finally
          source.UnlockBits(bmpData)
          System.Threading.Thread.EndCriticalRegion()
          If target IsNot Nothing Then
            target.Error.ClearErrhandler()
          End If
        End Try
        Exit Do
      Loop
      Me._ImageData = target
    End Sub

#End Region

#Region " Read and Write Error Handling "

    ''' <summary>
    ''' Installed as the error handler of each RLE target Binary. It records the failure in
    ''' _EncodeError for the encoder loops to see and returns False.
    ''' </summary>
    Protected Function ErrorReadBinary(ByVal errorItem As ErrorSingle) As Boolean
      Me._EncodeError = True
      Return False
    End Function

#End Region

#End Region

#Region " ICC profil support "

    ''' <summary>
    ''' PCX carries no EXIF, IPTC, XMP, ICC or comment data here: the Has functions return False,
    ''' the getters return Nothing, and the setters discard their values.
    ''' </summary>
    Public Function HasExif() As Boolean Implements MetaPicture.HasExif
      Return False
    End Function

    Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
      Return False
    End Function

    Public Property IPTCData As Binary Implements MetaPicture.IPTCData
      Get
        Return Nothing
      End Get
      Set(ByVal value As Binary)
      End Set
    End Property

    Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
      Return False
    End Function

    Public Function HasICC() As Boolean
      Return False
    End Function

    ''' <summary>
    ''' Only stored; nothing in the class reads it.
    ''' </summary>
    Public Property UseICCProfile As Boolean
      Get
        Return Me._UseICCProfile
      End Get
      Set(ByVal value As Boolean)
        Me._UseICCProfile = value
      End Set
    End Property

    Public Property ICCData() As Binary
      Get
        Return Nothing
      End Get
      Set(ByVal value As Binary)
      End Set
    End Property

#End Region

#Region " Comment "

    Public Property Comment(ByVal kind As CommentType) As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
      End Set
    End Property

#End Region

#Region " Init / Free "

    ''' <summary>
    ''' Reports whether a header was created or parsed.
    ''' </summary>
    Public Function Init() As Boolean Implements MetaPicture.Init
      Return Me._Init
    End Function

#End Region

#Region " Orientation "

    ''' <summary>
    ''' Always TopLeft; assigned values are discarded.
    ''' </summary>
    Public Property Orientation() As TiffOrientation
      Get
        Return TiffOrientation.TopLeft
      End Get
      Set(ByVal value As TiffOrientation)
      End Set
    End Property

#End Region

#Region " Internal "

    ''' <summary>
    ''' Builds a readable dump of every header field, one indented line each, followed by the
    ''' 256-colour palette when there is one. The final line break is trimmed, and an uninitialised
    ''' instance yields one "(no data)" line.
    ''' </summary>
    Public Function [Structure](Optional ByVal level As Integer = 0, Optional ByVal indentText As String = ControlChars.Tab, Optional ByVal separator As Char = " "c) As String Implements MetaPicture.[Structure]
      If Me._Init Then
        Dim t As New StringBuilder
        With Me._Header
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.ID: " & separator & .ID)
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Version: " & separator & .Version.ToString())
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Compression: " & separator & .Compression.ToString())
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.BitsPerPlane: " & separator & .BitsPerPlane.ToString())
          Dim rectText As String
          ' A rectangle that is all zero is shown as "(not set)" instead of four zeros.
          If .XMin = 0 AndAlso .XMax = 0 AndAlso .YMin = 0 AndAlso .YMax = 0 Then
            rectText = "(not set)"
          Else
            rectText = "+" & .XMin.ToString() & ":" & .YMin.ToString() & " - " & .XMax.ToString() & ":" & .YMax.ToString() & "+"
          End If
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.XMin: " & separator & rectText)
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.XResolution: " & separator & .XResolution & " dpi")
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.YResolution: " & separator & .YResolution & " dpi")
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Palette: " & separator & PCXHeader.PCXColor.Join(":", .Palette))
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Planes: " & separator & .Planes.ToString())
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.BytesPerLine: " & separator & .BytesPerLine & " Bytes")
          t.Append(JPEG.Indent(level, indentText) & "Header.PaletteInfo: " & separator)
          Select Case .PaletteInfo
            Case PCXHeader.PCXPaletteInfo.Color
              ' BlackWhite and Color share the value 1, so both arrive in this Case, and a one-bit
              ' single-plane image is labelled separately.
              If .BitsPerPlane = 1 AndAlso .Planes = 1 Then
                t.AppendLine("1 Bit 8 or 16 color")
              Else
                t.AppendLine("Color")
              End If
            Case PCXHeader.PCXPaletteInfo.None
              t.AppendLine("None")
            Case PCXHeader.PCXPaletteInfo.Gray
              t.AppendLine(.PaletteInfo.ToString())
            Case Else
              t.AppendLine("Unknown: " & .PaletteInfo.ToString() & "+")
          End Select
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Width: " & separator & .Width.ToString())
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Height: " & separator & .Height.ToString())
          t.AppendLine(JPEG.Indent(level, indentText) & "Header.Empty: " & separator & JPEG.HexCode(.Empty, 54))
        End With
        If Me._BigPalette IsNot Nothing Then
          t.AppendLine(JPEG.Indent(level, indentText) & "Palette: " & separator & PCXHeader.PCXColor.Join(":", Me._BigPalette))
        End If
        ' Drops the last two characters, the length of CrLf, to remove the trailing line break.
        Return t.ToString(0, t.Length - ControlChars.CrLf.Length)
      End If
      Return JPEG.Indent(level, indentText) & "(no data)"
    End Function

#End Region

#Region " Changes "

    ''' <summary>
    ''' Adds the flags to the running total and raises IsDirty with only the flags of this call.
    ''' </summary>
    Protected Overridable Sub SetChanged(ByVal Type As ChangeType)
      Me._Changed = Me._Changed Or Type
      RaiseEvent IsDirty(Me, Type)
    End Sub

    Public ReadOnly Property Changes As PCX.ChangeType
      Get
        Return Me._Changed
      End Get
    End Property

    ''' <summary>
    ''' Resets the accumulated flags without raising IsDirty.
    ''' </summary>
    Public Sub ClearChanges()
      Me._Changed = ChangeType.None
    End Sub

#End Region

#Region " EGA24 Palette "

    ''' <summary>
    ''' Overwrites the first 16 entries of the given palette with a fixed colour table and returns
    ''' the same palette. A bitmap's Palette property returns a copy, so callers must assign the
    ''' result back, as the decoders do.
    ''' </summary>
    Public Shared Function EGAPalette(ByVal palette As ColorPalette) As ColorPalette
      ' A Static local is built once and reused on every call.
      Static egaColors As Color() = {
        Color.FromArgb(0, 0, 0),
        Color.FromArgb(0, 0, &HA8),
        Color.FromArgb(0, &HA8, 0),
        Color.FromArgb(0, &HA8, &HA8),
        Color.FromArgb(&HA8, 0, 0),
        Color.FromArgb(&HA8, 0, &HA8),
        Color.FromArgb(&HA8, &H54, 0),
        Color.FromArgb(&HA8, &HA8, &HA8),
        Color.FromArgb(&H54, &H54, &H54),
        Color.FromArgb(&H54, &H54, &HFE),
        Color.FromArgb(&H54, &HFE, &H54),
        Color.FromArgb(&H54, &HFE, &HFE),
        Color.FromArgb(&HFE, &H54, &H54),
        Color.FromArgb(&HFE, &H54, &HFE),
        Color.FromArgb(&HFE, &HFE, &H54),
        Color.FromArgb(&HFE, &HFE, &HFE)}
      For i As Integer = 0 To 15
        palette.Entries(i) = egaColors(i)
      Next i
      Return palette
    End Function

#End Region

#Region " Gray(16,256) Palette "

    ''' <summary>
    ''' Grey ramp in 16 steps: i * 17 spans 0 to 255 exactly, since 15 * 17 = 255.
    ''' </summary>
    Public Shared Function Gray16Palette(ByVal palette As ColorPalette) As ColorPalette
      For i As Integer = 0 To 15
        palette.Entries(i) = Color.FromArgb(i * 17, i * 17, i * 17)
      Next i
      Return palette
    End Function

    ''' <summary>
    ''' Identity grey ramp; the palette must have at least 256 entries.
    ''' </summary>
    Public Shared Function Gray256Palette(ByVal palette As ColorPalette) As ColorPalette
      For i As Integer = 0 To 255
        palette.Entries(i) = Color.FromArgb(i, i, i)
      Next i
      Return palette
    End Function

#End Region

#Region " Informational Properties "

    ''' <summary>
    ''' Built lazily from the header on first read after the instance is initialised, with a stored
    ''' resolution of 0 replaced by 96. Before initialisation, with no DPI set, it returns Nothing.
    ''' Assigning a value flags a DPI change, and Data copies it into the header.
    ''' </summary>
    Public Property DPI() As DPI Implements MetaPicture.DPI
      Get
        If Me._DPI Is Nothing AndAlso Me._Init Then
          If Me._Header IsNot Nothing Then
            Me._DPI = New DPI
            If Me._Header.XResolution = 0 Then
              Me._DPI.XResolution = New Bruch_UINT(96.0)
            Else
              Me._DPI.XResolution = New Bruch_UINT(CUInt(Me._Header.XResolution))
            End If
            If Me._Header.YResolution = 0 Then
              Me._DPI.YResolution = New Bruch_UINT(96.0)
            Else
              Me._DPI.YResolution = New Bruch_UINT(CUInt(Me._Header.YResolution))
            End If
            Me._DPI.Unit = DPIUnit.DPI
            Return Me._DPI
          Else
            Return Nothing
          End If
        End If
        Return Me._DPI
      End Get
      Set(ByVal value As DPI)
        Me._DPI = value
        Me.SetChanged(ChangeType.DPI)
      End Set
    End Property

    ''' <summary>
    ''' Prefers the decoded bitmap. Otherwise it uses XMax - XMin + 1, so XMin 0 and XMax 99 give
    ''' 100. A span of 0, as in a one-pixel-wide image or an all-zero rectangle, falls back to the
    ''' header's Width field and then to 0.
    ''' </summary>
    Public Function Width() As Integer Implements MetaPicture.Width
      If Me._Image IsNot Nothing Then
        Return Me._Image.Width
      Else
        If Me._Header IsNot Nothing Then
          Dim span As Integer = CInt(Me._Header.XMax - Me._Header.XMin)
          Select Case span
            Case Is > &H0
              Return span + 1
            Case Else
              If Me._Header.Width > &H0 Then
                Return Me._Header.Width
              Else
                Return 0
              End If
          End Select
        End If
        Return 0
      End If
    End Function

    ''' <summary>
    ''' Same rule as Width, applied to YMin, YMax and the header's Height field.
    ''' </summary>
    Public Function Height() As Integer Implements MetaPicture.Height
      If Me._Image IsNot Nothing Then
        Return Me._Image.Height
      Else
        If Me._Header IsNot Nothing Then
          Dim span As Integer = CInt(Me._Header.YMax - Me._Header.YMin)
          Select Case span
            Case Is > &H0
              Return span + 1
            Case Else
              If Me._Header.Height > &H0 Then
                Return Me._Header.Height
              Else
                Return 0
              End If
          End Select
        End If
        Return 0
      End If
    End Function

    ''' <summary>
    ''' Bits per plane times plane count, for example 8 * 3 = 24; Page is ignored.
    ''' </summary>
    Public Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
      Return Me._Header.BitsPerPlane * Me._Header.Planes
    End Function

    ''' <summary>
    ''' Exactly the five formats the Picture setter encodes without throwing.
    ''' </summary>
    Public Shared Function SupportedPixelFormats() As System.Drawing.Imaging.PixelFormat()
      Return {PixelFormat.Format1bppIndexed,
        PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed,
        PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb}
    End Function

    Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
      Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus Or
             Global.RenraRia.Picture.SupportedFeatures.DPI Or
             Global.RenraRia.Picture.SupportedFeatures.Structure
    End Function

    Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
      Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus
    End Function

#End Region

#Region " WEB related information "

    Public Property UseEXIF3UTFTagTypes() As Boolean
      Get
        Return Me._UseEXIF3UTFTagTypes
      End Get
      Set(ByVal value As Boolean)
        Me._UseEXIF3UTFTagTypes = value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Flag values that combine with Or; SetChanged accumulates them into Changes.
    ''' </summary>
    <Flags()>
    Public Enum ChangeType
      None = &H0
      Image = &H1
      Size = &H2
      DPI = &H4
      ConvertColor = &H8
      Palette = &H10
    End Enum

    ''' <summary>
    ''' Codes passed to Error.Raise by the decoders and encoders.
    ''' </summary>
    Public Enum ErrorNo
      NotSupportedFormat = 0
      WrongPixelFormat2Encode = 1
    End Enum

#Region " PCXHeader Class/Struct "

    ''' <summary>
    ''' Byte-exact image of the 128-byte file header. Sequential layout with Pack 1 puts the fields
    ''' at the listed offsets, which add up to 128 with the 54 bytes of Empty.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1, Size:=128)>
    Public Class PCXHeader
      <FieldOffset(0), MarshalAs(UnmanagedType.U1)> Public ID As Byte
      <FieldOffset(1), MarshalAs(UnmanagedType.U1)> Public Version As PCXVersion
      <FieldOffset(2), MarshalAs(UnmanagedType.U1)> Public Compression As PCXCompression
      <FieldOffset(3), MarshalAs(UnmanagedType.U1)> Public BitsPerPlane As Byte
      <FieldOffset(4), MarshalAs(UnmanagedType.U2)> Public XMin As UInt16
      <FieldOffset(6), MarshalAs(UnmanagedType.U2)> Public YMin As UInt16
      <FieldOffset(8), MarshalAs(UnmanagedType.U2)> Public XMax As UInt16
      <FieldOffset(10), MarshalAs(UnmanagedType.U2)> Public YMax As UInt16
      <FieldOffset(12), MarshalAs(UnmanagedType.U2)> Public XResolution As UInt16
      <FieldOffset(14), MarshalAs(UnmanagedType.U2)> Public YResolution As UInt16
      ''' <summary>
      ''' The 16-colour header palette as 48 raw bytes; the Palette property reads and writes it as
      ''' PCXColor values.
      ''' </summary>
      <FieldOffset(16), MarshalAs(UnmanagedType.ByValArray, SizeConst:=48, ArraySubType:=UnmanagedType.U1)> Public PaletteBytes As Byte()
      <FieldOffset(64), MarshalAs(UnmanagedType.U1)> Public Reserved As Byte
      <FieldOffset(65), MarshalAs(UnmanagedType.U1)> Public Planes As Byte
      <FieldOffset(66), MarshalAs(UnmanagedType.U2)> Public BytesPerLine As UInt16
      <FieldOffset(68), MarshalAs(UnmanagedType.U2)> Public PaletteInfo As PCXPaletteInfo
      <FieldOffset(70), MarshalAs(UnmanagedType.U2)> Public Width As UInt16
      <FieldOffset(72), MarshalAs(UnmanagedType.U2)> Public Height As UInt16
      <FieldOffset(74), MarshalAs(UnmanagedType.ByValArray, SizeConst:=54, ArraySubType:=UnmanagedType.U1)> Public Empty As Byte()

      ''' <summary>
      ''' Sets ID 10, Version_3 and no compression; PaletteBytes and Empty stay Nothing until
      ''' something assigns them.
      ''' </summary>
      Public Sub New()
        Me.ID = 10
        Me.Version = PCXVersion.Version_3
        Me.Compression = PCXCompression.None
      End Sub

      ''' <summary>
      ''' The getter copies all 48 bytes into 16 colours through a pinned array. The setter
      ''' allocates the bytes when needed, zeroes them for Nothing, and otherwise copies min(count *
      ''' 3, 48) bytes. Example: two colours overwrite bytes 0 to 5 and leave bytes 6 to 47 as they
      ''' were.
      ''' </summary>
      Public Property Palette As PCXColor()
        Get
          Dim colors As PCXColor() = New PCXColor(15) {}
          Dim handle As GCHandle
          Try
            handle = GCHandle.Alloc(colors, GCHandleType.Pinned)
            Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(colors, 0)
            Marshal.Copy(Me.PaletteBytes, 0, ptr, 16 * 3)
          Finally
            handle.Free()
          End Try
          Return colors
        End Get
        Set(ByVal value As PCXColor())
          Dim handle As GCHandle
          If Me.PaletteBytes Is Nothing Then
            ReDim Me.PaletteBytes(47)
          End If
          If value Is Nothing Then
            For i As Integer = 0 To 47
              Me.PaletteBytes(i) = 0
            Next i
          Else
            Dim length As Integer = Math.Min(value.Length * 3, 16 * 3)
            Try
              System.Threading.Thread.BeginCriticalRegion()
              handle = GCHandle.Alloc(value, GCHandleType.Pinned)
              Dim ptr As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(value, 0)
              Marshal.Copy(ptr, Me.PaletteBytes, 0, length)
            Finally
              handle.Free()
              System.Threading.Thread.EndCriticalRegion()
            End Try
          End If
        End Set
      End Property

      <StructLayout(LayoutKind.Sequential, Pack:=1, Size:=3)>
      Partial Public Structure PCXColor
        ''' <summary>
        ''' Red, green, blue in that order, three packed bytes, matching the byte order of both
        ''' palettes in the file.
        ''' </summary>
        <FieldOffset(0)> Public Red As Byte
        <FieldOffset(1)> Public Green As Byte
        <FieldOffset(2)> Public Blue As Byte

        ''' <summary>
        ''' Always opaque; PCX colours have no alpha.
        ''' </summary>
        Public Function toColor() As Color
          Return Color.FromArgb(Me.Red, Me.Green, Me.Blue)
        End Function

        ''' <summary>
        ''' The alpha channel of the source colour is dropped.
        ''' </summary>
        Public Shared Function fromColor(ByVal source As Color) As PCXColor
          fromColor = New PCXColor
          With fromColor
            .Red = source.R
            .Blue = source.B
            .Green = source.G
          End With
        End Function

        ' The value all three channels share (a grey); -1 where they differ.
        Public Function All() As Integer
          If Me.Red = Me.Green AndAlso Me.Green = Me.Blue Then Return Me.Red
          Return -1
        End Function

        ''' <summary>
        ''' Formats as "+R:G:B+", for example "+255:0:0+".
        ''' </summary>
        Public Overrides Function ToString() As String
          Return "+" & Me.Red.ToString() & ":" & Me.Green.ToString() & ":" & Me.Blue.ToString() & "+"
        End Function

        ''' <summary>
        ''' Returns "" for Nothing or an empty array and treats a Nothing separator as "". The
        ''' trailing separator is removed, so two colours joined with ":" give "+1:2:3+:+4:5:6+".
        ''' </summary>
        Public Shared Function Join(ByVal separator As String, ByVal colors As PCXColor()) As String
          If colors Is Nothing OrElse colors.Length = 0 Then
            Return ""
          Else
            If separator Is Nothing Then
              separator = ""
            End If
            Dim t As New StringBuilder
            For i As Integer = 0 To colors.GetUpperBound(0)
              t.Append(colors(i).ToString() & separator)
            Next
            Return t.ToString(0, t.Length - separator.Length)
          End If
        End Function

      End Structure

      ''' <summary>
      ''' Stored as one header byte; the encoders treat every value other than None as RLE.
      ''' </summary>
      Public Enum PCXCompression As Byte
        None = 0
        RLE = 1
      End Enum

      ''' <summary>
      ''' Color and BlackWhite share the value 1, so they cannot be told apart once stored.
      ''' </summary>
      Public Enum PCXPaletteInfo As UInt16
        None = 0
        Color = 1
        BlackWhite = 1
        Gray = 2
      End Enum

      ''' <summary>
      ''' Raw header version byte; the decoders choose palettes by comparing against these values.
      ''' </summary>
      Public Enum PCXVersion As Byte
        Version_2_5 = 0
        Version_2_8_Palette = 2
        Version_2_8 = 3
        Windows = 4
        Version_3 = 5
      End Enum

    End Class

#End Region

  End Class

End Namespace
