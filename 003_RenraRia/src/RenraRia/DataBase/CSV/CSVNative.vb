' Treats a folder as a database whose tables are its .csv files, each named by its file name
' without the extension. Table names are read from the folder once and cached until Update
' re-reads them. Tables opened through the indexers go into a shared list, so a later lookup of
' the same name returns the same CSVTable until CloseTable or CloseAllTables disposes it. A blank
' or missing folder leaves the database without a folder, and Tables then returns Nothing.
Imports System.IO
Namespace RenraRia.DataBase.CSV
    Public Class CSVNative
        Inherits DataBase

        Protected _DBFolder As String
        ''' <summary>
        ''' Cached table names; Nothing means the folder has not been listed since construction or
        ''' the last Update.
        ''' </summary>
        Protected _Tables() As String
        ''' <summary>
        ''' Tables opened by the indexers, held until a close method disposes and removes them.
        ''' </summary>
        Protected _OpenTables As List(Of CSVTable) = New List(Of CSVTable)

        Sub New()
            _Type = "CSV"
            _Name = ""
        End Sub

        Sub New(DBFolder As String)
            _Type = "CSV"
            ' A blank or missing folder leaves _DBFolder unset and _Name empty.
            If (String.IsNullOrWhiteSpace(DBFolder)) Then _Name = "" : Exit Sub
            If (Not Directory.Exists(DBFolder)) Then _Name = "" : Exit Sub
            _DBFolder = DBFolder.TrimEnd("\")
            _Name = IO.Path.GetFileName(DBFolder.TrimEnd("\"))
            ' "C:\Data\Shop\" gives "Shop", but a drive root such as "C:\" trims to "C:", whose
            ' file name is empty, so the name falls back to "CSV".
            If (String.IsNullOrWhiteSpace(_Name)) Then _Name = "CSV"
        End Sub

        Public Overrides Sub CloseAllTables()
            ' Disposes each live table, then empties the list in one step.
            For i As Integer = 0 To _OpenTables.Count - 1
                If (_OpenTables(i) Is Nothing) Then Continue For
                If (_OpenTables(i).IsDisposed) Then Continue For
                _OpenTables(i).Dispose()
                _OpenTables(i) = Nothing
            Next
            _OpenTables.Clear()
        End Sub

        Public Overrides Sub CloseTable(Table As Table)
            If (Table Is Nothing) Then Exit Sub
            Dim T As CSVTable = TryCast(Table, CSVTable)
            If (T Is Nothing) Then Exit Sub
            Dim Index As Integer = _OpenTables.IndexOf(Table)
            If (Index > -1) Then _OpenTables.RemoveAt(Index)
            If (Not T.IsDisposed) Then T.Dispose()
            T = Nothing
            ' Only the local parameter is cleared; the caller's reference still points at the
            ' disposed table.
            Table = Nothing
        End Sub

        Public Overrides Function IsTableOpen(Table As String) As Boolean
            Return _OpenTables.FindIndex(Function(x) x.Name.Equals(Table, StringComparison.OrdinalIgnoreCase)) > -1
        End Function

        Public Overrides Function TableExists(Table As String) As Boolean
            ' An exact, case-sensitive match against the cached names.
            Return Array.IndexOf(Tables(), Table) > -1
        End Function

        Public Overrides Function Tables() As String()
            If (String.IsNullOrWhiteSpace(_DBFolder)) Then Return Nothing
            If (_Tables Is Nothing) Then
                ' Files added to the folder later are not seen until Update clears this cache.
                _Tables = Directory.GetFiles(_DBFolder, "*.csv")
                For i As Integer = 0 To _Tables.GetUpperBound(0)
                    _Tables(i) = IO.Path.GetFileNameWithoutExtension(_Tables(i))
                Next
            End If
            ' Hands out a copy so callers cannot change the cache.
            Return _Tables.Clone()
        End Function

        ''' <summary>
        ''' Opens the table (CSV file) with the given name in the folder of the database.
        ''' </summary>
        Default Public Overrides ReadOnly Property Table(TableName As String, Optional CaseSensitive As Boolean = False) As Table
            Get
                Dim comparison As StringComparison = If(CaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
                ' Reuses an open, undisposed table instead of reading the file again.
                Dim Index As Integer = _OpenTables.FindIndex(Function(x) x IsNot Nothing AndAlso Not x.IsDisposed AndAlso x.Name.Equals(TableName, comparison))
                If Index > -1 Then Return _OpenTables(Index)

                Dim FilePath As String = IO.Path.Combine(_DBFolder, TableName & ".csv")
                If Not System.IO.File.Exists(FilePath) Then
                    Throw New DataBaseException(TableName, DataBaseException.ExceptionType.Table_NotFound, Me, FilePath, "CSVNative.Table")
                End If
                Dim T As New CSVTable(FilePath)
                _OpenTables.Add(T)
                Return T
            End Get
        End Property

        ''' <summary>
        ''' Opens the table with the given index in the list of <see cref="Tables"/>.
        ''' </summary>
        Default Public Overrides ReadOnly Property Table(Index As Integer, Optional CaseSensitive As Boolean = False) As Table
            Get
                ' Index counts into the cached list, so 0 opens the first name Directory.GetFiles
                ' returned.
                Return Me.Table(Tables()(Index), CaseSensitive)
            End Get
        End Property

        Public Overrides ReadOnly Property Type As String
            Get
                Return _Type
            End Get
        End Property

        Public Overrides Sub Update()
            ' Clearing the cache first forces Tables to list the folder again right away.
            _Tables = Nothing
            Tables()
        End Sub

    End Class
End Namespace
