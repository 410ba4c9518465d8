Namespace RenraRia.Dialog.Routinen.Controls.Grid
''' <summary>
''' Generic collection implementing Section
''' </summary>
Public Class SectionCollection
    Implements ICollection(Of Section), IDisposable
    ''' <summary>
    ''' Holds sections in insertion order. Item(index), the IndexOf overloads and RemoveRange all
    ''' address this order. Duplicates and repeated names are allowed.
    ''' </summary>
    Protected _Sections As New List(Of Section)
    Protected _Grid As WPSectionGrid
    ''' <summary>
    ''' Stays Nothing for a top-level collection. Sections added there keep whatever Level and
    ''' Parent they already had.
    ''' </summary>
    Protected _Parent As Section = Nothing
    Private disposedValue As Boolean

    Public Sub New(ByVal Grid As WPSectionGrid)
        _Grid = Grid
    End Sub

    ''' <summary>
    ''' If Parent is Nothing, _Grid stays Nothing, and Add(Name, DisplayText) then fails when it reads
    ''' _Grid.ColumnCount.
    ''' </summary>
    Public Sub New(ByVal Parent As Section)
        _Parent = Parent
        If Parent IsNot Nothing Then
            _Grid = Parent.Grid
        End If
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As Section
        Get
            Return _Sections(index)
        End Get
    End Property

    ''' <summary>
    ''' Uses an ordinal, case-sensitive comparison. Returns the first match, or Nothing if no
    ''' section has that name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As Section
        Get
            Return Find(Name)
        End Get
    End Property

    ''' <summary>
    ''' Gets the Parent section in which this collection belongs.
    ''' </summary>
    Public ReadOnly Property Parent As Section
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Adds a section to the End of the collection.
    ''' </summary>
    Public Sub Add(ByVal item As Section) Implements ICollection(Of Section).Add
        ' A Nothing section throws here, before the list is changed. No duplicate check is made.
        item.Grid = _Grid
        _Sections.Add(item)
        If _Parent IsNot Nothing Then
            item.Level = _Parent.Level + 1
            item.Parent = _Parent
        End If
    End Sub

    ''' <summary>
    ''' Adds a new section to the End of the collection
    ''' </summary>
    Public Function Add(ByVal Name As String) As Section
        ' Unlike the two-argument overload, this one does not ensure the grid has a column. Name
        ' also becomes the display text.
        Add = New Section(_Grid)
        _Sections.Add(Add)
        If _Parent IsNot Nothing Then
            Add.Level = _Parent.Level + 1
            Add.Parent = _Parent
        End If
        Add.Name = Name
        Add.DisplayText = Name
    End Function

    ''' <summary>
    ''' Adds a new section to the End of the collection
    ''' </summary>
    Public Function Add(ByVal Name As String, ByVal DisplayText As String) As Section
        ' A DataGridView with no columns rejects added rows, so one unnamed column is created
        ' before the Section is built.
        If _Grid.ColumnCount = 0 Then
            _Grid.Columns.Add("", "")
        End If
        Add = New Section(_Grid)
        _Sections.Add(Add)
        If _Parent IsNot Nothing Then
            Add.Level = _Parent.Level + 1
            Add.Parent = _Parent
        End If
        Add.Name = Name
        Add.DisplayText = DisplayText
    End Function

    ''' <summary>
    ''' Removes all elements from the collection.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of Section).Clear
        ' Iterates by index from the end, so no enumerator is open over _Sections while each
        ' Remove() runs.
        For i As Integer = _Sections.Count - 1 To 0 Step -1
            _Sections(i).Remove()
        Next
        _Sections.Clear()
    End Sub

    ''' <summary>
    ''' Determines whether this collection contains a specific section.
    ''' </summary>
    Public Function Contains(ByVal item As Section) As Boolean Implements ICollection(Of Section).Contains
        Return _Sections.Contains(item)
    End Function

    ''' <summary>
    ''' Determines whether this collection contains a specific Name
    ''' </summary>
    Public Function Contains(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Boolean
        ' Defaults to ordinal, case-sensitive matching. Returns False for an empty collection.
        Return _Sections.FindIndex(AddressOf New ByName(Name, Compare).CompareByName) > -1
    End Function

    ''' <summary>
    ''' Copies the entire collection to a compatible one-dimensional array, starting at the specified index of the target array.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As Section, ByVal arrayIndex As Integer) Implements ICollection(Of Section).CopyTo
        _Sections.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Gets the number of items currently stored in this collection.
    ''' </summary>
    Public ReadOnly Property Count As Integer Implements ICollection(Of Section).Count
        Get
            Return _Sections.Count
        End Get
    End Property

    ''' <summary>
    ''' Gets whether this collection can be modified.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of Section).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Removes a specific item.
    ''' </summary>
    Public Function Remove(ByVal item As Section) As Boolean Implements ICollection(Of Section).Remove
        ' The body always returns on its first pass. A Nothing section returns False without
        ' touching the list. item.Remove() runs even if item is not in this collection, and then False
        ' is returned.
        While item IsNot Nothing
            item.Remove()
            Return _Sections.Remove(item)
        End While
        Return False
    End Function

    ''' <summary>
    ''' Removes the Section at the specified index.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer)
        ' An out-of-range index throws on this read, before any section is removed.
        _Sections(index).Remove()
        _Sections.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Removes all the sections that match the conditions defined by the specified predicate.
    ''' </summary>
    Public Function RemoveAll(ByVal match As Predicate(Of Section)) As Integer
        ' FindAll returns a separate list, so removing from _Sections inside the loop does not
        ' disturb this enumeration.
        Dim x As List(Of Section) = _Sections.FindAll(match)
        Try
            For Each R As Section In x
                R.Remove()
                _Sections.Remove(R)
            Next
            ' x.Count is evaluated before the Finally block clears x, so the real count is
            ' returned. It is 0 when nothing matches.
            Return x.Count
        Finally
            x.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Removes all the sections matched with a condition of the specified Name.
    ''' </summary>
    Public Function RemoveAll(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Integer
        ' The same rules as the predicate overload apply, with name matching as in Find.
        Dim x As List(Of Section) = _Sections.FindAll(AddressOf New ByName(Name, Compare).CompareByName)
        Try
            For Each R As Section In x
                R.Remove()
                _Sections.Remove(R)
            Next
            Return x.Count
        Finally
            x.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Removes the specified range of sections.
    ''' </summary>
    ''' <param name="index">The zero-based starting index of the range of sections to remove.</param>
    ''' <param name="count">The number of sections to remove.</param>
    Public Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        ' Covers indices index to index+count-1; for example index=2, count=3 gives 2, 3 and 4. With count=0 nothing
        ' happens. If the range runs past the end, the earlier items' Remove() has already run
        ' before the exception, and the list is left unchanged.
        For c As Integer = index To index + count - 1
            _Sections(c).Remove()
        Next
        _Sections.RemoveRange(index, count)
    End Sub

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of Section) Implements IEnumerable(Of Section).GetEnumerator
        Return _Sections.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns an enumerator that iterates through the collection.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _Sections.GetEnumerator
    End Function

    ''' <summary>
    ''' Searches for the specified Section and returns the zero-based index of the first occurrence.
    ''' </summary>
    Public Overridable Function IndexOf(ByVal item As Section) As Integer
        Return _Sections.IndexOf(item)
    End Function

    ''' <summary>
    ''' Searches for the specified Section and returns the zero-based index of the first occurrence within the range of elements.
    ''' </summary>
    ''' <param name="index">The zero-based starting index of the search.</param>
    Public Overridable Function IndexOf(ByVal item As Section, ByVal index As Integer) As Integer
        Return _Sections.IndexOf(item, index)
    End Function

    ''' <summary>
    ''' Searches for the specified Section and returns the zero-based index of the first occurrence within the range of elements.
    ''' </summary>
    ''' <param name="index">The zero-based starting index of the search.</param>
    ''' <param name="count">The number of elements in the section range to search.</param>
    Public Overridable Function IndexOf(ByVal item As Section, ByVal index As Integer, ByVal count As Integer) As Integer
        Return _Sections.IndexOf(item, index, count)
    End Function

    ''' <summary>
    ''' Searches for a Section that matches the conditions defined by the specified Name.
    ''' </summary>
    Public Overridable Function FindIndex(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Integer
        ' Returns -1 when no name matches.
        Dim x As New ByName(Name, Compare)
        Try
            Return _Sections.FindIndex(AddressOf x.CompareByName)
        Finally
            x = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches for a section that matches the conditions defined by the specified Name.
    ''' </summary>
    Public Overridable Function FindLastIndex(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Integer
        Dim x As New ByName(Name, Compare)
        Try
            Return _Sections.FindLastIndex(AddressOf x.CompareByName)
        Finally
            x = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches for a Section that matches the conditions defined by the specified Name.
    ''' </summary>
    Public Overridable Function Find(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Section
        ' Returns the first match in insertion order, or Nothing.
        Dim x As New ByName(Name, Compare)
        Try
            Return _Sections.Find(AddressOf x.CompareByName)
        Finally
            x = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Searches for a Section that matches the conditions defined by the specified Name.
    ''' </summary>
    Public Overridable Function FindLast(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As Section
        Dim x As New ByName(Name, Compare)
        Try
            Return _Sections.FindLast(AddressOf x.CompareByName)
        Finally
            x = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Retrieves all the Sections that match the conditions defined by the specified Name.
    ''' </summary>
    Public Overridable Function FindAll(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal) As List(Of Section)
        Dim x As New ByName(Name, Compare)
        Try
            Return _Sections.FindAll(AddressOf x.CompareByName)
        Finally
            x = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the Names of all the Sections in the collection.
    ''' </summary>
    Public Overridable Function Names() As String()
        ' With an empty collection this declares x(-1), which is an empty array, not an error.
        Dim x(_Sections.Count - 1) As String
        For i As Integer = 0 To _Sections.Count - 1
            x(i) = _Sections(i).Name
        Next
        Return x
    End Function

    ''' <summary>
    ''' Disposing only empties the list. Unlike Clear, it never calls Remove() on the sections.
    ''' Later calls do nothing, because disposedValue is set on every path.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                For Each mControl As Section In _Sections
                    If mControl IsNot Nothing Then
                        mControl = Nothing
                    End If
                Next
                _Sections.Clear()
            End If
        End If
        disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Name-matching predicate for the Find and Remove overloads. A Nothing name throws once it is
    ''' compared against any section. An empty collection never calls it.
    ''' </summary>
    Protected Class ByName
        Private _Name As String
        Private _Compare As StringComparison = StringComparison.Ordinal

        Public Sub New(ByVal Name As String, Optional ByVal Compare As StringComparison = StringComparison.Ordinal)
            _Compare = Compare
            _Name = Name
        End Sub

        Public Function CompareByName(ByVal item As Section) As Boolean
            Return _Name.Equals(item.Name, _Compare)
        End Function
    End Class

End Class
End Namespace
