Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Linq

Namespace RenraRia.DataBase
Public MustInherit Class Record


    Enum CheckState
        UnChecked
        Checked
        Indeterminate
    End Enum


#Region "Protected vars"
    ''' <summary>
    ''' Instance of the table that contains the FieldSet to which this Record belongs.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _FieldSet As FieldSet

    ''' <summary>
    ''' The current position of the record in the datafile of its table.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Position As Long

    ''' <summary>
    ''' <c>True</c> if the record is marked for deletion, <c>False</c> otherwise.
    ''' <para>A record marked for deletion is a record that is flagged by modifying the delete flag inside the record in the database file. 
    ''' In dBASE, a Delete flag is a character at the beginning of each data record. An asterisk (*) indicates that the record is marked for deletion; 
    ''' a space indicates that it is active.</para>
    ''' see: http://www.independent-software.com/dbase-dbf-dbt-file-format.html
    ''' </summary>
    ''' <remarks></remarks>
    Protected _IsDeleted As Boolean = False

    ''' <summary>
    ''' <c>True</c> if the record needs to be flushed to the database file.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Dirty As Boolean = False

#End Region

    ''' <summary>
    ''' Returns the FieldSet that was used to create this record.
    ''' <para>This is a reference of the FieldSet in the table and should not be modified.</para>
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property FieldSet As FieldSet
        Get
            Return Me._FieldSet
        End Get
    End Property

    ''' <summary>
    ''' Returns <c>True</c> if this Record has been changed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Dirty As Boolean
        Get
            Return Me._Dirty
        End Get
        Set(ByVal value As Boolean)
            If value = Me._Dirty Then Exit Property
            Me._Dirty = value
            If Me._Dirty Then
                If Me._FieldSet.FlushImmediatly Then
                    Me.Flush()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indexed property. Gets or sets the value of a Field with the given index.
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' The value to be stored in this field must be consistend with its datatype.
    ''' </remarks>
    Default Public MustOverride Property Value(ByVal index As Integer) As Object

    ''' <summary>
    ''' Indexed property. Gets or sets the value of a Field with the given name.
    ''' <para>Note that this method will take a little longer then the method that uses the index of the field.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to set or return.</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' The value to be stored in this field must be consistend with its datatype.
    ''' </remarks>
    Default Public MustOverride Property Value(ByVal Name As String) As Object


    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    ''' <remarks>
    ''' <para>Use this method to get a value of a type for which no specific <c>ValueExt</c> function exists <seealso cref="ValueExt(Integer, Long)">ValueExt Function</seealso>!</para>
    ''' </remarks>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As String) As String
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            Return CStr(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As DateTime) As DateTime
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If TypeOf Test Is String Then Return [Default]
            Return DirectCast(Test, DateTime)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As Int64) As Int64
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CLng(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As UInt32) As UInt32
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CUInt(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As Int32) As Int32
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CInt(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As Double) As Double
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CDbl(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As Boolean) As Boolean
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            Return CBool(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given index or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="index">The index of this Field in the Record to set or return. The first Field has index zero.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal index As Integer, ByVal [Default] As CheckState) As CheckState
        Try
            Dim Test As Object = Me.Value(index)
            If Test Is Nothing Then Return [Default]
            If CBool(Test) Then Return CheckState.Checked Else Return CheckState.UnChecked
        Catch e As Exception
            Return [Default]
        End Try
    End Function


    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    ''' <remarks>
    ''' <para>Use this method to get a value of a type for which no specific <c>ValueExt</c> function exists <seealso cref="ValueExt(Integer, Long)">ValueExt Function</seealso>!</para>
    ''' </remarks>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As String) As String
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            Return CStr(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As DateTime) As DateTime
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If TypeOf Test Is String Then Return [Default]
            Return DirectCast(Test, DateTime)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As Int64) As Int64
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CLng(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As UInt32) As UInt32
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CUInt(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As Int32) As Int32
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CInt(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As Double) As Double
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If Not IsNumeric(Test) Then Return [Default]
            Return CDbl(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As Boolean) As Boolean
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            Return CBool(Test)
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' <para>Returns the value of the Field with the given name or the given Default value if the Field is empty.</para>
    ''' </summary>
    ''' <param name="Name">The name of this Field in the Record to return.</param>
    ''' <param name="Default">The Default value to return if the value of the Field is <c>Nothing</c> or <c>DBNull.Value</c>.</param>
    Public Overridable Function ValueExt(ByVal Name As String, ByVal [Default] As CheckState) As CheckState
        Try
            Dim Test As Object = Me.Value(Name)
            If Test Is Nothing Then Return [Default]
            If CBool(Test) Then Return CheckState.Checked Else Return CheckState.UnChecked
        Catch e As Exception
            Return [Default]
        End Try
    End Function

    ''' <summary>
    ''' The current position of the record in the datafile of its table.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property Position As Long
        Get
            Return Me._Position
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets whether this record is flagged for deletion in the datafile.
    ''' </summary>
    ''' <value><c>True</c> if the record is marked for deletion, <c>False</c> otherwise.</value>
    ''' <returns></returns>
    ''' <remarks>
    ''' <para>Use table.Pack to permanently remove the records that are flagged for deletion from the datatable.</para>
    ''' <note>
    ''' If FieldSet.FlushImmediatly = True, this Record will be flushed immediatly. Otherwise you need to call the flush method of this Record or the table.Flush.
    ''' </note>
    ''' </remarks>
    Public Overridable Property IsDeleted As Boolean
        Get
            Return Me._IsDeleted
        End Get
        Set(value As Boolean)
            If Me._IsDeleted = value Then Exit Property
            Me._IsDeleted = value
            Me._FieldSet.Table.SyncDeletedFlag(Me)
            Me._Dirty = True
            If Me._FieldSet.FlushImmediatly Then
                Me.Flush()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flushes the changes in this record to the datafile of its table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Flush()
        If Me._Dirty Then
            Dim Table As Table = Me._FieldSet.Table
            Dim _Position As Long = Me._Position
            Table(_Position) = Me
            Me._Dirty = False
        End If
    End Sub

