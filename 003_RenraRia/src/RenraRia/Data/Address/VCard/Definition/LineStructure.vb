Imports System.Text

Namespace RenraRia.Data.Address.VCard.Definition

    ''' <summary>
    ''' Basis jeder Zeile einer Visitenkarte (Kennung;Parameter:Wert). Eine gelesene Zeile wird in
    ''' Gruppe, Parameter (TYPE-Angaben, ENCODING, VALUE, CHARSET) und Rohwert zerlegt; beim Schreiben
    ''' setzt Line sie wieder zusammen. Die Kennung liefert jede Zeilenart mit ID().
    ''' </summary>
    Public MustInherit Class LineStructure

        ''' <summary>
        ''' The group is the head text before its last "."; for example, "item1" comes from
        ''' "item1.TEL". Only DecomposeLine sets it.
        ''' </summary>
        Protected _Group As String = ""
        ''' <summary>
        ''' The value part is kept escaped as it appears in the file. Value() unescapes it, and
        ''' derived lines rebuild it from their own fields in their Line getters.
        ''' </summary>
        Protected _RawValue As String = ""
        ''' <summary>
        ''' Holds TYPE entries without PREF. PREF lives in IsPreferred and is only added back by
        ''' ParameterText.
        ''' </summary>
        Protected _Types As New List(Of String)
        ''' <summary>
        ''' ENCODING, VALUE and CHARSET parameter values, stored as read.
        ''' </summary>
        Protected _Encoding As String = ""
        Protected _ValueType As String = ""
        Protected _Charset As String = ""

        ''' <summary>Kennung der Zeile (Zeilenanfang bis zum ersten ";" oder ":").</summary>
        Public MustOverride Function ID() As String

        ''' <summary>Bezeichnung der Zeile für die Anzeige.</summary>
        Public Overridable Function Description() As String
            ' Derived lines replace this with text from VCardLanguageResource.
            Return ID()
        End Function

        ''' <summary>Bevorzugter Eintrag (Parameter PREF).</summary>
        Public Overridable Property IsPreferred As Boolean

        ''' <summary>Reihenfolge der Zeilen beim Schreiben (kleinere zuerst).</summary>
        Public Overridable ReadOnly Property SortWeight As Integer
            Get
                ' Ties are possible, since many line types keep this default of 50.
                Return 50
            End Get
        End Property

        Public Overridable Property Line As String
            Get
                ' Nothing marks a line without a value.
                If String.IsNullOrEmpty(_RawValue) Then Return Nothing
                ' For example, ID tel with the type work, IsPreferred set and the raw value +49 1
                ' gives "tel;TYPE=work,pref:+49 1".
                Return ID() & ParameterText() & ":" & _RawValue
            End Get
            Set(value As String)
                ' Parsing resets all earlier state of the line, including IsPreferred.
                DecomposeLine(value)
            End Set
        End Property

        ''' <summary>Zeile in der Form der Version 2.1 (Raw2); ohne eigene Form gleich Line.</summary>
        Public Overridable Function ExportLineV2() As String
            ' Derived lines that have their own 2.1 form override this.
            Return Line
        End Function

        Public Overridable Function Value() As String
            Return Unescape(_RawValue)
        End Function

        Public Overrides Function ToString() As String
            Return Description() & ", " & Value()
        End Function

        ''' <summary>
        ''' Two lines are equal only when they have the same runtime type and produce the same Line
        ''' text. Two lines whose Line is Nothing are also equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim Other As LineStructure = TryCast(obj, LineStructure)
            If Other Is Nothing OrElse Other.GetType IsNot Me.GetType Then Return False
            Return String.Equals(Other.Line, Me.Line)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Nothing is hashed as an empty string, which keeps the hash consistent with Equals.
            Return If(Line, "").GetHashCode
        End Function

        ''' <summary>Parameterteil (";TYPE=...") aus den TYPE-Angaben und PREF.</summary>
        Protected Overridable Function ParameterText() As String
            ' Working on a copy keeps "pref" out of _Types. It is added only if not already
            ' present, so the parameter never lists it twice.
            Dim Types As New List(Of String)(_Types)
            If IsPreferred AndAlso Not Types.Exists(Function(t) t.Equals("pref", StringComparison.OrdinalIgnoreCase)) Then Types.Add("pref")
            If Types.Count = 0 Then Return ""
            Return ";TYPE=" & String.Join(",", Types.ToArray)
        End Function

        ''' <summary>
        ''' Zerlegt eine Zeile. Steht ein ":" hinter der Kennung, trennt es die Parameter vom Wert,
        ''' sonst ist der letzte ";"-Teil der Wert. Parameter ohne "=" gelten als TYPE-Angaben.
        ''' </summary>
        Protected Sub DecomposeLine(ByVal Line As String)
            _Group = ""
            _RawValue = ""
            _Types.Clear()
            _Encoding = ""
            _ValueType = ""
            _Charset = ""
            IsPreferred = False
            If String.IsNullOrEmpty(Line) Then Return

            ' The head ends at the first ":" or ";". A line with neither character has no value
            ' and leaves every field empty.
            Dim Start As Integer = Line.IndexOfAny({":"c, ";"c})
            If Start < 0 Then
                _RawValue = ""
                Return
            End If
            Dim Head As String = Line.Substring(0, Start)
            If Head.Contains(".") Then _Group = Head.Substring(0, Head.LastIndexOf("."c))
            Dim Rest As String = Line.Substring(Start)
            Dim Parameters As String
            Dim ValueStart As Integer = Rest.IndexOf(":"c)
            If ValueStart >= 0 Then
                Parameters = Rest.Substring(0, ValueStart)
                _RawValue = Rest.Substring(ValueStart + 1)
            Else
                ' Here Rest starts with the ";" found above and holds no ":", so LastIndexOf finds
                ' at least that one. For example, "X;a;b" gives the parameters ";a" and the value
                ' "b".
                ValueStart = Rest.LastIndexOf(";"c)
                Parameters = Rest.Substring(0, ValueStart)
                _RawValue = Rest.Substring(ValueStart + 1)
            End If

            For Each Parameter As String In Parameters.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim Pos As Integer = Parameter.IndexOf("="c)
                ' A parameter without "=" counts as a bare TYPE entry. "PREF" alone therefore sets
                ' IsPreferred, and "WORK" alone adds a type.
                Dim Name As String = If(Pos < 0, "TYPE", Parameter.Substring(0, Pos).Trim.ToUpperInvariant)
                Dim Values As String = If(Pos < 0, Parameter, Parameter.Substring(Pos + 1)).Trim
                Select Case Name
                    Case "ENCODING"
                        _Encoding = Values
                    Case "VALUE"
                        _ValueType = Values
                    Case "CHARSET"
                        _Charset = Values
                    Case Else
                        ' Any other named parameter is also treated as a type list split at
                        ' commas. Each "pref" in it sets IsPreferred instead of becoming a type.
                        For Each Item As String In Values.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                            If Item.Trim.Equals("pref", StringComparison.OrdinalIgnoreCase) Then
                                IsPreferred = True
                            Else
                                _Types.Add(Item.Trim)
                            End If
                        Next
                End Select
            Next
        End Sub

        ''' <summary>True, wenn eine TYPE-Angabe des Namens vorliegt (Groß-/Kleinschreibung egal).</summary>
        Protected Function HasType(ByVal Name As String) As Boolean
            ' Matching ignores case, so "HOME" matches home.
            Return _Types.Exists(Function(t) t.Equals(Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Protected Sub SetType(ByVal Name As String, ByVal Value As Boolean)
            ' Removes every spelling of the name, then adds it once in the given spelling.
            _Types.RemoveAll(Function(t) t.Equals(Name, StringComparison.OrdinalIgnoreCase))
            If Value Then _Types.Add(Name)
        End Sub

        ''' <summary>Teilt einen Wert an nicht maskierten Trennzeichen und hebt die Maskierung auf.</summary>
        Protected Shared Function SplitValues(ByVal Raw As String, ByVal Separator As Char) As List(Of String)
            Dim Result As New List(Of String)
            Dim Part As New StringBuilder
            If Raw Is Nothing Then Raw = ""
            Dim i As Integer = 0
            While i < Raw.Length
                Dim c As Char = Raw(i)
                ' An escape pair is copied whole, so an escaped separator does not split; Unescape
                ' resolves it for each part. With ";" as separator, "a\;b;c" gives "a;b" and "c".
                ' The result always has at least one entry, so empty input yields one empty entry.
                If c = "\"c AndAlso i + 1 < Raw.Length Then
                    Part.Append(c).Append(Raw(i + 1))
                    i += 2
                    Continue While
                End If
                If c = Separator Then
                    Result.Add(Unescape(Part.ToString))
                    Part.Clear()
                Else
                    Part.Append(c)
                End If
                i += 1
            End While
            Result.Add(Unescape(Part.ToString))
            Return Result
        End Function

        ''' <summary>Setzt Werte mit dem Trennzeichen zusammen und maskiert sie.</summary>
        Protected Shared Function JoinValues(ByVal Separator As Char, ByVal ParamArray Values() As String) As String
            Dim Parts(Values.Length - 1) As String
            For i As Integer = 0 To Values.Length - 1
                Parts(i) = Escape(Values(i))
            Next
            Return String.Join(Separator, Parts)
        End Function

        Protected Shared Function Escape(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return ""
            ' The backslash is doubled first, so the backslashes added afterwards are not doubled
            ' again. CRLF is replaced before LF, so a Windows line break becomes a single "\n".
            Return Text.Replace("\", "\\").Replace(";", "\;").Replace(",", "\,").Replace(vbCrLf, "\n").Replace(vbLf, "\n")
        End Function

        Protected Shared Function Unescape(ByVal Text As String) As String
            If String.IsNullOrEmpty(Text) Then Return ""
            Dim Result As New StringBuilder
            Dim i As Integer = 0
            While i < Text.Length
                ' "\n" or "\N" becomes CRLF, any other escaped character stands for itself, and a
                ' backslash at the very end is kept.
                If Text(i) = "\"c AndAlso i + 1 < Text.Length Then
                    Select Case Text(i + 1)
                        Case "n"c, "N"c
                            Result.Append(vbCrLf)
                        Case Else
                            Result.Append(Text(i + 1))
                    End Select
                    i += 2
                Else
                    Result.Append(Text(i))
                    i += 1
                End If
            End While
            Return Result.ToString
        End Function

        ''' <summary>Faltet eine lange Zeile: nach je Length Zeichen folgt ein Zeilenwechsel mit einem Leerzeichen.</summary>
        Protected Shared Function FoldLine(ByVal Text As String, ByVal Length As Integer) As String
            ' The first piece keeps Length characters and each continuation Length - 1, so with
            ' its leading space every output line is Length long. For example, 10 characters with
            ' Length 4 give "abcd", " efg" and " hij". Length must be at least 2 for the loop to
            ' advance.
            If String.IsNullOrEmpty(Text) OrElse Text.Length <= Length Then Return Text
            Dim Result As New StringBuilder(Text.Substring(0, Length))
            For i As Integer = Length To Text.Length - 1 Step Length - 1
                Result.Append(vbCrLf & " ").Append(Text.Substring(i, Math.Min(Length - 1, Text.Length - i)))
            Next
            Return Result.ToString
        End Function

        ''' <summary>Liefert den Text ohne Zeilenwechsel (eingebettete Bilddaten stehen in einer Zeile).</summary>
        Protected Shared Function ExportWithoutNewLines(ByVal Text As String, ByVal Length As Integer) As String
            If Text Is Nothing Then Return Nothing
            ' Removes every CR and LF character.
            Return Text.Replace(vbCr, "").Replace(vbLf, "")
        End Function

        ''' <summary>Lädt die Daten einer Datei oder Adresse (file:, http:, https:, ftp: oder ein Pfad).</summary>
        Protected Shared Function DownloadFile(ByVal Uri As String) As Byte()
            Try
                ' An existing local path is read directly; anything else is passed to
                ' WebClient.DownloadData.
                If System.IO.File.Exists(Uri) Then Return System.IO.File.ReadAllBytes(Uri)
                Using Client As New System.Net.WebClient()
                    Return Client.DownloadData(Uri)
                End Using
            Catch ex As Exception
                ' Every failure, local or remote, surfaces as an ApplicationException with the
                ' resource message, and the original error becomes the inner exception.
                Throw New ApplicationException(VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.ExceptionDownloadFailed), ex)
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Zeile, die einem Ort (privat, geschäftlich) zugeordnet ist; der Ort steht in den TYPE-Angaben.
    ''' </summary>
    Public MustInherit Class LocationLineStructure
        Inherits LineStructure
        Implements VCardItemByLocation

        ''' <summary>
        ''' home is tested before work, so a line carrying both reads as home. Setting Unknown
        ''' removes both types.
        ''' </summary>
        Public Property Location As Destination Implements VCardItemByLocation.Location
            Get
                If HasType(Destination.home.ToString) Then Return Destination.home
                If HasType(Destination.work.ToString) Then Return Destination.work
                Return Destination.Unknown
            End Get
            Set(value As Destination)
                SetType(Destination.home.ToString, value = Destination.home)
                SetType(Destination.work.ToString, value = Destination.work)
            End Set
        End Property

        ''' <summary>
        ''' These interface members are private and forward to the overridable line members, so
        ''' overrides in derived lines also apply through the interface.
        ''' </summary>
        Private Function ItemID() As String Implements VCardItemByLocation.ID
            Return ID()
        End Function

        Private Function ItemDescription() As String Implements VCardItemByLocation.Description
            Return Description()
        End Function

        Private Function ItemValue() As String Implements VCardItemByLocation.Value
            Return Value()
        End Function

    End Class

    ''' <summary>
    ''' Zeilentrenner in Visitenkarten-Dateien.
    ''' </summary>
    Public Module LineCharacters
        Public Const sCRchar As String = vbCr
        Public Const sCRLFchar As String = vbCrLf
    End Module

End Namespace
