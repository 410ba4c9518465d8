Namespace RenraRia.DataBase
    ''' <summary>
    ''' Base class for working with tables. Contains common members that can be used by descendants.
    ''' </summary>
    Public MustInherit Class Table

        ''' <summary>
        ''' Contains white-space characters.
        ''' </summary>
        Protected Shared _WhiteSpace() As Char = {" "c, vbTab, vbCr, vbLf, Chr(160)}

        Protected _DataBase As Table

        ''' <summary>
        ''' Fields collection
        ''' </summary>
        Protected WithEvents _FieldSet As New FieldSet(Me)

        ''' <summary>
        ''' Dictionary of keys to search for records. 
        ''' Where Object is the key, Long is the position of the record in the table.
        ''' </summary>
        Protected _KeyPos As Dictionary(Of Object, Long)

        ''' <summary>
        ''' The latest record index to stop key search.
        ''' </summary>
        Protected _SearchLastIndex As Long = -1

        ''' <summary>
        ''' The position of the field to search for records.
        ''' </summary>
        Protected _FieldPos As Integer = -1

        ''' <summary>
        ''' Dictionary of keys to search for records for a string fields. 
        ''' Where String is the key, Long is the position of the record in the table.
        ''' </summary>
        Protected _KeyPosString As Dictionary(Of String, Long)

        ''' <summary>
        ''' The latest record index to stop String key search.
        ''' </summary>
        Protected _SearchLastIndexString As Long = -1

        ''' <summary>
        ''' The position of the field to search for records for a string field.
        ''' </summary>
        Protected _FieldPosString As Integer = -1

        ''' <summary>
        ''' Flag to ignore whitespace when searching for a string field.
        ''' </summary>
        Protected _IgnoreWhiteSpace As Boolean = True

        ''' <summary>
        ''' Flag for ignoring case when searching for a string fields.
        ''' </summary>
        Protected _IgnoreCase As Boolean = True

        ''' <summary>
        ''' This event is raised when this table needs a file name for save.
        ''' </summary>
        Public Event GetFileNameForSaveTable(table As Table, e As TableSaveEventArgs)
        Protected Sub OnGetFileNameForSaveTable(table As Table, e As TableSaveEventArgs)
            RaiseEvent GetFileNameForSaveTable(table, e)
        End Sub

        ''' <summary>
        ''' This event is raised when this table needs a directory for save.
        ''' </summary>
        Public Event GetDirectoryForSaveTable(table As Table, e As TableSaveEventArgs)
        Protected Sub OnGetDirectoryForSaveTable(table As Table, e As TableSaveEventArgs)
            RaiseEvent GetDirectoryForSaveTable(table, e)
        End Sub

        ''' <summary>
        ''' Fields collection
        ''' </summary>
        Public ReadOnly Property FieldSet As FieldSet
            Get
                Return _FieldSet
            End Get
        End Property

        ''' <summary>
        ''' Check class can be disposed and fields has been set.
        ''' </summary>
        Public Overridable ReadOnly Property IsDisposed As Boolean
            Get
                Throw New NotSupportedException(My.Resources.MsgNotSupported)
            End Get
        End Property

        ''' <summary>
        ''' Create a copy of the table.
        ''' </summary>
        Public MustOverride Function Clone() As Table

        ''' <summary>
        ''' Create empty table.
        ''' </summary>
        ''' <param name="sName">Table name</param>
        Public MustOverride Function CreateEmptyTable(sName As String) As Boolean

        ''' <summary>
        ''' Check can change table structure
        ''' </summary>
        Public MustOverride Property CanChangeStructure As Boolean

        ''' <summary>
        ''' Check can read only for table
        ''' </summary>
        Public MustOverride Property IsReadOnly As Boolean

        ''' <summary>
        ''' Check if column can be added to the table 
        ''' </summary>
        ''' <param name="fld">Field to check</param>
        ''' <remarks>
        ''' For checking again change table structure use property CanChangeStructure
        ''' </remarks>
        Public MustOverride Function ValidateField(fld As Field) As Boolean

        ''' <summary>
        ''' Get table name 
        ''' </summary>
        Public MustOverride ReadOnly Property Name As String

        ''' <summary>
        ''' Count of records in table
        ''' </summary>
        Public MustOverride ReadOnly Property RecordCount As Long

#Region "Для индекса"

        ''' <summary>
        ''' Get a record from the table
        ''' </summary>
        ''' <param name="iIndex">Record index</param>
        ''' <value>Set record index from the table. ATTENTION: at the moment you may distort the 
        ''' order of records in your table - since the record will be replaced. In any case, 
        ''' there may be additional unpredictability. Use with caution.</value>
        Default Public MustOverride Property Record(iIndex As Long) As Record

        ''' <summary>
        ''' Create and add new record to the end of a table.
        ''' </summary>
        Public MustOverride Function RecordAdd() As Record

        ''' <summary>
        ''' Add new record to the end of a table with field values.
        ''' </summary>
        ''' <param name="values">Values for fields</param>
        ''' <returns>Position of added record</returns>
        Public MustOverride Function RecordAdd(ParamArray values() As Object) As Long

        ''' <summary>
        ''' Sync deleted flag and Record._UnusedRecord
        ''' </summary>
        ''' <param name="record">Record</param>
        Public MustOverride Sub SyncDeletedFlag(record As Record)

