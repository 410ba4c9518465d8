' Defines two batch list entries for EXIF, IPTC and XMP metadata: ValueSet writes a fixed value
' into one variable, and ValueReplace swaps a list of search values for a replacement in one
' variable. Both report through the BatchListItem flags which metadata kind must be read or
' written, and they take their list colours from MetaType through ColorListItem. Save turns an
' entry into a single pipe-separated line and Load turns it back. Lines start with "W" or "S", so
' each Load returns Nothing for the other's lines. Text that IsCharSetASCII7 accepts is stored
' inline with CR and LF swapped for Chr(255) and Chr(254), and other text is stored as UTF-8
' Base64 behind an empty field.
Imports System.Text
Imports RenraRia.Dialog.Routinen.ListBasics

Namespace Batch
    Partial Public Structure ValueSet
        Implements BatchListItem, ColorListItem

        ''' <summary>
        ''' Selects the metadata kind the entry targets; every read/write flag, IPTCVariable and
        ''' colour below is derived from it.
        ''' </summary>
        Public MetaType As MetaType
        Public Variable As String
        Public Value As String

        ''' <summary>
        ''' A set entry never requests reading, and it requests writing only for its own kind, so at
        ''' most one of ExifWrite, IPTCWrite and XMPWrite is True.
        ''' </summary>
        Public Overloads Function ExifRead() As Boolean Implements BatchListItem.ExifRead
            Return False
        End Function

        Public Overloads Function ExifWrite() As Boolean Implements BatchListItem.ExifWrite
            Return MetaType = Batch.MetaType.EXIF
        End Function

        Public Overloads Function IPTCRead() As Boolean Implements BatchListItem.IPTCRead
            Return False
        End Function

        Public Overloads Function IPTCWrite() As Boolean Implements BatchListItem.IPTCWrite
            Return MetaType = Batch.MetaType.IPTC
        End Function

        Public Overloads Function XMPRead() As Boolean Implements BatchListItem.XMPRead
            Return False
        End Function

        Public Overloads Function XMPWrite() As Boolean Implements BatchListItem.XMPWrite
            Return MetaType = Batch.MetaType.XMP
        End Function

        Public Overloads Function Write() As Boolean Implements BatchListItem.Write
            Return False
        End Function

        ''' <summary>
        ''' Builds "W|type|Variable|value" with MetaType as its integer. For Variable "Artist" and
        ''' Value "A", CR, LF, "B", the line ends "|Artist|A" followed by Chr(255), Chr(254) and
        ''' "B". If IsCharSetASCII7 rejects a Value of "é", its UTF-8 bytes C3 A9 encode to "w6k=",
        ''' giving "|Artist||w6k=". The empty fourth field marks the Base64 form for Load.
        ''' </summary>
        Public Function Save() As String Implements BatchListItem.Save
            If TextExtension.IsCharSetASCII7(Value) Then
                Return "W|" & CType(Me.MetaType, Integer) & "|" & Variable & "|" & Value.Replace(vbCr, Chr(255)).Replace(vbLf, Chr(254))
            Else
                Return "W|" & CType(Me.MetaType, Integer) & "|" & Variable & "||" & System.Convert.ToBase64String(Encoding.UTF8.GetBytes(Value))
            End If
        End Function

        ''' <summary>
        ''' Liest einen Eintrag, wie ihn Save schreibt ("W|Typ|Variable|Wert", ein leeres Feld vor dem Wert: Base64)
        ''' </summary>
        Public Function Load(ByVal Text As String) As BatchListItem Implements BatchListItem.Load
            ' "W|t|Artist||w6k=" splits into five parts with an empty Parts(3), so Parts(4) is
            ' decoded. An empty Value saved inline as "W|t|V|" also has an empty Parts(3) but only
            ' four parts, so it takes the plain branch and stays empty.
            If String.IsNullOrEmpty(Text) Then Return Nothing
            Dim Parts() As String = Text.Split("|"c)
            If Parts.Length < 4 OrElse Parts(0) <> "W" Then Return Nothing
            ' CInt throws on a non-numeric type field rather than returning Nothing, and any
            ' integer is accepted as a MetaType.
            MetaType = CType(CInt(Parts(1)), MetaType)
            Variable = Parts(2)
            If Parts.Length > 4 AndAlso Parts(3).Length = 0 Then
                Value = Encoding.UTF8.GetString(System.Convert.FromBase64String(Parts(4)))
            Else
                ' Reverses the substitution in Save, turning Chr(255) back into CR and Chr(254)
                ' back into LF.
                Value = Parts(3).Replace(Chr(255), vbCr).Replace(Chr(254), vbLf)
            End If
            ' Load fills this structure's fields and returns it boxed as BatchListItem, so the
            ' returned item is a separate copy from the variable Load was called on.
            Return Me
        End Function

        Public Overrides Function ToString() As String
            ' CR, LF and Tab become "!" so the list text stays on one line.
            Return $"{ Me.MetaType.ToString}/{Me.Variable }{Value.Replace(vbLf, "!").Replace(vbCr, "!").Replace(vbTab, "!")}#"
        End Function

        ''' <summary>
        ''' Only IPTC entries expose their variable name; EXIF and XMP entries give an empty string.
        ''' </summary>
        Public Function IPTCVariable() As String Implements BatchListItem.IPTCVariable
            Select Case Me.MetaType
                Case Batch.MetaType.IPTC
                    Return Me.Variable
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' EXIF entries get yellow tones and IPTC entries blue tones, while XMP and any other kind
        ''' fall back to white and the system highlight colours. The setters discard what is
        ''' assigned, so the colours change only through MetaType.
        ''' </summary>
        Public Property BackColor() As System.Drawing.Color Implements ColorListItem.BackColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.LightYellow
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.LightSkyBlue
                    Case Else
                        Return System.Drawing.Color.White
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property ForeColor() As System.Drawing.Color Implements ColorListItem.ForeColor
            Get
                Return System.Drawing.Color.Black
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property SelectedBackColor() As System.Drawing.Color Implements ColorListItem.SelectedBackColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.Yellow
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.DeepSkyBlue
                    Case Else
                        Return System.Drawing.SystemColors.Highlight
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property SelectedForeColor() As System.Drawing.Color Implements ColorListItem.SelectedForeColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.Black
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.White
                    Case Else
                        Return System.Drawing.SystemColors.HighlightText
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        ''' <summary>
        ''' Because ValueSet is a structure, Index lives in each copy, and setting it on one copy
        ''' leaves the others unchanged.
        ''' </summary>
        Private _Index As Integer

        Public Property Index As Integer Implements BatchListItem.Index
            Get
                Return _Index
            End Get
            Set(value As Integer)
                _Index = value
            End Set
        End Property

    End Structure

    Partial Public Structure ValueReplace
        Implements BatchListItem, ColorListItem

        Public MetaType As MetaType
        Public Variable As String
        ''' <summary>
        ''' Alternatives to search for; Save joins them with Chr(31) into one field and Load splits
        ''' them back.
        ''' </summary>
        Public SearchValue() As String
        Public ReplaceValue As String

        ''' <summary>
        ''' Unlike ValueSet, a replace entry both reads and writes its own kind, so each Read/Write
        ''' pair here returns the same result.
        ''' </summary>
        Public Overloads Function ExifRead() As Boolean Implements BatchListItem.ExifRead
            Return Me.MetaType = Batch.MetaType.EXIF
        End Function

        Public Overloads Function ExifWrite() As Boolean Implements BatchListItem.ExifWrite
            Return Me.MetaType = Batch.MetaType.EXIF
        End Function

        Public Overloads Function IPTCRead() As Boolean Implements BatchListItem.IPTCRead
            Return Me.MetaType = Batch.MetaType.IPTC
        End Function

        Public Overloads Function IPTCWrite() As Boolean Implements BatchListItem.IPTCWrite
            Return Me.MetaType = Batch.MetaType.IPTC
        End Function

        Public Overloads Function Write() As Boolean Implements BatchListItem.Write
            Return False
        End Function

        ''' <summary>
        ''' Both the joined search text and ReplaceValue must pass IsCharSetASCII7 for the inline
        ''' form; if either fails, both are Base64-encoded, which is why the two Else branches build
        ''' the same line. Search {"a","b"} with replacement "c" gives "…|a" &amp; Chr(31) &amp;
        ''' "b|c". With replacement "é" the line instead ends "||YR9i|w6k=", where YR9i encodes the
        ''' bytes 61 1F 62.
        ''' </summary>
        Public Function Save() As String Implements BatchListItem.Save
            Dim cs As Boolean
            Dim search As String
            search = String.Join(Chr(31), Me.SearchValue)

            If TextExtension.IsCharSetASCII7(search) Then

                If TextExtension.IsCharSetASCII7(Me.ReplaceValue) Then
                    Return "S|" & CType(Me.MetaType, Integer) & "|" & Me.Variable & "|" & String.Join(Chr(31), Me.SearchValue).Replace(vbCr, Chr(255)).Replace(vbLf, Chr(254)) & "|" & Me.ReplaceValue.Replace(vbCr, Chr(255)).Replace(vbLf, Chr(254))

                Else
                    Return "S|" & CType(Me.MetaType, Integer) & "|" & Me.Variable & "||" & System.Convert.ToBase64String(Encoding.UTF8.GetBytes(search)) &
                           "|" & System.Convert.ToBase64String(Encoding.UTF8.GetBytes(Me.ReplaceValue))

                End If
            Else
                Return "S|" & CType(Me.MetaType, Integer) & "|" & Me.Variable & "||" & System.Convert.ToBase64String(Encoding.UTF8.GetBytes(search)) &
                       "|" & System.Convert.ToBase64String(Encoding.UTF8.GetBytes(Me.ReplaceValue))
            End If

        End Function

        ''' <summary>
        ''' Liest einen Eintrag, wie ihn Save schreibt ("S|Typ|Variable|Suchwerte|Ersatz", ein leeres Feld vor den Werten: Base64)
        ''' </summary>
        Public Function Load(ByVal Text As String) As BatchListItem Implements BatchListItem.Load
            ' Inline lines split into five parts, and Base64 lines split into six with an empty
            ' Parts(3). The six-part check guards the read of Parts(5). "S|t|Var||YR9i|w6k="
            ' decodes to the search text "a" & Chr(31) & "b" and the replacement "é".
            If String.IsNullOrEmpty(Text) Then Return Nothing
            Dim Parts() As String = Text.Split("|"c)
            If Parts.Length < 5 OrElse Parts(0) <> "S" Then Return Nothing
            MetaType = CType(CInt(Parts(1)), MetaType)
            Variable = Parts(2)
            Dim Search As String
            If Parts.Length > 5 AndAlso Parts(3).Length = 0 Then
                Search = Encoding.UTF8.GetString(System.Convert.FromBase64String(Parts(4)))
                ReplaceValue = Encoding.UTF8.GetString(System.Convert.FromBase64String(Parts(5)))
            Else
                Search = Parts(3).Replace(Chr(255), vbCr).Replace(Chr(254), vbLf)
                ReplaceValue = Parts(4).Replace(Chr(255), vbCr).Replace(Chr(254), vbLf)
            End If
            ' Split always yields at least one element, so an empty search field comes back as an
            ' array holding one empty string.
            SearchValue = Search.Split(Chr(31))
            ' As in ValueSet.Load, the fields of this structure are filled and a boxed copy is
            ' returned.
            Return Me
        End Function

        Public Overrides Function ToString() As String
            ' Labels the two halves with the localized Search and ReplaceWith resource strings and
            ' flattens line breaks and tabs to "!" in both values.
            Return $"{Me.MetaType.ToString}/{ Me.Variable }ģ{ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.Search)}ģ{String.Join("Ȣ̣", Me.SearchValue).Replace(vbLf, "!").Replace(vbCr, "!").Replace(vbTab,"!")}ĬȤ̮мԡ{ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.ReplaceWith)}ģ{Me.ReplaceValue.Replace(vbLf, "!").Replace(vbCr, "!").Replace(vbTab, "!")} Ĩ"
        End Function

        ''' <summary>
        ''' Only IPTC entries report a variable name, as in ValueSet.
        ''' </summary>
        Public Function IPTCVariable() As String Implements BatchListItem.IPTCVariable
            Select Case Me.MetaType
                Case Batch.MetaType.IPTC
                    Return Me.Variable
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Uses the same MetaType palette as ValueSet, so set and replace entries of one kind look
        ''' alike in the list; the setters here also ignore the assigned value.
        ''' </summary>
        Public Overloads Property BackColor() As System.Drawing.Color Implements ColorListItem.BackColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.LightYellow
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.LightSkyBlue
                    Case Else
                        Return System.Drawing.Color.White
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property ForeColor() As System.Drawing.Color Implements ColorListItem.ForeColor
            Get
                Return System.Drawing.Color.Black
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property SelectedBackColor() As System.Drawing.Color Implements ColorListItem.SelectedBackColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.Yellow
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.DeepSkyBlue
                    Case Else
                        Return System.Drawing.SystemColors.Highlight
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        Public Property SelectedForeColor() As System.Drawing.Color Implements ColorListItem.SelectedForeColor
            Get
                Select Case Me.MetaType
                    Case Batch.MetaType.EXIF
                        Return System.Drawing.Color.Black
                    Case Batch.MetaType.IPTC
                        Return System.Drawing.Color.White
                    Case Else
                        Return System.Drawing.SystemColors.HighlightText
                End Select
            End Get
            Set(value As System.Drawing.Color)

            End Set
        End Property

        ''' <summary>
        ''' Holds the position reported through BatchListItem.Index, kept separately in each
        ''' structure copy.
        ''' </summary>
        Private _Index As Integer

        Public Property Index As Integer Implements BatchListItem.Index
            Get
                Return _Index
            End Get
            Set(value As Integer)
                _Index = value
            End Set
        End Property

        ''' <summary>
        ''' XMP entries request both reading and writing, which completes the symmetric flags for
        ''' all three kinds.
        ''' </summary>
        Public Overloads Function XMPRead() As Boolean Implements BatchListItem.XMPRead
            Return Me.MetaType = Batch.MetaType.XMP
        End Function

        Public Overloads Function XMPWrite() As Boolean Implements BatchListItem.XMPWrite
            Return Me.MetaType = Batch.MetaType.XMP
        End Function

    End Structure

End Namespace
