' Abstract base for a database that exposes tables by name or position, tracks and closes open
' tables, and saves changes, leaving all of this work to derived classes.
Namespace RenraRia.DataBase

    Public MustInherit Class DataBase
        Protected _Name As String
        Protected _Type As String = "database"

        Public MustOverride ReadOnly Property Type As String
        ''' <summary>
        ''' Both default indexers allow db("name") or db(0) syntax, and CaseSensitive is False when
        ''' omitted.
        ''' </summary>
        Default Public MustOverride Overloads ReadOnly Property Table(ByVal TableName As String, Optional ByVal CaseSensitive As Boolean = False) As Table
        Default Public MustOverride Overloads ReadOnly Property Table(ByVal Index As Integer, Optional ByVal CaseSensitive As Boolean = False) As Table
        Public MustOverride Overloads Function Tables() As String()

        Public MustOverride Function IsTableOpen(ByVal TableName As String) As Boolean
        Public MustOverride Function TableExists(ByVal TableName As String) As Boolean

        Public MustOverride Sub CloseAllTables()
        Public MustOverride Sub CloseTable(ByVal Table As Table)
        Public MustOverride Sub Update()

        ''' <summary>
        ''' Returns _Name, which stays Nothing unless a derived class assigns it.
        ''' </summary>
        Public Overridable ReadOnly Property Name As String
            Get
                Return _Name
            End Get
        End Property

    End Class

End Namespace
