' Parses HTML source into a tree of nodes and decodes escaped text, serving as the shared base
' that every node type derives from. ParseHtml is a small state machine driven by the Stage enum.
' It reads one element, a run of text or a comment from a ByRef index and recurses once for each
' child element. The word, colour and whitespace helpers move that same ByRef index through the
' source, so each call continues where the last one stopped. DecodeHTMLText separately turns %xx
' escapes and &...; references back into characters, using a Latin-1 lookup string built once when
' the type is initialized. Derived types supply searching, content and formatting, and the base
' attribute indexers return Nothing and refuse writes.
Imports System.Globalization
Imports System.Text

Namespace RenraRia.HTML
    ''' <summary>
    ''' Holds only the node name per instance; all the parsing and decoding members are Shared and
    ''' can be used without an instance.
    ''' </summary>
    Public MustInherit Class BaseTag
        ''' <summary>
        ''' States of the ParseHtml scanner: Empty before the node's first '&lt;', Name while
        ''' reading the tag name, Tag inside the opening tag between attributes, PropertyName while
        ''' reading one attribute, and Value for the content up to the matching closing tag.
        ''' </summary>
        Protected Enum Stage
            Empty
            Tag
            Name
            PropertyName
            Value
        End Enum

        ' public properties and methods ============================================================
        Public Overridable Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' Lookups, content and formatting are implemented by each derived node type; the optional
        ''' SearchInChildren flag is False when a caller omits it.
        ''' </summary>
        Public MustOverride Function GetTagsByName(ByVal Name As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

        Public MustOverride Function GetTagsByID(ByVal ID As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

        Public MustOverride Function GetTagsByPropertyName(ByVal PropertyName As String, Optional SearchInChildren As Boolean = False) As List(Of BaseTag)

        Public MustOverride Property Content As String

        Public MustOverride Function FormatContent(ByVal CharInLine As Int32, ByVal Tab As String) As String

        ''' <summary>
        ''' Base nodes report no properties; a derived type that holds attributes can override this
        ''' together with the two indexers below.
        ''' </summary>
        Public Overridable Function HasProperties() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Default indexer for attribute lookup by name. In this base type a read gives Nothing and
        ''' a write throws NotSupportedException carrying the runtime type name, unless a derived
        ''' type overrides it.
        ''' </summary>
        Default Public Overridable Property [Property](ByVal Name As String) As TagProperty
            Get
                Return Nothing
            End Get
            Set(value As TagProperty)
                Throw New NotSupportedException(Me.GetType.Name & "")
            End Set
        End Property

        ''' <summary>
        ''' Same contract as the default indexer, but for the attribute's string value: Nothing on
        ''' read and NotSupportedException on write unless overridden.
        ''' </summary>
        Public Overridable Property PropertyValue(Name As String) As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                Throw New NotSupportedException(Me.GetType.Name & "")
            End Set
        End Property

        ''' <summary>
        ''' Decodes percent escapes and character references in one left-to-right pass.
        ''' JustAfterLastIndex marks the first input character not yet copied to Res, so plain text
        ''' between markers is appended in bulk and any marker that fails to decode is copied
        ''' through later as literal text. For example "x%41&amp;#66;y" gives "xABy".
        ''' </summary>
        Public Shared Function DecodeHTMLText(ByVal Value As String) As String
            ' Nothing yields an empty string rather than Nothing.
            If Value Is Nothing Then Return ""
            Dim i As Int32, JustAfterLastIndex As Int32
            Dim len As Int32 = Value.Length
            Dim Res As StringBuilder, cIndex As Int32, eIndex As Int32, c As Char
            Dim cStage As String

            ' Only '%' and '&' can start an escape; with neither present the input is returned
            ' unchanged and no builder is created.
            cIndex = Value.IndexOfAny(New Char() {"%"c, "&"c})
            JustAfterLastIndex = 0
            If cIndex = -1 Then Return DirectCast(Value.Clone(), String)

            Res = New StringBuilder

            Do While cIndex > -1
                ' Copies the literal run from the end of the last decoded escape up to this
                ' marker; after a failed decode this run also carries the failed marker's text.
                Res.Append(Value.Substring(JustAfterLastIndex, cIndex - JustAfterLastIndex))
                Select Case Value(cIndex)
                    Case "%"c
                        ' A '%' needs two more characters after it, and both must parse as hex:
                        ' "%41" becomes 'A' and skips three characters, while "%4" at the end or
                        ' "%zz" leaves JustAfterLastIndex unchanged, so that text stays literal.
                        If cIndex + 2 < len Then
                            'decode %xx
                            If Int32.TryParse(Value.Substring(cIndex + 1, 2), NumberStyles.AllowHexSpecifier, My.Application.Culture, i) Then
                                If i > -1 AndAlso i <= 65535 Then Res.Append(ChrW(i)) : JustAfterLastIndex = cIndex + 3
                            End If
                        End If

                    Case "&"c
                        ' A reference runs to the next ';' anywhere later in the text, and without
                        ' one the '&' is kept literally. Because the search is unbounded, "a & b;
                        ' c" takes " b" as the name, matches no entry and is written back as "&
                        ' b;".
                        eIndex = Value.IndexOf(";"c, cIndex + 1)
                        If eIndex > -1 Then
                            ' cIndex moves past '&' so the checks below read the reference body;
                            ' the marker search at the end of the loop starts after this advanced
                            ' position unless a decode moved JustAfterLastIndex further.
                            cIndex += 1
                            If Value(cIndex) = "#"c Then
                                cIndex += 1
                                'its escaped character code
                                c = Value(cIndex)
                                ' Both 'x' and 'X' select the hexadecimal form.
                                If c.ToString.ToLower = "x" Then
                                    cIndex += 1
                                    '&#xnnnn;
                                    If Int32.TryParse(Value.Substring(cIndex, eIndex - cIndex), NumberStyles.AllowHexSpecifier, My.Application.Culture, i) Then
                                        ' Hex digits between the 'x' and the ';' are parsed, so
                                        ' "&#x41;" gives 'A'. An empty body, a non-hex character
                                        ' or a value above 65535 fails, which leaves the whole
                                        ' reference as literal text. Only single UTF-16 code units
                                        ' are produced, so references above that range are not
                                        ' decoded.
                                        If i > -1 AndAlso i <= 65535 Then Res.Append(ChrW(i)) : JustAfterLastIndex = eIndex + 1
                                    End If
                                Else
                                    '&#nnnn;
                                    If Int32.TryParse(Value.Substring(cIndex, eIndex - cIndex), NumberStyles.Integer, My.Application.Culture, i) Then
                                        ' Decimal form, so "&#65;" gives 'A'. NumberStyles.Integer
                                        ' accepts surrounding whitespace and a sign, so "&# 65;"
                                        ' also decodes; a negative number parses but is refused by
                                        ' the range check and stays literal.
                                        If i > -1 AndAlso i <= 65535 Then Res.Append(ChrW(i)) : JustAfterLastIndex = eIndex + 1
                                    End If
                                End If
                            Else
                                'its named HTML character
                                cStage = Value.Substring(cIndex, eIndex - cIndex)

                                ' Named references are looked up by the exact text between '&' and
                                ' ';'. Each entry appends a literal character, a ChrW code or a
                                ' character taken from the Latin-1 string; a name found in no
                                ' entry reaches Case Else.
                                Select Case cStage
                                    Case "" : Res.Append("#")
                                    Case "" : Res.Append("'")
                                    Case "" : Res.Append("")
                                    Case "" : Res.Append("")
                                    Case "" : Res.Append("•"c)
                                    Case "prime" : Res.Append("′"c)
                                    Case "" : Res.Append("‾"c)
                                    Case "" : Res.Append("⁄"c)
                                    Case "" : Res.Append("℘"c)
                                    Case "" : Res.Append("ℑ"c)
                                    Case "" : Res.Append("ℜ"c)
                                    Case "" : Res.Append("™"c)
                                    Case "" : Res.Append(ChrW(8364))
                                    Case "" : Res.Append("ℵ"c)
                                    Case "" : Res.Append("♠"c)
                                    Case "" : Res.Append("♣"c)
                                    Case "" : Res.Append("♥"c)
                                    Case "" : Res.Append("♦"c)
                                    Case "ensp" : Res.Append(ChrW(8194))
                                    Case "emsp" : Res.Append(ChrW(8195))
                                    Case "thinsp" : Res.Append(ChrW(8201))
                                    Case "zwnj" : Res.Append(ChrW(8204))
                                    Case "zwj" : Res.Append(ChrW(8205))
                                    Case "lrm" : Res.Append(ChrW(8206))
                                    Case "rlm" : Res.Append(ChrW(8207))
                                    Case "ndash" : Res.Append("–"c)
                                    Case "mdash" : Res.Append("—"c)
                                    Case "lsquo" : Res.Append(ChrW(8216))
                                    Case "rsquo" : Res.Append(ChrW(8217))
                                    Case "sbquo" : Res.Append(ChrW(8218))
                                    Case "ldquo" : Res.Append(ChrW(8220))
                                    Case "rdquo" : Res.Append(ChrW(8221))
                                    Case "bdquo" : Res.Append(ChrW(8222))
                                    Case "dagger" : Res.Append("†"c)
                                    Case "Dagger" : Res.Append(ChrW(8225))
                                    Case "" : Res.Append("…"c)
                                    Case "permil" : Res.Append("‰"c)
                                    Case "lsaquo" : Res.Append("‹"c)
                                    Case "rsaquo" : Res.Append("›"c)

                                    ' This block maps each Latin-1 entity name to the character at
                                    ' the same code in _8859_1_Chars; for example "copy" reads
                                    ' index 169 and "yuml" reads index 255.
                                    Case "" : Res.Append(_8859_1_Chars(160))
                                    Case "iexcl" : Res.Append(_8859_1_Chars(161))
                                    Case "cent" : Res.Append(_8859_1_Chars(162))
                                    Case "pound" : Res.Append(_8859_1_Chars(163))
                                    Case "curren" : Res.Append(_8859_1_Chars(164))
                                    Case "yen" : Res.Append(_8859_1_Chars(165))
                                    Case "brvbar" : Res.Append(_8859_1_Chars(166))
                                    Case "sect" : Res.Append(_8859_1_Chars(167))
                                    Case "uml" : Res.Append(_8859_1_Chars(168))
                                    Case "copy" : Res.Append(_8859_1_Chars(169))
                                    Case "ordf" : Res.Append(_8859_1_Chars(170))
                                    Case "laquo" : Res.Append(_8859_1_Chars(171))
                                    Case "not" : Res.Append(_8859_1_Chars(172))
                                    Case "shy" : Res.Append(_8859_1_Chars(173))
                                    Case "reg" : Res.Append(_8859_1_Chars(174))
                                    Case "macr" : Res.Append(_8859_1_Chars(175))
                                    Case "deg" : Res.Append(_8859_1_Chars(176))
                                    Case "plusmn" : Res.Append(_8859_1_Chars(177))
                                    Case "sup2" : Res.Append(_8859_1_Chars(178))
                                    Case "sup3" : Res.Append(_8859_1_Chars(179))
                                    Case "acute" : Res.Append(_8859_1_Chars(180))
                                    Case "micro" : Res.Append(_8859_1_Chars(181))
                                    Case "para" : Res.Append(_8859_1_Chars(182))
                                    Case "middot" : Res.Append(_8859_1_Chars(183))
                                    Case "cedil" : Res.Append(_8859_1_Chars(184))
                                    Case "sup1" : Res.Append(_8859_1_Chars(185))
                                    Case "ordm" : Res.Append(_8859_1_Chars(186))
                                    Case "raquo" : Res.Append(_8859_1_Chars(187))
                                    Case "frac14" : Res.Append(_8859_1_Chars(188))
                                    Case "frac12" : Res.Append(_8859_1_Chars(189))
                                    Case "frac34" : Res.Append(_8859_1_Chars(190))
                                    Case "iquest" : Res.Append(_8859_1_Chars(191))
                                    Case "Agrave" : Res.Append(_8859_1_Chars(192))
                                    Case "Aacute" : Res.Append(_8859_1_Chars(193))
                                    Case "Acirc" : Res.Append(_8859_1_Chars(194))
                                    Case "Atilde" : Res.Append(_8859_1_Chars(195))
                                    Case "Auml" : Res.Append(_8859_1_Chars(196))
                                    Case "Aring" : Res.Append(_8859_1_Chars(197))
                                    Case "AElig" : Res.Append(_8859_1_Chars(198))
                                    Case "Ccedil" : Res.Append(_8859_1_Chars(199))
                                    Case "Egrave" : Res.Append(_8859_1_Chars(200))
                                    Case "Eacute" : Res.Append(_8859_1_Chars(201))
                                    Case "Ecirc" : Res.Append(_8859_1_Chars(202))
                                    Case "Euml" : Res.Append(_8859_1_Chars(203))
                                    Case "Igrave" : Res.Append(_8859_1_Chars(204))
                                    Case "Iacute" : Res.Append(_8859_1_Chars(205))
                                    Case "Icirc" : Res.Append(_8859_1_Chars(206))
                                    Case "Iuml" : Res.Append(_8859_1_Chars(207))
                                    Case "ETH" : Res.Append(_8859_1_Chars(208))
                                    Case "Ntilde" : Res.Append(_8859_1_Chars(209))
                                    Case "Ograve" : Res.Append(_8859_1_Chars(210))
                                    Case "Oacute" : Res.Append(_8859_1_Chars(211))
                                    Case "Ocirc" : Res.Append(_8859_1_Chars(212))
                                    Case "Otilde" : Res.Append(_8859_1_Chars(213))
                                    Case "Ouml" : Res.Append(_8859_1_Chars(214))
                                    Case "times" : Res.Append(_8859_1_Chars(215))
                                    Case "Oslash" : Res.Append(_8859_1_Chars(216))
                                    Case "Ugrave" : Res.Append(_8859_1_Chars(217))
                                    Case "Uacute" : Res.Append(_8859_1_Chars(218))
                                    Case "Ucirc" : Res.Append(_8859_1_Chars(219))
                                    Case "Uuml" : Res.Append(_8859_1_Chars(220))
                                    Case "Yacute" : Res.Append(_8859_1_Chars(221))
                                    Case "THORN" : Res.Append(_8859_1_Chars(222))
                                    Case "szlig" : Res.Append(_8859_1_Chars(223))
                                    Case "agrave" : Res.Append(_8859_1_Chars(224))
                                    Case "aacute" : Res.Append(_8859_1_Chars(225))
                                    Case "acirc" : Res.Append(_8859_1_Chars(226))
                                    Case "atilde" : Res.Append(_8859_1_Chars(227))
                                    Case "auml" : Res.Append(_8859_1_Chars(228))
                                    Case "aring" : Res.Append(_8859_1_Chars(229))
                                    Case "aelig" : Res.Append(_8859_1_Chars(230))
                                    Case "ccedil" : Res.Append(_8859_1_Chars(231))
                                    Case "egrave" : Res.Append(_8859_1_Chars(232))
                                    Case "eacute" : Res.Append(_8859_1_Chars(233))
                                    Case "ecirc" : Res.Append(_8859_1_Chars(234))
                                    Case "euml" : Res.Append(_8859_1_Chars(235))
                                    Case "igrave" : Res.Append(_8859_1_Chars(236))
                                    Case "iacute" : Res.Append(_8859_1_Chars(237))
                                    Case "icirc" : Res.Append(_8859_1_Chars(238))
                                    Case "iuml" : Res.Append(_8859_1_Chars(239))
                                    Case "eth" : Res.Append(_8859_1_Chars(240))
                                    Case "ntilde" : Res.Append(_8859_1_Chars(241))
                                    Case "ograve" : Res.Append(_8859_1_Chars(242))
                                    Case "oacute" : Res.Append(_8859_1_Chars(243))
                                    Case "ocirc" : Res.Append(_8859_1_Chars(244))
                                    Case "otilde" : Res.Append(_8859_1_Chars(245))
                                    Case "ouml" : Res.Append(_8859_1_Chars(246))
                                    Case "divide" : Res.Append(_8859_1_Chars(247))
                                    Case "oslash" : Res.Append(_8859_1_Chars(248))
                                    Case "ugrave" : Res.Append(_8859_1_Chars(249))
                                    Case "uacute" : Res.Append(_8859_1_Chars(250))
                                    Case "ucirc" : Res.Append(_8859_1_Chars(251))
                                    Case "uuml" : Res.Append(_8859_1_Chars(252))
                                    Case "yacute" : Res.Append(_8859_1_Chars(253))
                                    Case "thorn" : Res.Append(_8859_1_Chars(254))
                                    Case "yuml" : Res.Append(_8859_1_Chars(255))

                                    ' greek letters
                                    Case "Alpha" : Res.Append("Α"c)
                                    Case "alpha" : Res.Append("α"c)
                                    Case "Beta" : Res.Append(ChrW(914))
                                    Case "beta" : Res.Append(ChrW(946))
                                    Case "Gamma" : Res.Append("Γ"c)
                                    Case "gamma" : Res.Append("γ"c)
                                    Case "Delta" : Res.Append("Δ"c)
                                    Case "delta" : Res.Append("δ"c)
                                    Case "Epsilon" : Res.Append("Ε"c)
                                    Case "epsilon" : Res.Append("ε"c)
                                    Case "" : Res.Append(ChrW(918))
                                    Case "" : Res.Append("ζ"c)
                                    Case "" : Res.Append(ChrW(919))
                                    Case "" : Res.Append(ChrW(951))
                                    Case "Theta" : Res.Append(ChrW(920))
                                    Case "theta" : Res.Append("θ"c)
                                    Case "Iota" : Res.Append("Ι"c)
                                    Case "iota" : Res.Append("ι"c)
                                    Case "Kappa" : Res.Append("Κ"c)
                                    Case "kappa" : Res.Append("κ"c)
                                    Case "Lambda" : Res.Append("Λ"c)
                                    Case "lambda" : Res.Append("λ"c)
                                    Case "Mu" : Res.Append(ChrW(924))
                                    Case "mu" : Res.Append(ChrW(956))
                                    Case "Nu" : Res.Append("Ν"c)
                                    Case "nu" : Res.Append("ν"c)
                                    Case "Xi" : Res.Append("Ξ"c)
                                    Case "xi" : Res.Append("ξ"c)
                                    Case "" : Res.Append("Ο"c)
                                    Case "" : Res.Append("ο"c)
                                    Case "Pi" : Res.Append(ChrW(928))
                                    Case "pi" : Res.Append("π"c)
                                    Case "" : Res.Append("Ρ"c)
                                    Case "" : Res.Append("ρ"c)
                                    Case "" : Res.Append("Σ"c)
                                    Case "" : Res.Append("ς"c)
                                    Case "" : Res.Append("σ"c)
                                    Case "Tau" : Res.Append("Τ"c)
                                    Case "tau" : Res.Append("τ"c)
                                    Case "Upsilon" : Res.Append("Υ"c)
                                    Case "upsilon" : Res.Append("υ"c)
                                    Case "Phi" : Res.Append(ChrW(934))
                                    Case "phi" : Res.Append("φ"c)
                                    Case "Chi" : Res.Append("Χ"c)
                                    Case "chi" : Res.Append("χ"c)
                                    Case "" : Res.Append("Ψ"c)
                                    Case "" : Res.Append("ψ"c)
                                    Case "Omega" : Res.Append(ChrW(937))
                                    Case "omega" : Res.Append(ChrW(969))
                                    Case "" : Res.Append("ϑ"c)
                                    Case "" : Res.Append("ϒ"c)
                                    Case "" : Res.Append("ϖ"c)

                                    ' mathematical symbols
                                    Case "forall" : Res.Append("∀"c)
                                    Case "part" : Res.Append(ChrW(8706))
                                    Case "exist" : Res.Append("∃"c)
                                    Case "empty" : Res.Append("∅"c)
                                    Case "" : Res.Append("∇"c)
                                    Case "" : Res.Append("∈"c)
                                    Case "" : Res.Append("∉"c)
                                    Case "" : Res.Append("∋"c)
                                    Case "" : Res.Append("∏"c)
                                    Case "" : Res.Append("∑"c)
                                    Case "" : Res.Append("−"c)
                                    Case "" : Res.Append("∗"c)
                                    Case "" : Res.Append("√"c)
                                    Case "" : Res.Append("∝"c)
                                    Case "" : Res.Append("∞"c)
                                    Case "ang" : Res.Append("∠"c)
                                    Case "and" : Res.Append("∧"c)
                                    Case "or" : Res.Append("∨"c)
                                    Case "cap" : Res.Append("∩"c)
                                    Case "cup" : Res.Append("∪"c)
                                    Case "" : Res.Append("∫"c)
                                    Case "there4" : Res.Append("∴"c)
                                    Case "" : Res.Append(ChrW(8764))
                                    Case "cong" : Res.Append("≅"c)
                                    Case "asymp" : Res.Append("≈"c)
                                    Case "" : Res.Append("≠"c)
                                    Case "" : Res.Append("≡"c)
                                    Case "" : Res.Append("≤"c)
                                    Case "ge" : Res.Append("≥"c)
                                    Case "" : Res.Append("⊂"c)
                                    Case "" : Res.Append("⊃"c)
                                    Case "" : Res.Append("⊄"c)
                                    Case "sube" : Res.Append("⊆"c)
                                    Case "" : Res.Append("⊇"c)
                                    Case "" : Res.Append(ChrW(8853))
                                    Case "" : Res.Append("⊗"c)
                                    Case "" : Res.Append(ChrW(8869))
                                    Case "" : Res.Append("⋅"c)
                                    Case "loz" : Res.Append("◊"c)
                                    Case "" : Res.Append("⌈"c)
                                    Case "" : Res.Append("⌉"c)
                                    Case "" : Res.Append("⌊"c)
                                    Case "" : Res.Append("⌋"c)
                                    Case "" : Res.Append("〈"c)
                                    Case "" : Res.Append("〉"c)

                                    ' arrows
                                    Case "" : Res.Append("←"c)
                                    Case "" : Res.Append("↑"c)
                                    Case "" : Res.Append(ChrW(8594))
                                    Case "" : Res.Append("↓"c)
                                    Case "" : Res.Append("↔"c)
                                    Case "" : Res.Append("↵"c)
                                    Case "" : Res.Append("⇐"c)
                                    Case "uArr" : Res.Append("⇑"c)
                                    Case "" : Res.Append("⇒"c)
                                    Case "" : Res.Append("⇓"c)
                                    Case "" : Res.Append("⇔"c)

                                    ' Unrecognized names are written back exactly as they
                                    ' appeared, ampersand and semicolon included, and still count
                                    ' as consumed.
                                    Case Else ' unknown reference
                                        Res.Append("&" & Value.Substring(cIndex, eIndex - cIndex) & ";")
                                End Select

                                ' Set for every named branch, known or unknown, so the reference
                                ' text is never copied a second time by the bulk append.
                                JustAfterLastIndex = eIndex + 1
                            End If
                        End If
                End Select

                ' Scanning resumes at whichever position is later. One is one past the marker, so
                ' a marker that failed to decode is not matched again and the loop always
                ' advances. The other is the end of the decoded escape. For "%zz%41" the first '%'
                ' fails, the scan restarts at index 1 and finds '%' at 3, then "%zz" is copied and
                ' 'A' is decoded.
                cIndex = Value.IndexOfAny(New Char() {"%"c, "&"c}, Math.Max(cIndex + 1, JustAfterLastIndex))
            Loop

            ' Copies whatever follows the last decoded escape, including any later markers that
            ' failed to decode.
            Res.Append(Value.Substring(JustAfterLastIndex, len - JustAfterLastIndex))
            Return Res.ToString
        End Function

        ''' <summary>
        ''' Case-insensitive membership test against _SingleTags; a Nothing TagName matches no
        ''' entry.
        ''' </summary>
        Public Shared Function IsSingleTag(ByVal TagName As String) As Boolean
            Return Array.Exists(_SingleTags, Function(ByVal str As String) str.Equals(TagName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Same test against _SingleTagsWithProperties. The two lists share "img", so a caller that
        ''' checks IsSingleTag first handles img through that branch.
        ''' </summary>
        Public Shared Function IsSingleTagWithProperties(ByVal TagName As String) As Boolean
            Return Array.Exists(_SingleTagsWithProperties, Function(ByVal str As String) str.Equals(TagName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Expects StartIndex on a '&lt;'. It counts '&lt;' as +1 and '&gt;' as -1 and stops at the
        ''' '&gt;' that brings the count back to zero, so brackets nested inside a comment are
        ''' balanced: for "&lt;!-- &lt;b&gt; --&gt;" from index 0 the count goes 1, 2, 1, 0 at the
        ''' final '&gt;'. FindClosingTag chooses between that '&gt;' index and the index just after
        ''' it. With no balancing '&gt;' the result is Source.Length either way.
        ''' </summary>
        Public Shared Function FindTagEnd(ByVal Source As String, ByVal StartIndex As Int32, ByVal FindClosingTag As Boolean) As Int32
            Dim openedTags As Int32 = 0
            Dim closeTag As Int32 = -1

            For i As Int32 = StartIndex To Source.Length - 1
                Select Case Source(i)
                    Case "<"c
                        openedTags += 1
                    Case ">"c
                        openedTags -= 1
                        If openedTags = 0 Then
                            closeTag = i
                            Exit For
                        End If
                End Select
            Next

            If closeTag = -1 Then
                Return Source.Length
            Else
                If FindClosingTag Then
                    Return closeTag
                Else
                    Return closeTag + 1
                End If
            End If
        End Function

        ''' <summary>
        ''' Collapses every run of whitespace to one space and drops leading and trailing
        ''' whitespace, so "  a \n b  " gives "a b". Input that is Nothing, empty or all whitespace
        ''' returns String.Empty.
        ''' </summary>
        Public Shared Function ClearValue(ByVal Value As String) As String
            If String.IsNullOrWhiteSpace(Value) Then Return String.Empty

            Dim c As Char
            ' The output is never longer than the input, so a buffer of the input's length is
            ' enough; Index counts the characters written.
            Dim NewValue(Value.Length - 1) As Char

            Try
                Dim Index As Int32 = 0
                ' Starting at True suppresses leading whitespace, because a space is only written
                ' after a non-whitespace character.
                Dim LastCharWasWhiteSpace As Boolean = True

                For i As Int32 = 0 To NewValue.GetUpperBound(0)
                    c = Value.Chars(i)
                    If Char.IsWhiteSpace(c) Then
                        If Not LastCharWasWhiteSpace Then
                            NewValue(Index) = " "c
                            Index += 1
                            LastCharWasWhiteSpace = True
                        End If
                    Else
                        NewValue(Index) = c
                        Index += 1
                        LastCharWasWhiteSpace = False
                    End If
                Next

                ' A final whitespace run leaves exactly one trailing space, and stepping Index
                ' back removes it. The whitespace-only guard above ensures a non-space character
                ' was written first, so Index cannot drop below zero.
                If LastCharWasWhiteSpace Then Index -= 1

                Return New String(NewValue, 0, Index)
            Catch
                Return Value
            Finally
                NewValue = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Separators are the Unicode space, line and paragraph separators tested by
        ''' Char.IsSeparator, plus = &lt; &gt; both quote marks and both slashes. Tab, CR and LF are
        ''' control characters rather than separators, so they do not count here.
        ''' </summary>
        Public Shared Function IsWordSeparator(ByVal c As Char) As Boolean
            ' The Static local keeps one array across all calls instead of building it on every
            ' call.
            Static WordSeparators() As Char = New Char() {"="c, "<"c, ">"c, """"c, "'"c, "/"c, "\"c}
            Return If(Char.IsSeparator(c), True, Array.Exists(WordSeparators, Function(ByVal ch As Char) ch = c))
        End Function

        ''' <summary>
        ''' Advances the caller's index past whitespace, never moving backwards and stopping at
        ''' Source.Length at most.
        ''' </summary>
        Public Shared Sub JumpOverWhiteSpace(ByVal Source As String, ByRef StartIndex As Int32)
            Dim len As Int32 = Source.Length

            Do While StartIndex < len AndAlso Char.IsWhiteSpace(Source(StartIndex))
                StartIndex += 1
            Loop
        End Sub

        ''' <summary>
        ''' Always moves at least one character, then skips word separators and returns the first
        ''' non-separator index or Source.Length. The return value is fixed before Finally runs, so
        ''' with JumpBackwards the caller's index ends one short of it, and the Next step of a For
        ''' loop then lands on that character. From '&lt;' at 0 in "&lt; div" the result is 2 and
        ''' the index is left at 1.
        ''' </summary>
        Public Shared Function GoToNextWord(ByVal Source As String, ByRef StartIndex As Int32, ByVal JumpBackwards As Boolean) As Int32
            Dim len As Int32 = Source.Length

            Do
                StartIndex += 1

                If StartIndex < len AndAlso IsWordSeparator(Source(StartIndex)) Then Continue Do
                Exit Do
            Loop

            Try
                Return StartIndex
            Finally
                If JumpBackwards Then StartIndex = StartIndex - 1
            End Try
        End Function

        ''' <summary>
        ''' Reads a run of letters, digits and '$' from StartIndex; any other character, such as '-'
        ''' or ':', ends it, and a non-matching first character gives an empty string. The caller's
        ''' index ends just past the word, or on its last character with JumpBackwards. In "div
        ''' class" from 0 the word is "div" and the index ends at 3, or at 2 with JumpBackwards.
        ''' </summary>
        Public Shared Function GetWord(ByVal Source As String, ByRef StartIndex As Int32, ByVal JumpBackwards As Boolean) As String
            Dim len As Int32 = Source.Length, c As Char
            Dim n As Int32 = StartIndex

            Do While StartIndex < len
                c = Source(StartIndex)
                If Char.IsLetterOrDigit(c) OrElse c = "$" Then
                    StartIndex += 1
                Else
                    Exit Do
                End If
            Loop

            Try
                Return Source.Substring(n, StartIndex - n)
            Finally
                If JumpBackwards Then StartIndex = StartIndex - 1
            End Try
        End Function

        ''' <summary>
        ''' Reads a colour value such as "#ff00cc": hex digits plus at most one '#', stopping at any
        ''' other character. Index handling matches GetWord, so with JumpBackwards the index rests
        ''' on the last character read.
        ''' </summary>
        Public Shared Function GetColor(ByVal Source As String, ByRef StartIndex As Int32, ByVal JumpBackwards As Boolean) As String
            Dim len As Int32 = Source.Length, c As Char
            Dim n As Int32 = StartIndex
            Dim FoundSym As Boolean = False

            Do While StartIndex < len
                c = Source.Chars(StartIndex)
                Select Case c
                    Case "#"c
                        ' A second '#' ends the value, so "#abc#def" yields "#abc".
                        If FoundSym Then Exit Do Else FoundSym = True
                    Case "0"c To "9"c
                    Case "a"c To "f"c
                    Case "A"c To "F"c
                    Case Else
                        Exit Do
                End Select

                StartIndex += 1
            Loop

            Try
                Return Source.Substring(n, StartIndex - n)
            Finally
                If JumpBackwards Then StartIndex = StartIndex - 1
            End Try
        End Function

        ' private parts ===============================================================
        Protected _Name As String
        ''' <summary>
        ''' Tag names that never get an end tag; ParseHtml turns child elements with these names
        ''' into SingleTag nodes without attributes.
        ''' </summary>
        Protected Shared _SingleTags() As String = New String() {"img", "br", "hr"}
        ''' <summary>
        ''' Names that never get an end tag but keep their attributes; child elements with these
        ''' names become Tag nodes with HasEndTag set to False.
        ''' </summary>
        Protected Shared _SingleTagsWithProperties() As String = New String() {"img", "input", "meta", "link"}
        ''' <summary>
        ''' A 256-character string whose character at index k has code k, used by the Latin-1 entity
        ''' block in DecodeHTMLText.
        ''' </summary>
        Private Shared _8859_1_Chars As String = Get8859_1Chars()

        ''' <summary>
        ''' Repeats Value Count times, so (3, "ab") gives "ababab" and a Count of zero gives an
        ''' empty string; the builder is pre-sized to the exact result length.
        ''' </summary>
        Protected Shared Function GetStringOfString(ByVal Count As Int32, ByVal Value As String) As String
            Dim sb As New StringBuilder(Count * Value.Length)

            For i As Int32 = 0 To Count - 1 : sb.Append(Value) : Next i
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Parses one node starting at StartIndex and leaves StartIndex just past the text it
        ''' consumed, so the caller can continue from there. A run of text or a comment is returned
        ''' only as an entry of Childs, with Name left as passed in. An element gets its lowercased
        ''' name, its attributes and its nested children filled in. The For variable i is moved
        ''' directly, and helpers called with JumpBackwards leave it one short so that the loop's
        ''' Next step lands on the intended character.
        ''' </summary>
        Protected Shared Sub ParseHtml(ByVal Source As String, ByRef StartIndex As Int32, ByRef Name As String, ByRef Properties As List(Of TagProperty), ByRef Childs As List(Of BaseTag), ByRef HasEndTag As Boolean, ByRef IsSingleXMLLikeTag As Boolean)
            Dim len As Int32 = Source.Length, c As Char
            Dim n As Int32 = 0
            Dim Stage As Stage = Stage.Empty, PropName As String, PropValue As String, Delimiter As String
            Dim ChildName As String, ChildProperties As List(Of TagProperty), ChildChilds As List(Of BaseTag)
            Dim ChildHasEndTag As Boolean, ChildIsSingleXMLLikeTag As Boolean
            Dim NextIndex As Int32, CloseName As String

            ' The output lists are always replaced with new instances, so any lists the caller
            ' passes in are not filled.
            Properties = New List(Of TagProperty)
            Childs = New List(Of BaseTag)
            HasEndTag = True : IsSingleXMLLikeTag = False

            ' Leading whitespace is skipped up front, so a node that starts with text begins on a
            ' non-whitespace character.
            Do While StartIndex < len AndAlso Char.IsWhiteSpace(Source(StartIndex))
                StartIndex += 1
            Loop

            For i As Int32 = StartIndex To len - 1
                c = Source.Chars(i)

                Select Case Stage
                    ' Find opening tag start
                    Case Stage.Empty
                        Select Case c
                            Case "<"c
                                Stage = Stage.Name
                                ' '<!' starts a comment or declaration. The whole bracket-balanced
                                ' span found by FindTagEnd becomes one CommentTag, and this call
                                ' ends just after it.
                                If i < len - 1 AndAlso Source.Chars(i + 1) = "!"c Then
                                    HasEndTag = False
                                    n = FindTagEnd(Source, i, False)
                                    Childs.Add(New CommentTag(Source.Substring(i, n - i)))
                                    StartIndex = n
                                    Exit Sub
                                Else
                                    ' Skips the separators after '<', including a '/', and leaves
                                    ' i one before the name so that the For step moves onto it.
                                    GoToNextWord(Source, i, True)
                                End If

                            Case Else ' text before the tag
                                ' Text before any tag runs to the next '<' or to the end of the
                                ' source. It is collapsed with ClearValue and returned as a lone
                                ' ValueTag with Name unchanged, so the caller merges it in as
                                ' loose content.
                                n = Source.IndexOf("<"c, i)
                                If n = -1 Then n = Source.Length
                                Dim Value As String = Source.Substring(i, n - i)
                                StartIndex = n
                                If Not String.IsNullOrWhiteSpace(Value) Then Childs.Add(New ValueTag(ClearValue(Value)))
                                Return
                        End Select

                    ' Read name
                    Case Stage.Name
                        ' GetWord with JumpBackwards leaves i on the name's last character. A name
                        ' in either single-tag list marks an element with no end tag.
                        Name = GetWord(Source, i, True).ToLower
                        HasEndTag = Not (IsSingleTag(Name) OrElse IsSingleTagWithProperties(Name))
                        Stage = Stage.Tag

                    ' Opened opening-tag
                    Case Stage.Tag
                        ' Inside the opening tag, whitespace and any character not listed here are
                        ' skipped.
                        Select Case True
                            Case c = ">"c
                                Stage = Stage.Value
                                ' A tag without an end tag is complete at its '>', so StartIndex
                                ' moves past it and the call returns; otherwise content parsing
                                ' starts at the next character.
                                If Not HasEndTag Then StartIndex = i + 1 : Return
                            Case c = "/"c
                                ' <br/>
                                HasEndTag = False
                                IsSingleXMLLikeTag = True
                            Case Char.IsWhiteSpace(c)
                            Case Char.IsLetter(c)
                                Stage = Stage.PropertyName
                                ' Steps back so that the next iteration reads this letter again as
                                ' the first character of the attribute name.
                                i = i - 1
                        End Select

                    Case Stage.PropertyName
                        ' Without JumpBackwards, i ends just past the name and then past any
                        ' whitespace, on the next meaningful character.
                        PropName = GetWord(Source, i, False)
                        JumpOverWhiteSpace(Source, i)
                        ' When the source ends right after the name, it is stored as a property
                        ' without a value and StartIndex is set to the end.
                        If i >= len Then
                            Properties.Add(New TagProperty(PropName))
                            StartIndex = i
                            Return
                        End If

                        If Source.Chars(i) = "="c Then
                            i += 1
                            JumpOverWhiteSpace(Source, i)
                            If i >= len Then
                                Properties.Add(New TagProperty(PropName))
                                StartIndex = i
                                Return
                            End If

                            Delimiter = ""
                            ' The value's form is chosen by its first character. A quoted value
                            ' runs to the matching quote, or to the end of the source if
                            ' unterminated, and leaves i on the closing quote. A '#' reads a
                            ' colour, and anything else reads one word. In every case the next For
                            ' step moves past the value.
                            Select Case Source.Chars(i)
                                Case """"c
                                    n = Source.IndexOf(""""c, i + 1)
                                    If n = -1 Then n = len
                                    PropValue = Source.Substring(i + 1, n - i - 1)
                                    i = n
                                Case "'"c
                                    n = Source.IndexOf("'"c, i + 1)
                                    If n = -1 Then n = len
                                    PropValue = Source.Substring(i + 1, n - i - 1)
                                    i = n
                                    Delimiter = ""
                                Case "#"c
                                    PropValue = GetColor(Source, i, True)
                                    Delimiter = ""
                                Case Else
                                    PropValue = GetWord(Source, i, True)
                            End Select

                            ' Values are collapsed with ClearValue before they are stored, so a
                            ' quoted "a  b" becomes "a b".
                            Properties.Add(New TagProperty(PropName, ClearValue(PropValue)) With {.Delimiter = Delimiter})
                        End If

                        ' Returns to the opening-tag state to look for more attributes or the
                        ' closing '>'.
                        Stage = Stage.Tag

                    ' Content phase, with i starting one past the opening tag's '>'. Each round
                    ' stores the text up to the next '<' as a ValueTag. It then either returns at
                    ' this element's closing tag, or parses a child element from that '<' and
                    ' continues after it.
                    Case Stage.Value ' content and end tag
                        Do
                            n = Source.IndexOf("<"c, i)
                            If n = -1 Then
                                ' When no further '<' exists, the remaining text becomes the last
                                ' child and the element ends at the end of the source.
                                PropValue = ClearValue(Source.Substring(i, Source.Length - i))
                                If Not String.IsNullOrEmpty(PropValue) Then Childs.Add(New ValueTag(PropValue))
                                StartIndex = len
                                Return
                            End If

                            If n > i Then
                                PropValue = Source.Substring(i, n - i)
                                ' Depending on the element name, the text is either only trimmed
                                ' of CR, LF, space and tab at its ends, keeping inner whitespace,
                                ' or collapsed with ClearValue.
                                If Name = "" OrElse Name = "" Then
                                    PropValue = PropValue.Trim(New Char() {ControlChars.Cr, ControlChars.Lf, " "c, ControlChars.Tab})
                                Else
                                    PropValue = ClearValue(PropValue)
                                End If
                                ' Text that is empty after cleaning adds no child.
                                If Not String.IsNullOrEmpty(PropValue) Then Childs.Add(New ValueTag(PropValue))
                            End If

                            i = n
                            NextIndex = n + 1
                            JumpOverWhiteSpace(Source, NextIndex)
                            ' A '<' followed only by whitespace up to the end of the source ends
                            ' parsing.
                            If NextIndex >= len Then
                                StartIndex = len
                                Return
                            End If

                            ' closing tag of this element
                            If Source.Chars(NextIndex) = "/"c Then
                                ' A '</' begins a closing tag, and whitespace is allowed after the
                                ' slash and before the name.
                                NextIndex += 1
                                JumpOverWhiteSpace(Source, NextIndex)
                                If n >= len Then Return

                                CloseName = GetWord(Source, NextIndex, False)
                                ' Only a closing tag with this element's own name ends it, and
                                ' StartIndex then moves past its '>', or to the end if none
                                ' follows. A closing tag with any other name falls through and is
                                ' parsed below as a child.
                                If CloseName = Name Then
                                    JumpOverWhiteSpace(Source, NextIndex)
                                    n = Source.IndexOf(">"c, NextIndex)
                                    If n = -1 Then n = Source.Length Else n += 1
                                    StartIndex = n
                                    Return
                                End If
                            End If

                            ' child element
                            ChildName = ""
                            ' The child is parsed recursively from the '<', and i receives the
                            ' position just past the child, so the loop continues after it.
                            ChildProperties = New List(Of TagProperty)
                            ChildChilds = New List(Of BaseTag)
                            ParseHtml(Source, i, ChildName, ChildProperties, ChildChilds, ChildHasEndTag, ChildIsSingleXMLLikeTag)

                            ' The child's kind is picked by name in this order, so img, which is
                            ' in both lists, becomes a SingleTag. A result without a name is a
                            ' comment or text, and its nodes are merged straight into this
                            ' element's children.
                            If IsSingleTag(ChildName) Then
                                Childs.Add(New SingleTag With {.Name = ChildName, .IsSingleXMLLikeTag = ChildIsSingleXMLLikeTag})
                            ElseIf IsSingleTagWithProperties(ChildName) Then
                                Childs.Add(New Tag With {.Name = ChildName, .Properties = ChildProperties.ToArray, .IsSingleXMLLikeTag = ChildIsSingleXMLLikeTag, .HasEndTag = False})
                            ElseIf String.IsNullOrEmpty(ChildName) Then
                                Childs.AddRange(ChildChilds)
                            Else
                                Childs.Add(New Tag With {.Name = ChildName, .Properties = ChildProperties.ToArray, .IsSingleXMLLikeTag = ChildIsSingleXMLLikeTag, .HasEndTag = ChildHasEndTag, .Childs = ChildChilds.ToArray})
                            End If
                        Loop While i < len

                        ' Reached when a child leaves i at or past the end of the source, so the
                        ' element ends with the source.
                        StartIndex = len
                        Return
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Decodes the bytes 0 to 255 with code page 28591 (ISO-8859-1, Latin-1), which maps each
        ''' byte to the character with the same code, giving the lookup string stored in
        ''' _8859_1_Chars.
        ''' </summary>
        Private Shared Function Get8859_1Chars() As String
            Dim _8859_1Bytes As Byte() = New Byte(255) {}

            For i As Int32 = 0 To 255 : _8859_1Bytes(i) = CByte(i) : Next i
            Return System.Text.Encoding.GetEncoding(28591).GetString(_8859_1Bytes)
        End Function

    End Class

End Namespace
