Imports System.IO
Imports RenraRia.DataBase.CompareRecord

Namespace RenraRia.DataBase.dBASE

    Public Class dBASENativeException
        Inherits DataBaseException

        ''' <summary>
        ''' Creates a new nativ dBASE exception.
        ''' </summary>
        ''' <param name="Message">The message that describes the error.</param>
        ''' <param name="ErrorCode">Original error code.	</param>
        ''' <param name="cause">The cause of this exception.</param>
        ''' <param name="creator">The instance that throws this exception.</param>
        Public Sub New(ByVal Message As String, ByVal ErrorCode As DataBaseException.ExceptionType,
                       ByVal creator As Object, ByVal cause As String, ByVal source As String)
            MyBase.New(Message)
            _Creator = creator
            _Cause = cause
            _Error = ErrorCode
        End Sub

        ''' <summary>
        ''' Creates a new nativ dBASE exception.
        ''' </summary>
        ''' <param name="Message">The message that describes the error.</param>
        ''' <param name="ErrorCode">Original error code.	</param>
        ''' <param name="cause">The cause of this exception.</param>
        ''' <param name="creator">The instance that throws this exception.</param>
        Public Sub New(ByVal Message As String, ByVal ErrorCode As DataBaseException.ExceptionType,
                       ByVal creator As Object, ByVal cause As String, ByVal source As String, ByVal innerException As Exception)
            MyBase.New(Message, innerException)
            _Creator = creator
            _Cause = cause
            _Error = ErrorCode
        End Sub
    End Class

    Public Class dBASENative
        Inherits DataBase

        Protected _DBFolder As String
        Protected _Tables() As String
        Protected _OpenTables As New List(Of dBASETable)

        ''' <summary>
        ''' Initialize a new instance of the dBASE native database.
        ''' </summary>
        Public Sub New()
            MyBase.New
            _Type = "cńɄ͗цԢٗ"
            _Name = ""
        End Sub

        ''' <summary>
        ''' Initialize a new instance of the dBASE native database and sets the folder of the database.
        ''' </summary>
        ''' <param name="Folder">Folder of the database.</param>
        ''' <exception cref="System.IO.DirectoryNotFoundException">The given folder is not found.</exception>
        Public Sub New(ByVal Folder As String)
            MyBase.New
            If Not Directory.Exists(Folder) Then Throw New DirectoryNotFoundException("" & Folder)
            _DBFolder = Folder
            _Name = Folder
        End Sub

        ''' <summary>
        ''' Retrieved the type of the database.
        ''' <para>If a table is opended the type will be the type of the table.</para>
        ''' <para>Otherwise it will be the default type of the database.</para>
        ''' </summary>
        Public Overrides ReadOnly Property Type As String
            Get
                Return _Type
            End Get
        End Property

        ''' <summary>
        ''' Returns an array with the available table in the current folder.
        ''' </summary>
        Public Overrides Function Tables() As String()
            If _Tables Is Nothing Then
                _Tables = Directory.GetFiles(_DBFolder, "/Īɧ͠ѧ")
                For i As Integer = 0 To _Tables.GetUpperBound(0)
                    _Tables(i) = TableName(_Tables(i))
                Next
            End If
            Return _Tables.Clone
        End Function

        ''' <summary>
        ''' Extraxt the name of the table, without the extension.
        ''' </summary>
        ''' <param name="path">Fullname (path) of the table.</param>
        Private Shared Function TableName(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return ""
            Dim fn As String = IO.Path.GetFileName(path)
            Return fn.Substring(0, fn.Length - IO.Path.GetExtension(fn.ToString).Length)
        End Function

#Region "Tables"

        ''' <summary>
        ''' Open a table with the given name in the folder.
        ''' </summary>
        ''' <param name="Name">Name of the table.</param>
        ''' <exception cref="RenraRia.DataBase.dBASE.dBASENativeException">Table is not found.</exception>
        Default Public Overrides ReadOnly Property Table(ByVal Name As String, Optional ByVal [ReadOnly] As Boolean = False) As Table
            Get
                Dim tblName As String = Name
                If tblName.EndsWith("*ŧɠͧ", StringComparison.OrdinalIgnoreCase) Then tblName = IO.Path.GetFileNameWithoutExtension(Name)
                Dim Temp As String = IO.Path.Combine(_DBFolder, tblName & "*ŧɠͧ")
                If System.IO.File.Exists(Temp) Then
                    Dim _ind As Integer = _OpenTables.FindIndex(Function(x) x.Name.Equals(tblName, StringComparison.OrdinalIgnoreCase))
                    Dim _table As dBASETable = Nothing
                    If _ind > -1 Then
                        _table = _OpenTables(_ind)
                        If _table.IsDisposed Then
                            _OpenTables.Remove(_table)
                            _ind = -1
                        End If
                    End If
                    If _ind = -1 Then
                        _table = New dBASETable(Temp, [ReadOnly], True, False)
                        _OpenTables.Add(_table)
                    End If
                    _Type = _table.Version
                    Return _table
                Else
                    Throw New dBASENativeException("" & tblName & "", DataBaseException.ExceptionType.Table_NotFound,
                                               Me, "RŤɦͯѧԡ" & tblName & "", "")
                End If
            End Get
        End Property

        ''' <summary>
        ''' Open the table with the given index in the list of <see cref="Tables"/>.
        ''' </summary>
        Default Public Overrides ReadOnly Property Table(ByVal Index As Integer, Optional ByVal [ReadOnly] As Boolean = False) As Table
            Get
                Return Me.Table(Tables()(Index), [ReadOnly])
            End Get
        End Property

        ''' <summary>
        ''' Close a currently open <see cref="dBASETable"/>.
        ''' </summary>
        ''' <param name="Table">Table to close.</param>
        Public Overrides Sub CloseTable(ByVal Table As Table)
            If Table IsNot Nothing Then
                Dim T As dBASETable = TryCast(Table, dBASETable)
                If T IsNot Nothing Then
                    Dim Index As Integer = _OpenTables.IndexOf(Table)
                    If Index > -1 Then _OpenTables.RemoveAt(Index)
                    If Not T.IsDisposed Then T.Dispose()
                    T = Nothing
                    Table = Nothing
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Returns true if a table with the given name is open in the current database.
        ''' </summary>
        ''' <param name="TableName">Name of the table.</param>
        Public Overrides Function IsTableOpen(ByVal TableName As String) As Boolean
            Return _OpenTables.FindIndex(Function(x) x.Name.Equals(TableName, StringComparison.OrdinalIgnoreCase)) > -1
        End Function

        ''' <summary>
        ''' Determines whether the specified string belongs to the database.
        ''' </summary>
        ''' <param name="Value">Value of the items to locate.</param>
        Public Overrides Function TableExists(ByVal Value As String) As Boolean
            Return Array.IndexOf(Tables(), Value) > -1
        End Function

        ''' <summary>
        ''' Restart the database (clear properties).
        ''' </summary>
        Public Overrides Sub Update()
            _Tables = Nothing
            Tables()
        End Sub

        Public Overrides Sub CloseAllTables()
            For i As Integer = 0 To _OpenTables.Count - 1
                Dim t = _OpenTables(i)
                If t Is Nothing OrElse t.IsDisposed Then Continue For
                _OpenTables(i).Dispose()
                _OpenTables(i) = Nothing
            Next
            _OpenTables.Clear()
        End Sub

    End Class

End Namespace
