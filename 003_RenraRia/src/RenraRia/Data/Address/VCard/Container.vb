Imports System.Text
Imports System.IO
Imports System.Collections.Generic

Namespace RenraRia.Data.Address.VCard
''' <summary>
''' VCard address book data container class.
''' </summary>
Public Class Container
    Inherits RenraRia.Data.Address.Container
    Implements IEnumerable(Of Document)

    Implements IComparer(Of Document)

    Protected _VCards As New List(Of Document)

    Protected _FileName As String = ""
    Protected _Version As String = "0Ĭȱ"
    Protected _Dirty As Boolean = False
    Protected _OnGenerateDisplayMember As RenraRia.Data.Address.VCard.Definition.eDisplayFormat = Definition.eDisplayFormat.LastNameFirstName

    ''' <summary>
    ''' VCard container.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Parses a VCard container file.
    ''' </summary>
    ''' <param name="File">The file.</param>
    Public Sub New(ByVal File As String)
        MyBase.New()
        Me.Open(File)
    End Sub

    ''' <summary>
    ''' Opens a VCard address book container.
    ''' </summary>
    ''' <param name="File">The file.</param>
    ''' <returns>True if the file is valid and opened ok, false otherwise.</returns>
    Public Overloads Overrides Function Open(ByVal File As String) As Boolean
        If System.IO.File.Exists(File) Then
            With Me
                ._FileName = File
                Return .Parse(System.IO.File.ReadAllText(._FileName, System.Text.Encoding.Default))
            End With
        End If
        Return False
    End Function

    ''' <summary>
    ''' Re-loads the contents from disk.
    ''' This is useful if the VCards have changed/deleted from this file.
    ''' </summary>
    Public Overrides Sub Reload()
        If System.IO.File.Exists(_FileName) Then
            _VCards.Clear()
            _Version = "0Ĭȱ"
            _Dirty = False
            With Me
                .Parse(System.IO.File.ReadAllText(._FileName, System.Text.Encoding.Default))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Gets the VCard with the specified index.
    ''' </summary>
    ''' <value>index</value>
    ''' <returns>The VCard at the specified index. Will return null if the index is invalid.</returns>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Document
        Get
            If index < 0 OrElse index >= _VCards.Count Then
                Return Nothing
            End If
            Return _VCards.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets the VCard with the specified index.
    ''' </summary>
    ''' <param name="index">The index.</param>
    ''' <returns>The VCard at the specified index. Will return null if the index is invalid.</returns>
    Public Overrides Function GetContact(ByVal index As Integer) As Contact
        If index < 0 OrElse index >= _VCards.Count Then
            Return Nothing
        End If
        Return _VCards.Item(index)
    End Function

    ''' <summary>
    ''' Gets the VCard with the specified description.
    ''' </summary>
    ''' <param name="DisplayName">Display name.</param>
    ''' <returns>The VCard with the specified description. Will return null if the find fails.</returns>
    Public Overrides Function GetContact(ByVal DisplayName As String) As Contact
        If _VCards.Count = 0 Then Return Nothing
        Dim DefObj As New WithDisplayName(DisplayName)
        Dim Doc As Document = _VCards.Find(AddressOf DefObj.FindDescription)
        Return Doc
    End Function

    ''' <summary>
    ''' Gibt an, ob eine Visitenkarte mit dem Anzeigenamen vorhanden ist.
    ''' </summary>
    Public Overrides Function HasContact(ByVal DisplayName As String) As Boolean
        Return FindByDescription(DisplayName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Sucht die Visitenkarte mit dem Anzeigenamen; Nothing, wenn keine passt.
    ''' </summary>
    Public Function FindByDescription(ByVal DisplayName As String) As Document
        Return CType(GetContact(DisplayName), Document)
    End Function

    Protected Function Parse(ByVal Text As String) As Boolean
        If String.IsNullOrEmpty(Text) Then Return True
        Dim ret As Boolean = True
        Dim lines As String()

        Dim s As String
        If Text.Contains(Definition.sCRchar) Then
            s = Definition.sCRLFchar
        ElseIf Text.Contains(vbVerticalTab) Then
            s = vbVerticalTab
        Else
            s = Definition.sCRchar
        End If

        lines = Text.Split(New String() {Definition.sCRchar & s, Definition.sCRLFchar & s}, StringSplitOptions.RemoveEmptyEntries)

        If lines(0).Contains(s) Then
            lines(0) = Definition.sCRchar & s & lines(0)
        End If

        Dim i As Integer
        Dim ei As Integer

        ' Workaround to support cheap vcard files not designed by devs ...
        For i = 0 To lines.GetUpperBound(0) - 1
            If lines(i).EndsWith(";") Then
                ei = lines(i).LastIndexOf(s)
                If ei > -1 Then
                    lines(i + 1) = lines(i).Substring(ei + s.Length) & Definition.sCRchar & s & lines(i + 1)
                    lines(i) = lines(i).Substring(0, ei)
                End If
            Else
                lines(i + 1) = Definition.sCRchar & s & lines(i + 1)
            End If
        Next

        Dim doc As Document
        Dim line As String

        For Each line In lines
            doc = New Document
            If doc.Parse(line) Then
                _Version = doc.Version
                _VCards.Add(doc)
            Else
                ret = False
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Gets the total VCard entries inside this address book.
    ''' </summary>
    Public Overrides Function Count() As Integer
        Return _VCards.Count
    End Function

    ''' <summary>
    ''' Gets the index of the last VCard entry inside this address book.
    ''' </summary>
    Public Function GetUpperCount() As Integer
        Return _VCards.Count - 1
    End Function

    ''' <summary>
    ''' Gets an array with all descriptions from each VCard in the container.
    ''' </summary>
    ''' <returns>An array with the descriptions from each VCard.</returns>
    Public Function DocumentDescriptions() As String()
        Dim ret(_VCards.Count - 1) As String
        Dim i As Integer
        For i = 0 To _VCards.Count - 1
            ret(i) = _VCards(i).Description
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Adds a new VCard to the address book.
    ''' </summary>
    ''' <param name="VCard">The VCard to be added.</param>
    ''' <returns>The index of the added VCard inside the address book or -1 on fail.</returns>
    Public Function Add(ByVal VCard As Document) As Integer
        If VCard Is Nothing Then Return -1
        VCard.OnGenerateDisplayFormat = _OnGenerateDisplayMember
        _VCards.Add(VCard)
        Return _VCards.Count - 1
    End Function

    ''' <summary>
    ''' Adds a collection of VCards to the address book.
    ''' </summary>
    ''' <param name="VCards">The collection of vcards to be added.</param>
    Public Sub AddRange(ByVal VCards As IEnumerable(Of Document))
        If VCards Is Nothing Then Exit Sub
        Dim vc As Document
        For Each vc In VCards
            vc.OnGenerateDisplayFormat = _OnGenerateDisplayMember
        Next
        _VCards.AddRange(VCards)
    End Sub

    ''' <summary>
    ''' Inserts a VCard to a specific index inside the address book.
    ''' </summary>
    ''' <param name="Index">The index.</param>
    ''' <param name="VCard">The VCard to be inserted.</param>
    ''' <returns>The index of the inserted VCard inside the address book or -1 on fail.</returns>
    Public Function Insert(ByVal Index As Integer, ByVal VCard As Document) As Integer
        If VCard Is Nothing Then Return -1
        Try
            VCard.OnGenerateDisplayFormat = _OnGenerateDisplayMember
            _VCards.Insert(Index, VCard)
            Return Index
        Catch ex As ArgumentOutOfRangeException
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Removes a VCard from the address book.
    ''' </summary>
    ''' <param name="Item">The VCard to be removed.</param>
    ''' <returns>True if successfully removed, false otherwise.</returns>
    Public Overloads Function Remove(ByVal Item As Document) As Boolean
        Return _VCards.Remove(Item)
    End Function

    ''' <summary>
    ''' Removes a VCard from the address book.
    ''' </summary>
    ''' <param name="VCard">The VCard to be removed.</param>
    ''' <returns>True if successfully removed, false otherwise.</returns>
    Public Overloads Overrides Function Remove(ByVal VCard As Contact) As Boolean
        If TypeOf VCard Is Document Then
            Dim D As Document = CType(VCard, Document)
            Return _VCards.Remove(D)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Removes a VCard from the address book with the specified index.
    ''' </summary>
    ''' <param name="Index">The index of the VCard to be removed.</param>
    ''' <returns>True if successfully removed, false otherwise.</returns>
    Public Function RemoveAt(ByVal Index As Integer) As Boolean
        Try
            _VCards.RemoveAt(Index)
            Return True
        Catch ex As ArgumentOutOfRangeException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sorts the VCards inside the address book.
    ''' </summary>
    Public Sub Sort()
        _VCards.Sort(AddressOf Compare)
    End Sub

    ''' <summary>
    ''' Removes all contacts from the address book.
    ''' </summary>
    Public Overrides Sub Clear()
        _VCards.Clear()
    End Sub

    ''' <summary>
    ''' Gets the index of a VCard into the address book.
    ''' </summary>
    ''' <param name="Item">The VCard.</param>
    ''' <returns>The index of the VCard in the address book, -1 on fail.</returns>
    Public Overloads Function IndexOf(ByVal Item As Document) As Integer
        Return _VCards.IndexOf(Item)
    End Function

    ''' <summary>
    ''' Gets the index of a VCard into the address book.
    ''' </summary>
    ''' <param name="VCard">The VCard.</param>
    ''' <returns>The index of the VCard in the address book, -1 on fail.</returns>
    Public Overloads Overrides Function IndexOf(ByVal VCard As Contact) As Integer
        If TypeOf VCard Is Document Then
            Dim D As Document = CType(VCard, Document)
            Return _VCards.IndexOf(D)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Creates a new VCard and adds it to the address book.
    ''' </summary>
    ''' <returns>A new VCard.</returns>
    Public Function CreateNewVCard() As Document
        Dim d As New Document
        d.OnGenerateDisplayFormat = _OnGenerateDisplayMember
        _VCards.Add(d)
        Return d
    End Function

    ''' <summary>
    ''' Creates a new VCard and adds it to the address book. You will have to cast it's result to RenraRia.Data.Address.VCard.Document type if you want to access its properties.
    ''' </summary>
    ''' <returns>A new VCard.</returns>
    Public Overloads Overrides Function CreateContact() As Contact
        Dim d As New Document
        _VCards.Add(d)
        Return d
    End Function

    ''' <summary>
    ''' Determines whether the VCard address book contains the specified description.
    ''' </summary>
    ''' <param name="Description">The name.</param>
    ''' <returns>True if the description exists false otherwise.</returns>
    Public Function ContainsDescription(ByVal Description As String) As Boolean
        If _VCards.Count = 0 Then Return False
        Dim DefObj As New WithDisplayName(Description)
        Dim bRes As Boolean
        Try
            bRes = (_VCards.FindIndex(AddressOf DefObj.FindDescription) <> -1)
        Finally
            DefObj = Nothing
        End Try
        Return bRes
    End Function

    ''' <summary>
    ''' Saves the address book.
    ''' </summary>
    ''' <param name="File">The file.</param>
    ''' <returns>True if saved ok, false on write/path error.</returns>
    Public Overrides Function Save(Optional ByVal File As String = "") As Boolean
        If String.IsNullOrEmpty(File) Then File = Me._FileName
        If String.IsNullOrEmpty(File) Then Return False
        Dim r As New List(Of String)
        Dim doc As Document
        For Each doc In _VCards
            r.Add(doc.Raw)
        Next
        Try
            System.IO.File.WriteAllText(File, String.Join(Definition.sCRLFchar, r.ToArray), Encoding.Default)
            _FileName = File
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Enum ExportType
        VCard_3
        VCard_2_1
    End Enum

    Public Function Export(ByVal File As String, ByVal Type As ExportType) As Boolean
        If String.IsNullOrEmpty(File) Then File = Me._FileName
        If String.IsNullOrEmpty(File) Then Return False
        Dim r As New List(Of String)
        Dim rr As String = ""

        Select Case Type
            Case ExportType.VCard_3
                For Each doc As Document In _VCards
                    r.Add(doc.Raw)
                Next
                rr = String.Join(Definition.sCRLFchar, r.ToArray)
            Case ExportType.VCard_2_1
                For Each doc As Document In _VCards
                    r.Add(doc.Raw2)
                Next
                rr = String.Join("", r.ToArray)
            Case Else
                Return False
        End Select

        Try
            System.IO.File.WriteAllText(File, rr, Encoding.Default)
            _FileName = File
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes duplicate vcards.
    ''' </summary>
    Public Overloads Sub ReduceDuplicates()
        Dim i As Integer
        For i = 0 To _VCards.Count - 1
            _VCards(i).ReduceDuplicates()
        Next
        Dim t As String
        Dim j As Integer
        i = 0
        While i < _VCards.Count
            t = _VCards(i).Raw
            For j = _VCards.Count - 1 To i + 1 Step -1
                If t = _VCards(j).Raw Then
                    _VCards.RemoveAt(j)
                End If
            Next
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Removes duplicate vcards.
    ''' </summary>
    Public Overloads Sub ReduceDuplicates(ByVal Status As ToolStripStatusLabel)
        Status.Visible = True

        Dim i As Integer
        For i = 0 To _VCards.Count - 1
            Status.Text = "cleanup: " & (i + 1).ToString & ";" & _VCards.Count
            Status.GetCurrentParent().Update()

            _VCards(i).ReduceDuplicates()
        Next

        Dim t As String
        Dim j As Integer

        i = 0
        While i < _VCards.Count
            Status.Text = "dupes: " & (i + 1).ToString & ";" & _VCards.Count
            Status.GetCurrentParent().Update()
            t = _VCards(i).Raw
            For j = _VCards.Count - 1 To i + 1 Step -1
                If t = _VCards(j).Raw Then
                    _VCards.RemoveAt(j)
                End If
            Next
            i += 1
        End While

        Status.Text = ""
        Status.Visible = False
        Status.GetCurrentParent().Update()
    End Sub

    Public Property OnGenerateDisplayMember As Definition.eDisplayFormat
        Set(NewValue As Definition.eDisplayFormat)
            _OnGenerateDisplayMember = NewValue
            Dim i As Integer
            For i = 0 To _VCards.Count - 1
                _VCards(i).OnGenerateDisplayFormat = _OnGenerateDisplayMember
            Next
        End Set
        Get
            Return _OnGenerateDisplayMember
        End Get
    End Property

    ''' <summary>
    ''' Returns the enumerator.
    ''' </summary>
    Public Overloads Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Document) Implements System.Collections.Generic.IEnumerable(Of Document).GetEnumerator
        Return _VCards.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _VCards.GetEnumerator
    End Function

    Protected Class WithDisplayName
        Private _Description As String

        Public Sub New(ByVal Description As String)
            _Description = Description
        End Sub

        Public Function FindDescription(ByVal ob As Object) As Boolean
            If ob Is Nothing Then Return False
            Return CType(ob, Document).Description = _Description
        End Function
    End Class

    Public Function Compare(ByVal x As Document, ByVal y As Document) As Integer Implements System.Collections.Generic.IComparer(Of Document).Compare
        If x Is Nothing Then
            If y Is Nothing Then
                ' If x is null and y is null, they're
                ' equal. 
                Return 0
            Else
                ' If x is null and y is not null, x
                ' sorts after y. 
                Return 1
            End If
        Else
            ' If x is not null...
            If y Is Nothing Then
                ' ...and y is null, y sorts after x.
                Return -1
            Else
                ' ...and y is not null, compare the 
                ' last or full names of the two VCards.
                Return String.Compare(x.LastOrFullName, y.LastOrFullName)
            End If
        End If
    End Function
End Class
End Namespace