End Class


''' <summary>
''' Generic Exception thrown when an error occurs in the DataBase classes.
''' </summary>
''' <remarks></remarks>
Public Class DataBaseException
    Inherits System.ApplicationException

    ''' <summary>
    ''' Contains the different types of DataBaseExceptions that can be thrown.
    ''' </summary>
    ''' <remarks></remarks>
    Enum ExceptionType
        DataBaseName_IsEmpty
        DataBaseName_IsNotValid
        TableName_IsEmpty
        TableName_IsToLong
        TableName_NotValid
        Table_AlreadyExists
        Table_NotFound
        Table_Locked
        Field_NoFieldSet
        FieldIndex_NotInitialized
        FieldIndex_OutOfBounds
        FieldName_IsEmpty
        FieldName_IsToLong
        FieldName_NotValid
        Record_Locked
        Record_ValueToLong
        Record_ValueNotValid
        Record_NotValid
        Record_IsEmpty
        MasterField_NotFound
        IOException
        Record_IntegrityNotValid
        Not_Supported
    End Enum

#Region "Private vars"

    ''' <summary>
    ''' The object that called the function that threw this exception.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Creator As Object

    ''' <summary>
    ''' A descriptive string of why this exception was thrown.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Cause As String

    ''' <summary>
    ''' The type of the error that is reported by this exception.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Error As ExceptionType

    ''' <summary>
    ''' The function that was called when this error occurred.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _Function As String

#End Region


    ''' <summary>
    ''' Creates a new DataBaseException without initializing the _Creator, _Cause, _Error,_Function private variables etc.
    ''' </summary>
    ''' <param name="Message">The message that describes the error.</param>
    Protected Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    ''' <summary>
    ''' Creates a new DataBaseException without initializing the _Creator, _Cause, _Error etc.
    ''' </summary>
    ''' <param name="Message">The message that describes the error.</param>
    ''' <param name="inner">The inner exception.</param>
    Protected Sub New(ByVal Message As String, ByVal inner As Exception)
        MyBase.New(Message, inner)
    End Sub

    ''' <summary>
    ''' Creates a new DataBaseException without initializing the _Function private variable.
    ''' </summary>
    ''' <param name="Message">The message that describes the error.</param>
    Public Sub New(ByVal Message As String, ByVal Type As ExceptionType, ByVal Creator As Object, ByVal Cause As String, ByVal FunctionName As String)
        MyBase.New(Message)
        Me._Creator = Creator
        Me._Cause = Cause
        Me._Error = Type
    End Sub

    ''' <summary>
    ''' Creates a new DataBaseException.
    ''' </summary>
    ''' <param name="Message">The message that describes the error.</param>
    ''' <param name="inner">The inner exception.</param>
    Public Sub New(ByVal Message As String, ByVal Type As ExceptionType, ByVal Creator As Object, ByVal Cause As String, ByVal FunctionName As String, inner As Exception)
        MyBase.New(Message, inner)
        Me._Creator = Creator
        Me._Cause = Cause
        Me._Error = Type
    End Sub

    ''' <summary>
    ''' The type of the error that is reported by this exception.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [Error] As ExceptionType
        Get
            Return Me._Error
        End Get
    End Property

    ''' <summary>
    ''' The object that called the function that threw this exception.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Creator As Object
        Get
            Return Me._Creator
        End Get
    End Property

    ''' <summary>
    ''' A descriptive string of why this exception was thrown.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Cause As String
        Get
            Return Me._Cause
        End Get
    End Property

    ''' <summary>
    ''' The function that was called when this error occurred.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property [Function] As String
        Get
            Return Me._Function
        End Get
    End Property


End Class
End Namespace
