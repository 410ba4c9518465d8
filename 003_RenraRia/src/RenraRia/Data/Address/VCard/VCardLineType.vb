Imports RenraRia.Data.Address.VCard.Definition

' Die Zeilenarten einer Visitenkarte. Ihre Kennungen sind die vCard-Namen in Kleinschrift, unter denen die
' Aufrufer sie suchen und entfernen (Types("adr"), RemoveAtType("n"), ...).
Namespace RenraRia.Data.Address.VCard.VCardLineType
    ''' <summary>
    ''' Display name with a single escaped text value. Weight 1 places it right after version.
    ''' </summary>
    Public Class ViewName
        Inherits LineStructure

        ''' <summary>
        ''' BaseTypeName is both the ID and the key that Element uses; VCardName repeats it.
        ''' </summary>
        Public Const BaseTypeName As String = "fn"
        Public Const VCardName As String = BaseTypeName

        ''' <summary>
        ''' LineStructure.Line writes this lower-case name at the start of the line, whatever case
        ''' the file used.
        ''' </summary>
        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.ViewName_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' The setter stores the escaped text and the getter unescapes it. "Doe, John" is therefore
        ''' stored as "Doe\, John" and reads back unchanged.
        ''' </summary>
        Public Property Text As String
            Get
                Return Value()
            End Get
            Set(value As String)
                _RawValue = Escape(value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Structured name made of five parts separated by ";"; the last three are comma lists.
    ''' </summary>
    Public Class Name
        Inherits LineStructure

        Public Const BaseTypeName As String = "n"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Name_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 2
            End Get
        End Property

        ''' <summary>
        ''' After parsing, these fields hold the name rather than _RawValue. The Line getter
        ''' rebuilds _RawValue from them on every read, and Equals and GetHashCode go through that
        ''' getter as well.
        ''' </summary>
        Public Property LastName As String = ""
        Public Property FirstName As String = ""
        Public ReadOnly Property AdditionalNames As New List(Of String)
        Public ReadOnly Property HonoricPrefixes As New List(Of String)
        Public ReadOnly Property HonoricSuffixes As New List(Of String)

        ' Familienname;Vorname;weitere Vornamen;Titel davor;Titel danach (mehrere durch "," getrennt)
        Public Overrides Property Line As String
            Get
                ' The list parts are joined with "," and the five parts with ";". LastName "Doe"
                ' and FirstName "John" with nothing else give "Doe;John;;;". If only ";"
                ' characters remain, every part is empty and the line is Nothing.
                _RawValue = JoinValues(";"c, LastName, FirstName) & ";" & JoinValues(","c, AdditionalNames.ToArray) & ";" & JoinValues(","c, HonoricPrefixes.ToArray) & ";" & JoinValues(","c, HonoricSuffixes.ToArray)
                If _RawValue.Replace(";", "").Length = 0 Then Return Nothing
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Dim Parts As List(Of String) = SplitValues(_RawValue, ";"c)
                ' Missing trailing parts are padded to five, so "N:Doe;John" still sets every
                ' field, leaving the rest empty.
                While Parts.Count < 5
                    Parts.Add("")
                End While
                LastName = Parts(0)
                FirstName = Parts(1)
                AdditionalNames.Clear()
                HonoricPrefixes.Clear()
                HonoricSuffixes.Clear()
                ' Empty parts leave their lists empty instead of holding one empty entry.
                If Parts(2).Length > 0 Then AdditionalNames.AddRange(Parts(2).Split(","c))
                If Parts(3).Length > 0 Then HonoricPrefixes.AddRange(Parts(3).Split(","c))
                If Parts(4).Length > 0 Then HonoricSuffixes.AddRange(Parts(4).Split(","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            ' Shows prefixes, first name, additional names, last name and suffixes, dropping empty
            ' pieces. Prefix "Dr.", John and Doe give "Dr. John Doe".
            Return String.Join(" ", New String() {String.Join(" ", HonoricPrefixes.ToArray), FirstName, String.Join(" ", AdditionalNames.ToArray), LastName, String.Join(" ", HonoricSuffixes.ToArray)}.Where(Function(p) p.Length > 0).ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Nicknames kept as a comma list.
    ''' </summary>
    Public Class NickName
        Inherits LineStructure

        Public Const BaseTypeName As String = "nickname"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.NickName_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 3
            End Get
        End Property

        Public ReadOnly Property NickNames As New List(Of String)

        Public Overrides Property Line As String
            Get
                ' An empty list yields Nothing, so the line is left out.
                If NickNames.Count = 0 Then Return Nothing
                ' Each nickname is escaped before joining, so a comma inside a name keeps it one
                ' entry when read back. "Bob" and "Rob, Jr" give "Bob,Rob\, Jr".
                _RawValue = JoinValues(","c, NickNames.ToArray)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                NickNames.Clear()
                ' An empty value leaves the list empty. Without this check, SplitValues would add
                ' one empty entry.
                If _RawValue.Length > 0 Then NickNames.AddRange(SplitValues(_RawValue, ","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            Return String.Join(", ", NickNames.ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Picture line; everything except ID, description and weight comes from ImageStructure.
    ''' </summary>
    Public Class Photo
        Inherits ImageStructure

        Public Const BaseTypeName As String = "photo"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Photo_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                ' Weight 4 places it after the name lines.
                Return 4
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Image line like Photo; weight 23 places it after the organization, title and role lines.
    ''' </summary>
    Public Class Logo
        Inherits ImageStructure

        Public Const BaseTypeName As String = "logo"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Logo_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 23
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Birthday; date handling comes from DateTimeStructure.
    ''' </summary>
    Public Class Birthday
        Inherits DateTimeStructure

        Public Const BaseTypeName As String = "bday"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Birthday_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 5
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Date line like Birthday; weight 6 places it right after the birthday.
    ''' </summary>
    Public Class Anniversary
        Inherits DateTimeStructure

        Public Const BaseTypeName As String = "anniversary"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Anniversary_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 6
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Revision date; weight 99 places it after every other line type defined here.
    ''' </summary>
    Public Class UpdateTime
        Inherits DateTimeStructure

        Public Const BaseTypeName As String = "rev"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.UpdateTime_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 99
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Postal address of seven ";"-separated parts. Its home or work location comes from
    ''' LocationLineStructure.
    ''' </summary>
    Public Class Address
        Inherits LocationLineStructure

        Public Const BaseTypeName As String = "adr"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Address_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 10
            End Get
        End Property

        Public Property PostOfficeBox As String = ""
        Public Property ExtendedAddress As String = ""
        Public Property Street As String = ""
        Public Property City As String = ""
        Public Property Region As String = ""
        Public Property PostalCode As String = ""
        Public Property Country As String = ""

        ''' <summary>
        ''' intl is tested before dom. Setting one removes the other, and setting Unknown removes
        ''' both.
        ''' </summary>
        Public Property International As Definition.Country
            Get
                If HasType(Definition.Country.intl.ToString) Then Return Definition.Country.intl
                If HasType(Definition.Country.dom.ToString) Then Return Definition.Country.dom
                Return Definition.Country.Unknown
            End Get
            Set(value As Definition.Country)
                SetType(Definition.Country.intl.ToString, value = Definition.Country.intl)
                SetType(Definition.Country.dom.ToString, value = Definition.Country.dom)
            End Set
        End Property

        ''' <summary>
        ''' postal and parcel are plain TYPE flags, independent of each other and of the location.
        ''' </summary>
        Public Property IsPostal As Boolean
            Get
                Return HasType("postal")
            End Get
            Set(value As Boolean)
                SetType("postal", value)
            End Set
        End Property

        Public Property IsParcel As Boolean
            Get
                Return HasType("parcel")
            End Get
            Set(value As Boolean)
                SetType("parcel", value)
            End Set
        End Property

        ' Postfach;Zusatz;Straße;Ort;Region;Postleitzahl;Land
        Public Overrides Property Line As String
            Get
                ' Street "Main St 1" and City "Springfield" with all else empty give ";;Main St
                ' 1;Springfield;;;". If every part is empty, the line is Nothing.
                _RawValue = JoinValues(";"c, PostOfficeBox, ExtendedAddress, Street, City, Region, PostalCode, Country)
                If _RawValue.Replace(";", "").Length = 0 Then Return Nothing
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Dim Parts As List(Of String) = SplitValues(_RawValue, ";"c)
                ' Missing trailing parts are padded to seven, so a short line leaves the remaining
                ' fields empty.
                While Parts.Count < 7
                    Parts.Add("")
                End While
                PostOfficeBox = Parts(0)
                ExtendedAddress = Parts(1)
                Street = Parts(2)
                City = Parts(3)
                Region = Parts(4)
                PostalCode = Parts(5)
                Country = Parts(6)
            End Set
        End Property

        Public Overrides Function Value() As String
            ' Postal code and city share one entry, as in "12345 Springfield", and empty parts are
            ' dropped. The example above shows as "Main St 1, Springfield".
            Return String.Join(", ", New String() {PostOfficeBox, ExtendedAddress, Street, (PostalCode & " " & City).Trim, Region, Country}.Where(Function(p) p.Length > 0).ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Free-text form of an address, carrying the same location, intl/dom and postal/parcel flags
    ''' as Address.
    ''' </summary>
    Public Class Label
        Inherits LocationLineStructure

        Public Const BaseTypeName As String = "label"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Label_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 11
            End Get
        End Property

        Public Property Text As String
            Get
                Return Value()
            End Get
            Set(value As String)
                ' The text is escaped like the other single-text lines; Label below is a second
                ' name for this property.
                _RawValue = Escape(value)
            End Set
        End Property

        Public Property Label As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Public Property International As Definition.Country
            Get
                If HasType(Definition.Country.intl.ToString) Then Return Definition.Country.intl
                If HasType(Definition.Country.dom.ToString) Then Return Definition.Country.dom
                Return Definition.Country.Unknown
            End Get
            Set(value As Definition.Country)
                SetType(Definition.Country.intl.ToString, value = Definition.Country.intl)
                SetType(Definition.Country.dom.ToString, value = Definition.Country.dom)
            End Set
        End Property

        Public Property IsPostal As Boolean
            Get
                Return HasType("postal")
            End Get
            Set(value As Boolean)
                SetType("postal", value)
            End Set
        End Property

        Public Property IsParcel As Boolean
            Get
                Return HasType("parcel")
            End Get
            Set(value As Boolean)
                SetType("parcel", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Telephone number whose location, connection type and voice, fax and msg flags are all kept
    ''' as TYPE entries.
    ''' </summary>
    Public Class Telephone
        Inherits LocationLineStructure

        Public Const BaseTypeName As String = "tel"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Telephone_Number_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 12
            End Get
        End Property

        Public Property Number As String
            Get
                Return Value()
            End Get
            Set(value As String)
                ' The number is stored escaped and read back through Value(), which unescapes it.
                _RawValue = Escape(value)
            End Set
        End Property

        ' Art des Anschlusses; Standard steht ohne eigene TYPE-Angabe.
        Public Property Type As TelefonType
            Get
                ' The first enum value other than Standard whose name is present as a TYPE wins,
                ' in the order Enum.GetValues returns them. If none is present, the type is
                ' Standard.
                For Each t As TelefonType In [Enum].GetValues(GetType(TelefonType))
                    If t <> TelefonType.Standard AndAlso HasType(t.ToString) Then Return t
                Next
                Return TelefonType.Standard
            End Get
            Set(value As TelefonType)
                For Each t As TelefonType In [Enum].GetValues(GetType(TelefonType))
                    ' Sets the TYPE of the chosen value and removes those of all other values;
                    ' choosing Standard removes them all.
                    If t <> TelefonType.Standard Then SetType(t.ToString, t = value)
                Next
            End Set
        End Property

        ''' <summary>
        ''' voice, fax and msg map to TYPE entries of those names, so each flag can be set or
        ''' cleared on its own.
        ''' </summary>
        Public Property Voice As Boolean
            Get
                Return HasType("voice")
            End Get
            Set(value As Boolean)
                SetType("voice", value)
            End Set
        End Property

        Public Property Faximile As Boolean
            Get
                Return HasType("fax")
            End Get
            Set(value As Boolean)
                SetType("fax", value)
            End Set
        End Property

        Public Property Message As Boolean
            Get
                Return HasType("msg")
            End Get
            Set(value As Boolean)
                SetType("msg", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' E-mail address with home or work location, stored as escaped text.
    ''' </summary>
    Public Class EMail
        Inherits LocationLineStructure

        Public Const BaseTypeName As String = "email"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.EMail_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 13
            End Get
        End Property

        Public Property Address As String
            Get
                Return Value()
            End Get
            Set(value As String)
                _RawValue = Escape(value)
            End Set
        End Property
    End Class

    Public Class Url
        Inherits LocationLineStructure

        Public Const BaseTypeName As String = "url"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Url_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 14
            End Get
        End Property

        ''' <summary>
        ''' Reads through Unescape directly, which gives the same text as Value().
        ''' </summary>
        Public Property URL As String
            Get
                Return Unescape(_RawValue)
            End Get
            Set(value As String)
                _RawValue = Escape(value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Organization with the three ";"-separated parts firm, section and office.
    ''' </summary>
    Public Class Organization
        Inherits LineStructure

        Public Const BaseTypeName As String = "org"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Organization_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 20
            End Get
        End Property

        Public Property Name As String = ""
        Public Property Section As String = ""
        Public Property Office As String = ""

        ' Firma;Abteilung;Büro
        Public Overrides Property Line As String
            Get
                ' Trailing empty parts are trimmed, so Name "ACME" alone gives "ACME" rather than
                ' "ACME;;". A gap in the middle stays, as in "ACME;;Room 4".
                _RawValue = JoinValues(";"c, Name, Section, Office).TrimEnd(";"c)
                If _RawValue.Length = 0 Then Return Nothing
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Dim Parts As List(Of String) = SplitValues(_RawValue, ";"c)
                ' Pads to three parts, so "ORG:ACME" leaves Section and Office empty.
                While Parts.Count < 3
                    Parts.Add("")
                End While
                Name = Parts(0)
                Section = Parts(1)
                Office = Parts(2)
            End Set
        End Property

        Public Overrides Function Value() As String
            ' Shows the non-empty parts joined with ", ".
            Return String.Join(", ", New String() {Name, Section, Office}.Where(Function(p) p.Length > 0).ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Job title kept as a comma list, with the same reading and writing pattern as NickName.
    ''' </summary>
    Public Class JobTitle
        Inherits LineStructure

        Public Const BaseTypeName As String = "title"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.JobTitle_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 21
            End Get
        End Property

        Public ReadOnly Property Title As New List(Of String)

        Public Overrides Property Line As String
            Get
                If Title.Count = 0 Then Return Nothing
                ' Each entry is escaped before joining, so commas inside one title survive a round
                ' trip.
                _RawValue = JoinValues(","c, Title.ToArray)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Title.Clear()
                If _RawValue.Length > 0 Then Title.AddRange(SplitValues(_RawValue, ","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            Return String.Join(", ", Title.ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Job role kept as a comma list, handled like JobTitle.
    ''' </summary>
    Public Class JobRole
        Inherits LineStructure

        Public Const BaseTypeName As String = "role"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.JobRole_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 22
            End Get
        End Property

        Public ReadOnly Property Role As New List(Of String)

        Public Overrides Property Line As String
            Get
                If Role.Count = 0 Then Return Nothing
                _RawValue = JoinValues(","c, Role.ToArray)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Role.Clear()
                ' An empty value leaves the list empty instead of holding one empty entry.
                If _RawValue.Length > 0 Then Role.AddRange(SplitValues(_RawValue, ","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            Return String.Join(", ", Role.ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Categories kept as a comma list; weight 30 places them after the organization lines.
    ''' </summary>
    Public Class Categories
        Inherits LineStructure

        Public Const BaseTypeName As String = "categories"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Categories_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 30
            End Get
        End Property

        Public ReadOnly Property Items As New List(Of String)

        Public Overrides Property Line As String
            Get
                If Items.Count = 0 Then Return Nothing
                ' Each category is escaped, so "A,B" and a single category "A\,B" stay apart.
                _RawValue = JoinValues(","c, Items.ToArray)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Items.Clear()
                If _RawValue.Length > 0 Then Items.AddRange(SplitValues(_RawValue, ","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            Return String.Join(", ", Items.ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Free-text note. Unescaped commas split it into several entries, so "NOTE:a,b" reads as two
    ''' items that Value() shows as "a, b".
    ''' </summary>
    Public Class Note
        Inherits LineStructure

        Public Const BaseTypeName As String = "note"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Note_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                ' Weight 90 places the note after every line type defined here except rev.
                Return 90
            End Get
        End Property

        Public ReadOnly Property Item As New List(Of String)

        Public Overrides Property Line As String
            Get
                If Item.Count = 0 Then Return Nothing
                _RawValue = JoinValues(","c, Item.ToArray)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Item.Clear()
                If _RawValue.Length > 0 Then Item.AddRange(SplitValues(_RawValue, ","c))
            End Set
        End Property

        Public Overrides Function Value() As String
            Return String.Join(", ", Item.ToArray)
        End Function
    End Class

    ''' <summary>
    ''' Version line with weight 0, so it comes before all other lines.
    ''' </summary>
    Public Class Version
        Inherits LineStructure

        Public Const BaseTypeName As String = "version"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Version_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 0
            End Get
        End Property

        Public Sub New()
            ' A new Version line starts with a preset raw value, so its Line gives text before
            ' Version is ever set.
            _RawValue = "0Ĭȱ"
        End Sub

        Public Property Version As String
            Get
                Return Value()
            End Get
            Set(value As String)
                ' The version text is stored escaped and read back through Value().
                _RawValue = Escape(value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Gender, made of a number and a free text separated by ";".
    ''' </summary>
    Public Class Gender
        Inherits LineStructure

        Public Const BaseTypeName As String = "gender"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Gender_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 7
            End Get
        End Property

        ' Geschlecht;Text; das Geschlecht steht als Zahl der Aufzählung Definition.Gender.
        Public Property Sex As Definition.Gender = Definition.Gender.Unknown
        Public Property Text As String = ""

        Public Overrides Property Line As String
            Get
                ' An unknown gender with no text yields Nothing, so the line is left out.
                If Sex = Definition.Gender.Unknown AndAlso Text.Length = 0 Then Return Nothing
                ' The gender is written as its enum number, followed by ";" and the escaped text.
                _RawValue = CInt(Sex).ToString & ";" & Escape(Text)
                Return MyBase.Line
            End Get
            Set(value As String)
                MyBase.Line = value
                Dim Parts As List(Of String) = SplitValues(_RawValue, ";"c)
                Dim Number As Integer
                ' A first part that is not a number, or not a defined Gender value, reads as
                ' Unknown. A missing second part gives empty text.
                Sex = If(Integer.TryParse(Parts(0), Number) AndAlso [Enum].IsDefined(GetType(Definition.Gender), Number), CType(Number, Definition.Gender), Definition.Gender.Unknown)
                Text = If(Parts.Count > 1, Parts(1), "")
            End Set
        End Property

        ''' <summary>
        ''' Only the text is shown, not the number.
        ''' </summary>
        Public Overrides Function Value() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Keeps its value only in the base _RawValue. Value() unescapes it and Line writes it back
    ''' with ID "mailer".
    ''' </summary>
    Public Class MailClient
        Inherits LineStructure

        Public Const BaseTypeName As String = "mailer"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.MailClient_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Time zone with the same raw-value handling as MailClient, under ID "tz".
    ''' </summary>
    Public Class TimeZone
        Inherits LineStructure

        Public Const BaseTypeName As String = "tz"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.TimeZone_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Geographic position, kept as one raw value without splitting into parts.
    ''' </summary>
    Public Class GEO
        Inherits LineStructure

        Public Const BaseTypeName As String = "geo"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.GEO_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Raw-value line with the default weight of 50.
    ''' </summary>
    Public Class Agent
        Inherits LineStructure

        Public Const BaseTypeName As String = "agent"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Agent_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Raw-value line under ID "prodid", which differs from the class name.
    ''' </summary>
    Public Class ProgID
        Inherits LineStructure

        Public Const BaseTypeName As String = "prodid"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.ProgID_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Raw-value line whose ID "sort-string" contains a hyphen. DecomposeLine only splits the head
    ''' at "." for groups, so the hyphen stays part of it.
    ''' </summary>
    Public Class Sort
        Inherits LineStructure

        Public Const BaseTypeName As String = "sort-string"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Sort_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Sound line; any ENCODING or VALUE parameters are parsed into the base fields, while the
    ''' value stays raw.
    ''' </summary>
    Public Class Sound
        Inherits LineStructure

        Public Const BaseTypeName As String = "sound"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Sound_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Identifier line, kept as one escaped raw value.
    ''' </summary>
    Public Class UID
        Inherits LineStructure

        Public Const BaseTypeName As String = "uid"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.UID_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Raw-value line under ID "class".
    ''' </summary>
    Public Class SecurityClass
        Inherits LineStructure

        Public Const BaseTypeName As String = "class"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.SecurityClass_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Key line; like the other raw-value lines, it writes only TYPE and PREF as parameters.
    ''' </summary>
    Public Class Key
        Inherits LineStructure

        Public Const BaseTypeName As String = "key"
        Public Const VCardName As String = BaseTypeName

        Public Overrides Function ID() As String
            Return BaseTypeName
        End Function

        Public Overrides Function Description() As String
            Return VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.Key_Description)
        End Function

        Public Overrides ReadOnly Property SortWeight As Integer
            Get
                Return 50
            End Get
        End Property
    End Class

End Namespace

Namespace RenraRia.Data.Address.VCard.[Structure]

    ''' <summary>
    ''' Kennungen der Zeilenarten, nach denen Zeilen einer Visitenkarte gesucht und entfernt werden.
    ''' </summary>
    Public NotInheritable Class Element
        ''' <summary>
        ''' Each key equals the BaseTypeName of its line type, so a search by Element.Address finds
        ''' lines whose ID() is "adr".
        ''' </summary>
        Public Const Address As String = VCardLineType.Address.BaseTypeName
        Public Const Label As String = VCardLineType.Label.BaseTypeName
        Public Const Telephone As String = VCardLineType.Telephone.BaseTypeName
        Public Const eMail As String = VCardLineType.EMail.BaseTypeName
        Public Const Url As String = VCardLineType.Url.BaseTypeName
        Public Const Organization As String = VCardLineType.Organization.BaseTypeName
        Public Const JobTitle As String = VCardLineType.JobTitle.BaseTypeName
        ''' <summary>
        ''' The key is named Role, but its value comes from JobRole, which gives "role".
        ''' </summary>
        Public Const Role As String = VCardLineType.JobRole.BaseTypeName
        Public Const Note As String = VCardLineType.Note.BaseTypeName
    End Class

End Namespace
