Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace RenraRia.Picture.ColorProfile

    Public Class ICC

        ' Source
        ' http://www.color.org/specification/ICC.1-2001-04.pdf

        Protected _Init As Boolean = False
        Protected _Header As Header
        Protected _Tags As New List(Of TagStructure)

        Public Sub New(h As Binary)
            ' Header
            Dim BO As String

            If h Is Nothing Then
                Exit Sub
            End If

            BO = h.ByteOrder

            ' An ICC profile is big-endian throughout.
            If BO <> "MM" Then
                h.ByteOrder = "MM"
            End If

            _Header = New Header(h.getSubBinary(0, 128, "", ""))

            ReadTags(h)

            If BO <> "MM" Then
                h.ByteOrder = BO
            End If

            _Init = True

        End Sub

        Public Sub ReadTags(h As Binary)

            If h Is Nothing Then
                Exit Sub
            End If

            If h.Count < 132 Then
                Exit Sub
            End If

            Dim Count As Integer = h.getInteger(128)
            Dim Tag As TagStructure
            Dim i As Integer, o As Integer = 132

            For i = 0 To Count - 1

                Tag = New TagStructure
                _Tags.Add(Tag)

                With Tag
                    .Name = New ICCTag(h.getASCIIZ(o, 4))
                    .DataOffset = h.getInteger(o + 4)
                    .DataLength = h.getInteger(o + 8)
                    o += 12
                End With

                Try
                    InterPretICCTagData(Tag, h)

                Catch ex As Exception

                End Try

                ' Find end of Tag
                If o > h.Count Then
                    Exit For
                End If

            Next

        End Sub

        Public Sub InterPretICCTagData(h As TagStructure, m As Binary)
            Dim c As Integer
            Dim DataEnd As Integer = CInt(Math.Min(CLng(h.DataOffset) + h.DataLength, CLng(m.Count)))

            h.Type = New ICCTagType(m.getASCIIZ(h.DataOffset, 4))

            Select Case h.Type.Name
                Case ICCTagType.chrm
                    ' Number of channels, colorant type and the x,y coordinates of each channel
                    c = m.getUShort(h.DataOffset + 8)
                    h.Value.Add(New ICCData With {.Description = "Value Count", .Value = c})

                    Dim ColorantTypes() As String = {"", "", "", "", "Intel order i386"}
                    h.Value.Add(New ICCData With {.Description = "Byte Order", .Value = ColorantTypes(m.getUShort(h.DataOffset + 10))})

                    Dim o As Integer = h.DataOffset + 12
                    For i = 0 To c - 1
                        h.Value.Add(New ICCData With {.Description = $"X Position ({i + 1})", .Value = $"{Getu16Fixed16Number(m, o)},{Getu16Fixed16Number(m, o + 4)}"})
                        o += 8
                    Next

                Case ICCTagType.clro
                    ' Colorant order
                    c = m.getUShort(h.DataOffset + 8)
                    h.Value.Add(New ICCData With {.Description = "Value Count", .Value = c})

                    Dim o As Integer = h.DataOffset + 12
                    For i = 0 To c - 1
                        h.Value.Add(New ICCData With {.Description = $"Value {i + 1}", .Value = m.getByte(o)})
                        o += 1
                    Next

                Case ICCTagType.clrt
                    ' Colorant table: name and PCS values of each colorant
                    c = m.getUShort(h.DataOffset + 8)
                    h.Value.Add(New ICCData With {.Description = "", .Value = c})

                    Dim o As Integer = h.DataOffset + 12
                    For i = 0 To c - 1
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = m.getASCIIZ(o, 32)})
                        o += 32
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = $"{m.getUShort(o)},{m.getUShort(o + 2)},{m.getUShort(o + 4)}"})
                        o += 6
                    Next

                Case ICCTagType.curv
                    ' Curve: identity, gamma or a table of points drawn as a small graph
                    Dim Count As Integer = m.getInteger(h.DataOffset + 8)
                    h.Value.Add(New ICCData With {.Description = "", .Value = Count.ToString})

                    Dim o As Integer = h.DataOffset + 12

                    Select Case Count
                        Case 0
                            h.Value.Add(New ICCData With {.Description = "", .Value = ""})
                            Exit Sub
                        Case 1
                            h.Value.Add(New ICCData With {.Description = "", .Value = Getu8Fixed8Number(m, o).ToString()})
                            Exit Sub
                    End Select

                    If Count > MaxEntries(m, o, 2) Then
                        Exit Sub
                    End If

                    Dim Points(Count - 1) As Single
                    For i = 0 To Count - 1
                        Points(i) = m.getUShort(o)
                        o += 2
                    Next

                    Dim Scale As Single = 100.0F / Points(Count - 1)
                    For i = 0 To Count - 1
                        Points(i) *= Scale
                    Next

                    Dim Graph As New Bitmap(100, 100, PixelFormat.Format24bppRgb)
                    Using g As Graphics = Graphics.FromImage(Graph)
                        g.Clear(Color.White)

                        Using GridPen As New Pen(Color.FromArgb(225, 225, 225))
                            For n = 0 To 99 Step 10
                                g.DrawLine(GridPen, 0, n, Count, n)
                                g.DrawLine(GridPen, n, 0, n, Count)
                            Next
                        End Using

                        g.DrawLine(Pens.Red, 0, 100, 100, 0)

                        Dim StepX As Single = CSng(100 / Count)
                        Dim X As Single = 0
                        g.PixelOffsetMode = PixelOffsetMode.HighQuality
                        g.CompositingQuality = CompositingQuality.HighQuality

                        For i = 0 To Count - 2
                            g.DrawLine(Pens.Green, X, 100 - Points(i), X + StepX, 100 - Points(i + 1))
                            X += StepX
                        Next

                        g.DrawRectangle(Pens.Black, New Rectangle(1, 1, 99, 99))
                    End Using

                    h.Value.Add(New ICCData With {.Description = "", .Image = Graph})

                Case ICCTagType.data
                    ' 0 = ASCII text, 1 = binary data shown as hex dump
                    Dim ColorTable As Integer = m.getInteger(h.DataOffset + 8)

                    Select Case ColorTable
                        Case 0
                            h.Value.Add(New ICCData With {.Description = "Value", .Value = m.getASCIIZ(h.DataOffset + 12, h.DataLength - 12)})
                            Exit Sub

                        Case 1
                            Dim Lines As New StringBuilder
                            Dim ASCIIHex, Byten As New StringBuilder, CountByte As Integer = 0

                            For i = h.DataOffset + 12 To DataEnd - 13
                                c = m.getByte(i)
                                Byten.Append(c.ToString("0x") & "!")

                                Select Case c
                                    Case Is < 32, Is > 192
                                        ASCIIHex.Append("")
                                    Case Else
                                        ASCIIHex.Append(Chr(c))
                                End Select

                                CountByte += 1

                                If CountByte = 16 Then
                                    CountByte = 0
                                    Lines.AppendLine(Byten.ToString & " | " & ASCIIHex.ToString)
                                    Byten.Length = 0
                                    ASCIIHex.Length = 0
                                End If

                            Next

                            If CountByte > 0 Then
                                Lines.AppendLine(Byten.ToString & " | " & ASCIIHex.ToString)
                                Byten.Length = 0
                                ASCIIHex.Length = 0
                            End If

                            h.Value.Add(New ICCData With {.Description = "", .Value = Lines.ToString})
                    End Select

                Case ICCTagType.dtim
                    h.Value.Add(New ICCData With {.Description = "Ticks", .Value = GetDateTimeFromICCDate(m, h.DataOffset + 8).ToString})

                Case ICCTagType.mft2
                    Dim o As Integer = h.DataOffset

                    Dim dH, mH As Integer
                    dH = m.getByte(o + 8)
                    mH = m.getByte(o + 9)
                    h.Value.Add(New ICCData With {.Description = "Day", .Value = dH.ToString})
                    h.Value.Add(New ICCData With {.Description = "Mon", .Value = mH.ToString})

                    c = m.getByte(o + 10)
                    h.Value.Add(New ICCData With {.Description = "Year", .Value = c.ToString})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 12)},{Gets15Fixed16Number(m, o + 16)},{Gets15Fixed16Number(m, o + 20)}"})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 24)},{Gets15Fixed16Number(m, o + 28)},{Gets15Fixed16Number(m, o + 32)}"})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 36)},{Gets15Fixed16Number(m, o + 40)},{Gets15Fixed16Number(m, o + 44)}"})

                    Dim wC As Integer = m.getUShort(o + 48)
                    Dim bC As Integer = m.getUShort(o + 50)

                    h.Value.Add(New ICCData With {.Description = "Background Color", .Value = wC.ToString})
                    h.Value.Add(New ICCData With {.Description = "Black Color", .Value = bC.ToString})

                    h.Value.Add(New ICCData With {.Description = "ASCII 7-bit comment ", .Value = ""})
                    h.Value.Add(New ICCData With {.Description = "Method of measurement", .Value = ""})
                    h.Value.Add(New ICCData With {.Description = "Measured color data ", .Value = ""})

                Case ICCTagType.mft1
                    Dim o As Integer = h.DataOffset

                    Dim dH, mH As Integer
                    dH = m.getByte(o + 8)
                    mH = m.getByte(o + 9)
                    h.Value.Add(New ICCData With {.Description = "Day", .Value = dH.ToString})
                    h.Value.Add(New ICCData With {.Description = "Mon", .Value = mH.ToString})

                    c = m.getByte(o + 10)
                    h.Value.Add(New ICCData With {.Description = "Year", .Value = c.ToString})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 12)},{Gets15Fixed16Number(m, o + 16)},{Gets15Fixed16Number(m, o + 20)}"})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 24)},{Gets15Fixed16Number(m, o + 28)},{Gets15Fixed16Number(m, o + 32)}"})
                    h.Value.Add(New ICCData With {.Description = "Date Time Number", .Value = $"{Gets15Fixed16Number(m, o + 36)},{Gets15Fixed16Number(m, o + 40)},{Gets15Fixed16Number(m, o + 44)}"})

                    h.Value.Add(New ICCData With {.Description = "ASCII 7-bit comment ", .Value = ""})
                    h.Value.Add(New ICCData With {.Description = "Method of measurement", .Value = ""})
                    h.Value.Add(New ICCData With {.Description = "Measured color data ", .Value = ""})

                Case ICCTagType.mAB
                    Dim o As Integer = h.DataOffset

                    Dim dH, mH As Integer
                    dH = m.getByte(o + 8)
                    mH = m.getByte(o + 9)
                    h.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 12).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 16).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 20).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 24).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 28).ToString})

                Case ICCTagType.mBA
                    Dim o As Integer = h.DataOffset

                    Dim dH, mH As Integer
                    dH = m.getByte(o + 8)
                    mH = m.getByte(o + 9)
                    h.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 12).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 16).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 20).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 24).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getUInteger(o + 28).ToString})

                Case ICCTagType.meas
                    Dim o As Integer = h.DataOffset

                    Dim dH, mH As Integer
                    dH = m.getByte(o + 8)
                    mH = m.getByte(o + 9)
                    h.Value.Add(New ICCData With {.Description = "", .Value = dH.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = mH.ToString})

                    Dim Observer() As String = {"", "", ""}
                    h.Value.Add(New ICCData With {.Description = "", .Value = Observer(m.getInteger(o + 8))})

                    Dim Values() As Double = GetXYZNumber(m, o + 12)
                    h.Value.Add(New ICCData With {.Description = "", .Value = $"{Values(0)},{Values(1)},{Values(2)}"})

                    Dim Geometry() As String = {"", "", ""}
                    h.Value.Add(New ICCData With {.Description = "", .Value = Geometry(m.getInteger(o + 24))})

                    h.Value.Add(New ICCData With {.Description = "", .Value = $"{Getu16Fixed16Number(m, o + 28)}"})

                    Dim MStandard() As String = {"", "Unknown", "ISO Status T Densitometry", "ISO Status E Densitometry", "ISO Status I Densitometry", "DIN (German) Densitometry", "Low-Density Status A", "Low-Density Status M", ""}
                    h.Value.Add(New ICCData With {.Description = "", .Value = MStandard(m.getInteger(o + 32))})

                Case ICCTagType.mluc
                    Dim Unicode, Records As Integer
                    Dim i, o As Integer

                    Unicode = m.getInteger(h.DataOffset + 8)
                    Records = m.getInteger(h.DataOffset + 12)
                    h.Value.Add(New ICCData With {.Description = "Unicode", .Value = Unicode.ToString})
                    h.Value.Add(New ICCData With {.Description = "Records", .Value = Records.ToString})

                    o = h.DataOffset + 16
                    For i = 0 To Math.Min(Unicode, MaxEntries(m, o, 12)) - 1
                        Dim Record = New MultiLocalizedUnicodeEntry(m, o, h.DataOffset)
                        h.Value.Add(New ICCData With {.Description = Record.Language & "," & Record.Country, .Value = Record.Value})
                        o += 12
                    Next

                Case ICCTagType.mpet
                    ' Multi process elements
                    Dim o As Integer = h.DataOffset
                    Dim InputChannels As Integer = m.getUShort(o + 8)
                    Dim OutputChannels As Integer = m.getUShort(o + 10)
                    Dim Elements As Integer = m.getInteger(o + 12)

                    h.Value.Add(New ICCData With {.Description = "", .Value = InputChannels.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = OutputChannels.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = Elements.ToString})

                    Elements = Math.Min(Elements, MaxEntries(m, o + 16, 8))
                    Dim Positions(Elements) As PositionNumber
                    o += 16

                    For i = 0 To Elements - 1
                        Positions(i).Position = m.getInteger(o)
                        o += 4
                        Positions(i).Position = m.getInteger(o)
                        o += 4

                        Dim Signature As String = m.getASCIIZ(Positions(i).Position, 4)
                        h.Value.Add(New ICCData With {.Description = "", .Value = Signature & ")" & GetMultiProcessElementName(Signature) & "("})
                    Next

                    o = h.DataOffset

                Case ICCTagType.ncl2
                    ' Named colors with PCS and device coordinates
                    Dim o As Integer = h.DataOffset
                    Dim Count As Integer = m.getInteger(o + 12)
                    Dim Flags As UInteger = m.getUInteger(o + 8)

                    h.Value.Add(New ICCData With {.Description = "", .Value = (Flags And &HFFFFUI).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = (Flags And &HFFFF0000UI).ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = Count.ToString})

                    Dim Coordinates As Integer = m.getInteger(o + 16)
                    h.Value.Add(New ICCData With {.Description = "", .Value = Coordinates.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getASCIIZ(o + 20, 32)})
                    h.Value.Add(New ICCData With {.Description = "", .Value = m.getASCIIZ(o + 52, 32)})

                    o = h.DataOffset + 84
                    Coordinates = Math.Min(Coordinates, MaxEntries(m, o, 2))
                    Dim Device(Coordinates - 1) As String
                    Dim PCS(2) As Double
                    Count = Math.Min(Count, MaxEntries(m, o, 38 + 2 * Coordinates))

                    For i = 0 To Count - 1
                        Dim ColorName As String = m.getASCIIZ(o, 32)
                        o += 32

                        For n = 0 To 2
                            PCS(n) = GetPCSLAB(m, o)
                            o += 2
                        Next

                        For n = 0 To Coordinates - 1
                            Device(n) = m.getUShort(o).ToString
                            o += 2
                        Next

                        h.Value.Add(New ICCData With {.Description = ColorName, .Value = $"{PCS(0)},{PCS(1)},{PCS(2)}" & String.Join("", Device)})
                    Next

                Case ICCTagType.para
                    ' Parametric curve
                    Dim o As Integer = h.DataOffset
                    Dim FunctionType As Integer = m.getUShort(o + 8)
                    Dim ParameterNames() As String = {"", "", "", "", "", "", ""}
                    Dim Parameters() As Double
                    Dim FunctionText As String

                    Select Case FunctionType
                        Case 0
                            Parameters = New Double(0) {}
                            FunctionText = ""
                        Case 1
                            Parameters = New Double(2) {}
                            FunctionText = ""
                        Case 2
                            Parameters = New Double(3) {}
                            FunctionText = ""
                        Case 3
                            Parameters = New Double(4) {}
                            FunctionText = ""
                        Case 4
                            Parameters = New Double(6) {}
                            FunctionText = ""
                        Case Else
                            Parameters = New Double() {}
                            FunctionText = ""
                    End Select

                    o += 12
                    h.Value.Add(New ICCData With {.Description = "", .Value = FunctionText})

                    For i = 0 To Parameters.GetUpperBound(0)
                        h.Value.Add(New ICCData With {.Description = $"{ParameterNames(i)}", .Value = Gets15Fixed16Number(m, o).ToString()})
                        o += 4
                    Next

                Case ICCTagType.pseq
                    ' Profile sequence description
                    Dim o As Integer = h.DataOffset
                    c = m.getInteger(o + 8)
                    h.Value.Add(New ICCData With {.Description = "", .Value = c.ToString})
                    o += 12

                    For i = 0 To Math.Min(c, MaxEntries(m, o, 20)) - 1
                        Dim Maker As New Manufacturer(m.getASCIIZ(o, 4))
                        o += 4
                        Dim Model As String = m.getASCIIZ(o, 4)
                        o += 4
                        Dim Attributes As New DeviceAttributes(m.getUInteger(o))
                        o += 4
                        Dim Technology As ULong = CULng(m.getUInteger(o)) << 4
                        o += 4
                        Dim ClassOfProfile As New ProfileClass(m.getASCIIZ(o, 4))

                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Maker.Description})
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Model})
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Attributes.Description})
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Technology.ToString})
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = ClassOfProfile.Description})

                        Dim Description As New MultiLocalizedUnicodeType
                        o = Description.ReadEntries(m, o)
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Description.DefaultDescription()})

                        Description = New MultiLocalizedUnicodeType
                        o = Description.ReadEntries(m, o)
                        h.Value.Add(New ICCData With {.Description = $"{i + 1}", .Value = Description.DefaultDescription()})
                    Next

                Case ICCTagType.psid
                    Dim o As Integer = h.DataOffset
                    c = m.getInteger(o + 8)
                    h.Value.Add(New ICCData With {.Description = "", .Value = c.ToString})
                    o += 12

                Case ICCTagType.rcs2
                    Dim o As Integer = h.DataOffset
                    Dim First As Integer = m.getUShort(o + 8)
                    Dim Second As Integer = m.getUShort(o + 10)
                    h.Value.Add(New ICCData With {.Description = "", .Value = First.ToString})
                    h.Value.Add(New ICCData With {.Description = "", .Value = Second.ToString})

                Case ICCTagType.sf32
                    c = h.DataOffset + 8
                    Dim n As Integer = 0
                    For i = c To DataEnd - 1 Step 4
                        h.Value.Add(New ICCData With {.Description = "X Position" & n.ToString, .Value = $"{Gets15Fixed16Number(m, i)}"})
                        n += 1
                    Next

                Case ICCTagType.sig
                    ' Technology Tag
                    h.Value.Add(New ICCData With {.Description = "Technology Signature", .Value = TechSignature(m.getASCIIZ(h.DataOffset + 8, 4))})

                Case ICCTagType.ASCIIZText
                    Dim ASCIILines() As String = {vbNullChar, vbLf, vbCr}
                    Dim Codes As String() = m.getASCIIZ(h.DataOffset + 8, h.DataLength - 8).TrimEnd({ControlChars.Cr, ControlChars.Lf}).Split(ASCIILines, StringSplitOptions.None)

                    h.Value.Add(New ICCData With {.Description = "ASCIZ-Text", .Value = Codes(0)})

                    For i = 1 To Codes.GetUpperBound(0)
                        h.Value.Add(New ICCData With {.Description = "", .Value = Codes(i)})
                    Next

                Case ICCTagType.uf32
                    Dim EntryOffset As Integer = h.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 4
                        h.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = $"{Getu16Fixed16Number(m, i)}"})
                        n += 1
                    Next

                Case ICCTagType.ui16
                    Dim EntryOffset As Integer = h.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 2
                        h.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = m.getUShort(i).ToString})
                        n += 1
                    Next

                Case ICCTagType.ui32
                    Dim EntryOffset As Integer = h.DataOffset + 8
                    Dim n As Integer = 0

                    For i = EntryOffset To DataEnd - 1 Step 4
                        h.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = m.getUInteger(i).ToString})
                        n += 1
                    Next

                Case ICCTagType.ui64

                Case ICCTagType.ui08
                    Dim o As Integer = h.DataOffset + 8
                    Dim Dics As New StringBuilder
                    Dim n As Integer = 0

                    For i = o To DataEnd - 1
                        Dics.Append("!" & m.getByte(i).ToString("00"))
                        n += 1
                        If n = 8 Then
                            n = 0
                            h.Value.Add(New ICCData With {.Description = "", .Value = Dics.ToString(1, Dics.Length - 1)})
                            Dics.Length = 0
                        End If
                    Next

                    If n > 0 Then
                        h.Value.Add(New ICCData With {.Description = "", .Value = Dics.ToString(1, Dics.Length - 1)})
                    End If

                Case ICCTagType.view
                    ' Illuminant, surround and illuminant type
                    Dim o As Integer = h.DataOffset + 8

                    h.Value.Add(New ICCData With {.Description = "", .Value = $"{GetXYZNumber(m, o)(1)},,,Metamerism details îņࡦ"})
                    o += 12
                    h.Value.Add(New ICCData With {.Description = "", .Value = $"{GetXYZNumber(m, o)(1)},,,Metamerism details îņࡦ"})
                    o += 12

                    Dim MStandard() As String = {"", "Unknown", "ISO Status T Densitometry", "ISO Status E Densitometry", "ISO Status I Densitometry", "DIN (German) Densitometry", "Low-Density Status A", "Low-Density Status M", ""}
                    h.Value.Add(New ICCData With {.Description = "", .Value = MStandard(m.getInteger(o))})

                Case ICCTagType.XYZ
                    Dim o As Integer = h.DataOffset + 8
                    Dim n As Integer = 0

                    For i = o To DataEnd - 1 Step 12
                        Dim Values() As Double = GetXYZNumber(m, i)
                        h.Value.Add(New ICCData With {.Description = "Value " & n.ToString, .Value = $"{Values(0)},{Values(1)},{Values(2)}"})
                        n += 1
                    Next

                Case ICCTagType.dict
                    ' Dictionary records with name, value and optional display name and display value
                    Dim o As Integer = h.DataOffset
                    Dim Count As Integer = m.getInteger(o + 8)
                    Dim RecordLength As Integer = m.getInteger(o + 12)
                    o += 16
                    Dim Start As Integer = h.DataOffset

                    For i = 0 To Math.Min(Count, MaxEntries(m, o, 16)) - 1
                        Try
                            Dim KeyName As String = m.getASCIIZ(Start + m.getInteger(o), m.getInteger(o + 4))
                            Dim KeyValue As String = m.getASCIIZ(Start + m.getInteger(o + 8), m.getInteger(o + 12))
                            Dim DisplayName, DisplayValue As String

                            Select Case RecordLength
                                Case 16
                                    DisplayName = ""
                                    DisplayValue = ""
                                    h.Value.Add(New ICCData With {.Description = KeyName, .Value = KeyValue})
                                Case 24
                                    DisplayName = m.getASCIIZ(Start + m.getInteger(o + 16), m.getInteger(o + 20))
                                    DisplayValue = ""
                                    h.Value.Add(New ICCData With {.Description = DisplayName & ")" & KeyName & "(", .Value = KeyValue})
                                Case 32
                                    DisplayName = m.getASCIIZ(Start + m.getInteger(o + 16), m.getInteger(o + 20))
                                    DisplayValue = m.getASCIIZ(Start + m.getInteger(o + 24), m.getInteger(o + 28))
                                    h.Value.Add(New ICCData With {.Description = DisplayName & ")" & KeyName & "(", .Value = DisplayValue & ")" & KeyValue & "("})
                            End Select

                        Catch

                        End Try

                        o += RecordLength
                    Next

                Case ICCTagType.desc
                    Dim o As Integer = h.DataOffset
                    o += 8

                    Do While o <= DataEnd - 5
                        Dim s = m.getInteger(o)
                        Select Case s
                            Case Is <= 0
                                Exit Sub
                            Case Else
                                o += 4
                                h.Value.Add(New ICCData With {.Value = m.getASCIIZ(o, s).Replace(ControlChars.NullChar, ChrW(176))})
                                o += s + 7
                        End Select
                    Loop

            End Select

        End Sub


        Private Shared Function MaxEntries(m As Binary, Offset As Integer, Size As Integer) As Integer
            Return CInt(Math.Max(0L, (CLng(m.Count) - Offset) \ Size))
        End Function

        Public Function GetMultiProcessElementName(h As String) As String

            Select Case h

                Case MultiProcessElements.bACS
                    Return "B curves"
                Case MultiProcessElements.bCSs
                    Return "B curve set"
                Case MultiProcessElements.matf
                    Return "Matrix"
                Case MultiProcessElements.CLUT
                    Return "CLUT"
                Case MultiProcessElements.eCSs
                    Return "e curve set"
                Case MultiProcessElements.IEnt
                    Return "Input entries"
                Case MultiProcessElements.eACS
                    Return "Input entries"
                Case MultiProcessElements.OEnt
                    Return "Output entries"
                Case Else
                    Return h
            End Select

        End Function


        ReadOnly Property Init As Boolean
            Get
                Return _Init
            End Get
        End Property

        ReadOnly Property Header As Header
            Get
                Return _Header
            End Get
        End Property

        ReadOnly Property Tags As List(Of TagStructure)
            Get
                Return _Tags
            End Get
        End Property

        Public Shared Function GetDateTimeFromICCDate(h As Binary) As Date
            If h Is Nothing OrElse h.Count < 12 Then
                Return Nothing
            End If

            Dim D As New Date(h.getUShort(0), h.getUShort(2), h.getUShort(4), h.getUShort(6), h.getUShort(8), h.getUShort(10))

            Return D

        End Function

        Public Shared Function GetDateTimeFromICCDate(h As Binary, m As Integer) As Date
            If h Is Nothing OrElse h.Count < m + 12 Then
                Return Nothing
            End If

            Try
                Dim D As New Date(h.getUShort(m), h.getUShort(m + 2), h.getUShort(m + 4), h.getUShort(m + 6), h.getUShort(m + 8), h.getUShort(m + 10))
                Return D

            Catch
                Return Nothing
            End Try

        End Function

        Public Shared Function Gets15Fixed16Number(h As Binary) As Double

            If h Is Nothing OrElse h.Count < 4 Then
                Return 0
            End If

            Return h.getShort(0) + h.getUShort(2) / 65536

        End Function

        Public Shared Function Gets15Fixed16Number(h As Binary, m As Integer) As Double

            If h Is Nothing OrElse h.Count < m + 4 Then
                Return 0
            End If

            Return h.getShort(m) + h.getUShort(m + 2) / 65536

        End Function

        Public Shared Function Getu16Fixed16Number(h As Binary) As Double

            If h Is Nothing OrElse h.Count < 4 Then
                Return 0
            End If

            Return h.getUShort(0) + h.getUShort(2) / 65536

        End Function

        Public Shared Function Getu16Fixed16Number(h As Binary, m As Integer) As Double

            If h Is Nothing OrElse h.Count < m + 4 Then
                Return 0
            End If

            Return h.getUShort(m) + h.getUShort(m + 2) / 65536

        End Function

        Public Shared Function Getu1Fixed15Number(h As Binary) As Double

            If h Is Nothing OrElse h.Count < 2 Then
                Return 0
            End If

            Dim i As Integer = h.getUShort(0)

            Return ((i And 32768) >> 15) + (i And 32767) / 32768

        End Function

        Public Shared Function Getu1Fixed15Number(h As Binary, m As Integer) As Double

            If h Is Nothing OrElse h.Count < m + 2 Then
                Return 0
            End If

            Dim i As Integer = h.getUShort(m)

            Return ((i And 32768) >> 15) + (i And 32767) / 32768

        End Function

        Public Shared Function Getu8Fixed8Number(h As Binary) As Double

            If h Is Nothing OrElse h.Count < 2 Then
                Return 0
            End If

            Return h.getByte(0) + h.getByte(1) / 256

        End Function

        Public Shared Function Getu8Fixed8Number(h As Binary, m As Integer) As Double

            If h Is Nothing OrElse h.Count < m + 2 Then
                Return 0
            End If

            Return h.getByte(m) + h.getByte(m + 1) / 256

        End Function

        Public Shared Function GetXYZNumber(h As Binary) As Double()

            If h Is Nothing OrElse h.Count < 12 Then
                Return {}
            End If

            Dim d(2) As Double

            d(0) = Gets15Fixed16Number(h, 0)
            d(1) = Gets15Fixed16Number(h, 4)
            d(2) = Gets15Fixed16Number(h, 8)

            Return d

        End Function

        Public Shared Function GetXYZNumber(h As Binary, m As Integer) As Double()

            If h Is Nothing OrElse h.Count < m + 12 Then
                Return {}
            End If

            Dim d(2) As Double

            d(0) = Gets15Fixed16Number(h, m)
            d(1) = Gets15Fixed16Number(h, m + 4)
            d(2) = Gets15Fixed16Number(h, m + 8)

            Return d

        End Function

        Public Shared Function GetPCSLABab(h As Binary, m As Integer) As Double
            Return h.getByte(m) - 128 + (h.getByte(m + 1) / 256)
        End Function


        Public Shared Function GetPCSLAB(h As Binary, m As Integer) As Double
            Return (h.getByte(m) - 128 + (h.getByte(m + 1) / 256)) / 65280 * 65535
        End Function

        Public Shared Function TechSignature(h As String) As String

            Select Case h
                Case "fscn"
                    Return "Film scanner"
                Case "dcam"
                    Return "Digital camera"
                Case "rscn"
                    Return "Reflective scanner"
                Case "ijet"
                    Return "Ink jet printer"
                Case "twax"
                    Return "Thermal wax printer"
                Case "epho"
                    Return "Electro-photographic printer"
                Case "esta"
                    Return "Electrostatic printer"
                Case "dsub"
                    Return "Dye sublimation printer"
                Case "rpho"
                    Return "Photographic paper printer"
                Case "fprn"
                    Return "Film writer"
                Case "vidm"
                    Return "Video monitor"
                Case "vidc"
                    Return "Video camera"
                Case "pjtv"
                    Return "Projection television"
                Case "CRT "
                    Return "Cathode ray tube display"
                Case "PMD "
                    Return "Passive matrix display"
                Case "AMD "
                    Return "Active matrix display"
                Case "KPCD"
                    Return "Photo CD"
                Case "imgs"
                    Return "Photographic image setter"
                Case "grav"
                    Return "Gravure"
                Case "offs"
                    Return "Offset lithography"
                Case "silk"
                    Return "Silkscreen"
                Case "flex"
                    Return "Flexography"
                Case "mpfs"
                    Return "Motion picture film scanner"
                Case "mpfr"
                    Return "Motion picture film recorder"
                Case "dmpc"
                    Return "Digital motion picture camera"
                Case "dcpj"
                    Return "Digital cinema projector"
                Case Else
                    Return h
            End Select

        End Function

        Public Function EliminateNull(Text As String) As String
            If Text Is Nothing Then
                Return ""
            Else
                Return Text
            End If
        End Function

        Public Function [Structure](Optional Level As Integer = 0, Optional Indentation As String = vbTab, Optional Mark As Char = " "c) As String
            Dim Text As New StringBuilder
            Dim i As Integer, n As Integer

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Size.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ColorManagementEngine.Description & "##" & EliminateNull(_Header.ColorManagementEngine.CMM))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Version.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileClass.Description & "##" & EliminateNull(_Header.ProfileClass.Class))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.SourceColorSpace.Description & "##" & EliminateNull(_Header.SourceColorSpace.Space))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DestColorSpace.Description & "##" & EliminateNull(_Header.DestColorSpace.Space))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.CreationTime.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Signatur.Description & "##" & EliminateNull(_Header.Signatur.Signature))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.PrimaryPlattformSignature.Description & "##" & EliminateNull(_Header.PrimaryPlattformSignature.Platform))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.Flags.Description & "##" & EliminateNull(_Header.Flags.Flags.ToString))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceManufacturer.Description & "##" & EliminateNull(_Header.DeviceManufacturer.Manufacturer))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceModel.Description & "##" & EliminateNull(_Header.DeviceModel.Device))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.DeviceAttributes.Description & "##" & EliminateNull(_Header.DeviceAttributes.Attributes.ToString))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.VenderAttributes.ToString)
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.RenderIntent.Description & "##" & EliminateNull(_Header.RenderIntent.RenderType.ToString))
            Text.Append(JPEG.Indent(Level, Indentation) & "│" & Mark)
            For n = 0 To _Header.DestWhitePoint.GetUpperBound(0)
                Text.Append(_Header.DestWhitePoint(n).ToString & "¶")
            Next
            With Text
                .Length = .Length - 2
            End With
            Text.AppendLine()

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileCreator.Description & "##" & EliminateNull(_Header.ProfileCreator.Manufacturer))
            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Header.ProfileID.Description & "##" & EliminateNull(_Header.ProfileID.ID))

            Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & _Tags.Count)

            Level += 1
            For i = 0 To _Tags.Count - 1

                Dim Tag As TagStructure = _Tags(i)

                Text.AppendLine(JPEG.Indent(Level, Indentation) & Tag.Name.Description & ")" & Tag.Name.Name & "(")

                Level += 1

                Try
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & Tag.DataOffset.ToString)
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Mark & Tag.DataLength.ToString)
                    Text.AppendLine(JPEG.Indent(Level, Indentation) & "│" & Tag.Type.Text & "+Ļ" & Mark & Tag.Type.Description)

                    Try
                        Level += 1
                        For n = 0 To Tag.Value.Count - 1
                            Dim ICCVal As ICCData = Tag.Value(n)

                            Text.AppendLine(JPEG.Indent(Level, Indentation) & ICCVal.Description & ";" & Mark & ICCVal.Value)
                        Next
                    Catch

                    Finally
                        Level -= 1
                    End Try

                Catch

                End Try

                Level -= 1

            Next

            Level -= 1

            Return Text.ToString(0, Text.Length - 2)

        End Function

    End Class

End Namespace