#End Region

#Region "Шифрование"

        ''' <summary>
        ''' Function returns True if the table can be encrypted
        ''' </summary>
        Public MustOverride Function CanEncryption() As Boolean

        ''' <summary>
        ''' Set String Key for Encode table
        ''' </summary>
        Public MustOverride WriteOnly Property Key As System.Security.SecureString

        ''' <summary>
        ''' Close the handle of the table source.
        ''' </summary>
        Public MustOverride Sub CloseHandle()

        ''' <summary>
        ''' Reopen the handle of the table source.
        ''' </summary>
        Public MustOverride Sub ReOpenHandle()

        ''' <summary>
        ''' Encryption level of the table.
        ''' </summary>
        Public MustOverride Property CodeLevel As Integer

        ''' <summary>
        ''' Compact the table.
        ''' </summary>
        Public Overridable Function Compact() As Boolean
            Throw New NotSupportedException(My.Resources.MsgNotSupported)
        End Function

        ''' <summary>
        ''' Return True if the table is encrypted
        ''' </summary>
        Public Overridable Function IsEncrypted() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Encrypt a file with a password using the specified number of cycles
        ''' </summary>
        ''' <param name="pwd">password for file encrypt</param>
        ''' <remarks>
        ''' Assumes that the table is currently open
        ''' </remarks>
        Public Overridable Function Encrypt(pwd As System.Security.SecureString, maxLevel As Integer) As Boolean
            Throw New NotSupportedException(My.Resources.MsgNotSupported)
        End Function

        ''' <summary>
        ''' Decrypt a file
        ''' </summary>
        ''' <param name="pwd">password for file encrypt</param>
        ''' <remarks>
        ''' Assumes that the table is currently open
        ''' </remarks>
        Public Overridable Function Decrypt(pwd As System.Security.SecureString) As Boolean
            Throw New NotSupportedException(My.Resources.MsgNotSupported)
        End Function

        ''' <summary>
        ''' Change encrypt password
        ''' </summary>
        ''' <param name="pwd">password for file encrypt</param>
        ''' <remarks>
        ''' Assumes that the table is currently open
        ''' </remarks>
        Public Overridable Function ChangeEncryption(pwd As System.Security.SecureString) As Boolean
            Throw New NotSupportedException(My.Resources.MsgNotSupported)
        End Function

        ''' <summary>
        ''' The maximum required number of encryption iterations.
        ''' </summary>
        Public Overridable ReadOnly Property MaxLevel As Integer
            Get
                Return 0
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Get records list by condition
        ''' </summary>
        ''' <param name="bSearchDeleted">True if search deleted records also.</param>
        ''' <param name="operat">Operator for link conditions</param>
        ''' <param name="cond">The condition by which to filter records</param>
        ''' <returns>The records selected according to a specific condition</returns>
        ''' <remarks>For working with dates, you must use the format MM/dd/yyyy HH: mm: ss.fff</remarks>
        Public Overridable Function RecordsByCondition(bSearchDeleted As Boolean, operat As eOperator, ParamArray cond As String()) As List(Of Record)

            Dim lstrec As New List(Of Record)
            Dim lstcompare As New List(Of CompareRecord.Compare)

            '   Разбираем каждое поле отдельно
            For s = 0 To cond.GetUpperBound(0)

                '   Проверяем пробел
                If String.IsNullOrEmpty(cond(s)) Then Continue For

                Dim _Operator As CompareRecord.eOperator = CompareRecord.eOperator.Equal
                Dim sTemp = cond(s)
                Dim _First As Boolean = True
                Dim strOperat As String

                If sTemp.Contains("#ļ") AndAlso (_First OrElse sTemp.Contains(">Ŀ")) Then

                    strOperat = "#ļ"
                    _Operator = CompareRecord.eOperator.NotEqual

                ElseIf sTemp.Contains("<ļ") AndAlso (_First OrElse sTemp.Contains("?")) Then

                    strOperat = "<ļ"
                    _Operator = CompareRecord.eOperator.GreaterEqual

                ElseIf sTemp.Contains(">ļ") AndAlso (_First OrElse sTemp.Contains("=")) Then

                    strOperat = ">ļ"
                    _Operator = CompareRecord.eOperator.SmallerEqual

                ElseIf sTemp.Contains("<") AndAlso (_First OrElse sTemp.Contains("<")) Then

                    strOperat = "<"
                    _Operator = CompareRecord.eOperator.Smaller

                ElseIf sTemp.Contains("?") AndAlso (_First OrElse sTemp.Contains("?")) Then

                    strOperat = "?"
                    _Operator = CompareRecord.eOperator.Greater

                ElseIf sTemp.Contains("=") AndAlso (_First OrElse sTemp.Contains("=")) Then

                    strOperat = "="
                    _Operator = CompareRecord.eOperator.Equal

                Else

                    ' Если условие задано неверно, пропускаем поле
                    Continue For

                End If

                ' Разбираем формат поле-значение
                Dim arr As String() = sTemp.Split(New String() {strOperat}, StringSplitOptions.RemoveEmptyEntries)

                ' Если значиение не задано, то проверяем на пустоту
                If arr.Length = 1 Then

                    ReDim Preserve arr(1)
                    arr(1) = Nothing

                End If

                ' Если формат поле-значение задан неверно, пропускаем
                If arr.Length < 2 Then Continue For

                '   Убираем пробелы в начале и конце
                For k = 0 To arr.GetUpperBound(0)
                    If arr(k) Is Nothing Then Continue For
                    arr(k) = CType(arr(k), String).Trim(_WhiteSpace)
                Next

                '   Ищем поле таблицы в нашем наборе полей.
                Dim nInd As Integer = _FieldSet.IndexOf(arr(0))
                If nInd = -1 Then Continue For

                Select Case _FieldSet(nInd).ValueType()
                    Case GetType(String)

                        '   Добавляем условие в список.
                        Dim ic As StringComparison = StringComparison.CurrentCulture

                        '   Проверяем, на регистр
                        If arr.Length = 3 AndAlso CBool(arr(2)) Then ic = StringComparison.CurrentCultureIgnoreCase


                        lstcompare.Add(New CompareRecord.CompareString(nInd, arr(1), ic, _Operator))

                    Case GetType(Integer)

                        Dim nItem As Integer
                        If Integer.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareInteger(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(Double)

                        Dim nItem As Double
                        If Double.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareDouble(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(Boolean)

                        Dim nItem As Boolean
                        If Boolean.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareBoolean(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(DateTime)

                        Dim nItem As DateTime
                        If DateTime.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareDateTime(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case Else

                        lstcompare.Add(New CompareRecord.CompareObject(nInd, arr(1)))

                End Select

            Next

            '   В зависимости от условий объединения,
            '   проверяем поля и выбираем записи.
            Select Case operat

                Case eOperator.AND

                    '   Проходим все строки и накапливаем подходящие  
                    For q = 0 To RecordCount - 1
                        Dim rc As Record = Me(q)

                        If bSearchDeleted OrElse Not rc.IsDeleted Then

                            '   Проверяем сразу все поля 
                            Dim bExport As Boolean = True

                            For l = 0 To lstcompare.Count - 1

                                bExport = lstcompare(l).Test(rc)

                                If Not bExport Then Exit For

                            Next

                            If bExport Then lstrec.Add(rc)

                        End If

                    Next

                Case eOperator.OR

                    '   Проходим все строки и накапливаем подходящие  
                    For q = 0 To RecordCount - 1
                        Dim rc As Record = Me(q)

                        '   Проверяем сразу все поля
                        If bSearchDeleted OrElse Not rc.IsDeleted Then

                            Dim bExport As Boolean = False

                            For l = 0 To lstcompare.Count - 1

                                bExport = lstcompare(l).Test(rc)

                                If bExport Then Exit For

                            Next

                            If bExport Then lstrec.Add(rc)

                        End If

                    Next

            End Select


            Return lstrec
        End Function

        ''' <summary>
        ''' Get first record by condition
        ''' </summary>
        ''' <param name="bSearchDeleted">True if search deleted records also.</param>
        ''' <param name="operat">Operator for link conditions</param>
        ''' <param name="cond">The condition by which to filter records</param>
        ''' <returns>The record selected according to a specific condition</returns>
        ''' <remarks>For working with dates, you must use the format MM/dd/yyyy HH: mm: ss.fff</remarks>
        Public Overridable Function FirstRecordByCondition(bSearchDeleted As Boolean, operat As eOperator, ParamArray cond As String()) As Record

            Dim lstcompare As New List(Of CompareRecord.Compare)

            '   Разбираем каждое поле отдельно
            For s = 0 To cond.GetUpperBound(0)

                '   Проверяем пробел
                If String.IsNullOrEmpty(cond(s)) Then Continue For

                Dim _Operator As CompareRecord.eOperator = CompareRecord.eOperator.Equal
                Dim sTemp = cond(s)
                Dim _First As Boolean = True
                Dim strOperat As String

                If sTemp.Contains("#ļ") AndAlso (_First OrElse sTemp.Contains(">Ŀ")) Then

                    strOperat = "#ļ"
                    _Operator = CompareRecord.eOperator.NotEqual

                ElseIf sTemp.Contains("<ļ") AndAlso (_First OrElse sTemp.Contains("?")) Then

                    strOperat = "<ļ"
                    _Operator = CompareRecord.eOperator.GreaterEqual

                ElseIf sTemp.Contains(">ļ") AndAlso (_First OrElse sTemp.Contains("=")) Then

                    strOperat = ">ļ"
                    _Operator = CompareRecord.eOperator.SmallerEqual

                ElseIf sTemp.Contains("<") AndAlso (_First OrElse sTemp.Contains("<")) Then

                    strOperat = "<"
                    _Operator = CompareRecord.eOperator.Smaller

                ElseIf sTemp.Contains("?") AndAlso (_First OrElse sTemp.Contains("?")) Then

                    strOperat = "?"
                    _Operator = CompareRecord.eOperator.Greater

                ElseIf sTemp.Contains("=") AndAlso (_First OrElse sTemp.Contains("=")) Then

                    strOperat = "="
                    _Operator = CompareRecord.eOperator.Equal
                Else

                    '   Если условие задано неверно, пропускаем поле
                    Continue For

                End If

                '   Разбираем формат поле-значение
                Dim arr As String() = sTemp.Split(New String() {strOperat}, StringSplitOptions.RemoveEmptyEntries)

                '   Если значиение не задано, то проверяем на пустоту
                If arr.Length = 1 Then

                    ReDim Preserve arr(1)
                    arr(1) = Nothing

                End If

                '   Если формат поле-значение задан неверно, пропускаем
                If arr.Length < 2 Then Continue For

                '   Убираем пробелы в начале и конце
                For k = 0 To arr.GetUpperBound(0)
                    If arr(k) Is Nothing Then Continue For
                    arr(k) = CType(arr(k), String).Trim(_WhiteSpace)
                Next

                '   Ищем поле таблицы в нашем наборе полей.
                Dim nInd As Integer = _FieldSet.IndexOf(arr(0))
                If nInd = -1 Then Continue For

                Select Case _FieldSet(nInd).ValueType()
                    Case GetType(String)

                        '   Добавляем условие в список.
                        Dim ic As StringComparison = StringComparison.CurrentCulture

                        '   Проверяем, на регистр
                        If arr.Length = 3 AndAlso CBool(arr(2)) Then ic = StringComparison.CurrentCultureIgnoreCase


                        lstcompare.Add(New CompareRecord.CompareString(nInd, arr(1), ic, _Operator))

                    Case GetType(Integer)

                        Dim nItem As Integer
                        If Integer.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareInteger(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(Double)

                        Dim nItem As Double
                        If Double.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareDouble(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(Boolean)

                        Dim nItem As Boolean
                        If Boolean.TryParse(arr(1), nItem) Then lstcompare.Add(New CompareRecord.CompareBoolean(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case GetType(DateTime)

                        Dim nItem As DateTime
                        If DateTime.TryParse(CType(arr(1), String), nItem) Then lstcompare.Add(New CompareRecord.CompareDateTime(nInd, nItem, _Operator)) Else If arr(1) Is Nothing Then lstcompare.Add(New CompareRecord.CompareNothing(nInd, _Operator))

                    Case Else

                        lstcompare.Add(New CompareRecord.CompareObject(nInd, arr(1)))

                End Select

            Next

            '   В зависимости от условий объединения,
            '   проверяем поля и выбираем первую запись.
            Select Case operat
                Case eOperator.AND

                    '   Проходим все строки и ищем подходящую
                    For q = 0 To RecordCount - 1
                        Dim rc As Record = Me(q)

                        If bSearchDeleted OrElse Not rc.IsDeleted Then

                            '   Проверяем сразу все поля 
                            Dim bExport As Boolean = True

                            For l = 0 To lstcompare.Count - 1

                                bExport = lstcompare(l).Test(rc)
                                If Not bExport Then Exit For

                            Next

                            If bExport Then Return CType(rc, Record)

                        End If

                    Next
                Case eOperator.OR

                    '   Проходим все строки и ищем подходящую
                    For q = 0 To RecordCount - 1
                        Dim rc As Record = Me(q)

                        If bSearchDeleted OrElse Not rc.IsDeleted Then

                            '   Проверяем сразу все поля
                            Dim bExport As Boolean = False

                            For l = 0 To lstcompare.Count - 1

                                bExport = lstcompare(l).Test(rc)
                                If bExport Then Exit For

                            Next

                            If bExport Then Return CType(rc, Record)

                        End If

                    Next

            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Runs when the code page of one or more fields changes
        ''' </summary>
        ''' <param name="fs"></param>
        ''' <param name="codePage"></param>
        Private Sub OnCodePageChanged(fs As FieldSet.FieldSetEventArgs, codePage As Integer) Handles _FieldSet.CodePageChanged

            OnCodePageChanged(fs.FieldSet, codePage)
        End Sub

        ''' <summary>
        ''' Runs when the code page of one or more fields changes
        ''' </summary>
        ''' <param name="fs"></param>
        ''' <param name="codePage"></param>
        Protected Overridable Sub OnCodePageChanged(fs As FieldSet, codePage As Integer)
        End Sub

#Region "Быстрый поиск по признаку записи"

        ''' <summary>
        ''' Initializing the key search.
        ''' </summary>
        ''' <param name="iIndexField"></param>
        Public Overridable Sub InitiateKeyAccess(iIndexField As Integer)

            ' Очищаем список при присвоении любого нового значения
            If _KeyPos IsNot Nothing Then
                _KeyPos = Nothing
                _SearchLastIndex = -1
            End If

            _FieldPos = iIndexField
            _KeyPos = New Dictionary(Of Object, Long)
        End Sub

        ''' <summary>
        ''' Initializing the key search for a string fields.
        ''' </summary>
        ''' <param name="iIndexField"></param>
        Public Overridable Sub InitiateKeyAccess4String(iIndexField As Integer, ignoreCase As Boolean, ignoreWhiteSpace As Boolean)

            ' Очищаем список при присвоении любого нового значения
            If _KeyPosString IsNot Nothing Then
                _KeyPosString = Nothing
                _SearchLastIndexString = -1
            End If

            _FieldPosString = iIndexField
            _KeyPosString = New Dictionary(Of String, Long)
            _IgnoreCase = ignoreCase
            _IgnoreWhiteSpace = ignoreWhiteSpace
        End Sub

        ''' <summary>
        ''' Find record by key
        ''' </summary>
        ''' <param name="value"></param>
        Public Overridable Function FindByKey(ByVal value As Object) As Record

            If _KeyPos Is Nothing Then Return Nothing

            If value Is Nothing Then Return Nothing

            ' Проверяем, может уже ранее искали и нашли ранее. Так экономим время.
            If _KeyPos.ContainsKey(value) Then
                Return Me(Me._KeyPos(value))
            End If

            '   Если нет, то добавляем вновь в список, начиная от последней проверенной записи.
            For index As Long = _SearchLastIndex + 1 To RecordCount - 1

                ' Фиксируем номер последней проверяемой записи.
                _SearchLastIndex = index

                Dim ds As Record = Me(index)

                If ds.IsDeleted Then

                    '   Запись удалена - пропускаем
                    Continue For
                End If

                Dim TempVal As Object = ds(_FieldPos)

                '   Пропускаем запись где не заполнен ключ
                If TempVal Is Nothing Then Continue For

                ' Добавляем эту запись в список
                Try
                    _KeyPos.Add(TempVal, index)
                Catch
                End Try

                If value.Equals(TempVal) Then
                    Return ds
                End If

            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Поиск по строковому ключу
        ''' </summary>
        ''' <param name="value"></param>
        Public Overridable Function FindByKey(ByVal value As String) As Record

            If _KeyPosString Is Nothing Then Return Nothing

            If value Is Nothing Then Return Nothing

            ' Проверяем, может уже ранее искали и нашли ранее. Так экономим время.
            If _IgnoreCase Then value = value.ToLower
            If _IgnoreWhiteSpace Then value = value.Trim(_WhiteSpace)
            Dim hashValue As Integer = value.GetHashCode   ' Получаем целочисленный ключ для сравнения
            If _KeyPosString.ContainsKey(value) Then
                Return Me(Me._KeyPosString(value))
            End If

            '   Если нет, то добавляем вновь в список, начиная от последней проверенной записи.
            For index As Long = _SearchLastIndexString + 1 To RecordCount - 1

                ' Фиксируем номер последней проверяемой записи.
                _SearchLastIndexString = index

                Dim ds As Record = Me(index)

                If ds.IsDeleted Then

                    '   Запись удалена - пропускаем
                    Continue For
                End If

                Dim TempVal As String = TryCast(ds(_FieldPosString), String)

                '   Пропускаем запись где не заполнен ключ
                If TempVal Is Nothing Then Continue For

                '   Приводим к нужному регистру
                If _IgnoreCase Then TempVal = TempVal.ToLower
                If _IgnoreWhiteSpace Then TempVal = TempVal.Trim(_WhiteSpace)

                ' Добавляем эту запись в список
                Try
                    _KeyPosString.Add(TempVal, index)
                Catch
                End Try

                ' Сравниваем только если значение хеша равно,
                ' а то мало ли найдется строка с значением хеша, но другим текстом
                If hashValue = TempVal.GetHashCode AndAlso TempVal = value Then Return ds

            Next

            Return Nothing
        End Function


#End Region

        ''' <summary>
        ''' TypeOperator
        ''' AND - AND operator
        ''' OR - OR operator
        ''' </summary>
        Public Enum eOperator
            ''' <summary>
            ''' AND operator
            ''' </summary>
            [AND]

            ''' <summary>
            ''' OR operator
            ''' </summary>
            [OR]
        End Enum

        ''' <summary>
        ''' Event arguments for getting the save file or folder name.
        ''' </summary>
        Public Class TableSaveEventArgs

            ''' <summary>
            ''' Action type
            ''' </summary>
            Public Enum TypeAction As Integer

                ''' <summary>
                ''' Get file name to save table.
                ''' </summary>
                GetFile

                ''' <summary>
                ''' Get folder name to save table.
                ''' </summary>
                GetFolder
            End Enum

            Private _Action As TypeAction
            Private _Cancel As Boolean = False
            Private _Table As Table
            Private _Name As String = Nothing

            Public Sub New(table As Table, action As TypeAction)
                _Action = action
                _Table = table
            End Sub

            ''' <summary>
            ''' Table
            ''' </summary>
            Public ReadOnly Property Table As Table
                Get
                    Return _Table
                End Get
            End Property

            ''' <summary>
            ''' Action type
            ''' </summary>
            Public ReadOnly Property Action As TypeAction
                Get
                    Return _Action
                End Get
            End Property

            ''' <summary>
            ''' Check the Cancel value set
            ''' </summary>
            Public Property Cancel As Boolean
                Get
                    If String.IsNullOrWhiteSpace(_Name) Then Return False
                    Return _Cancel
                End Get
                Set(value As Boolean)
                    _Cancel = value
                End Set
            End Property

            ''' <summary>
            ''' File name or folder name to save table.
            ''' </summary>
            Public Property Name As String
                Get
                    Return _Name
                End Get
                Set(value As String)
                    _Name = value
                End Set
            End Property
        End Class
    End Class
End Namespace
