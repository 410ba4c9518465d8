' Holds the ordered list of Field definitions for one Table and controls how that list may change.
' Add, Insert, both Item setters, Remove, RemoveAt and Clear each check Table.CanChangeStructure,
' raise BeforeChangeStructure with event args a handler can mark Handled to cancel, apply the
' change, then raise AfterChangedStructure; Add and Insert also require Table.ValidateField.
' AddRAW and AddRAWRange skip those checks and events. The set also owns a text encoding, whose
' CodePage setter attaches a decoder fallback that re-decodes unreadable bytes with a second,
' fixed encoding.
Option Strict On
Option Explicit On
Option Infer Off

Namespace RenraRia.DataBase
  <System.Diagnostics.DebuggerDisplay("FieldSet({_Table.Name}): Count = {_Fields.Count}")>
  Public Class FieldSet : Implements IList(Of Field)
  #Region "Private_classes"
    ''' <summary>
    ''' Hands out the same MyDecoderFallBackBuffer on every CreateFallbackBuffer call, so all
    ''' decoding through one FieldSet's encoding shares that buffer's state.
    ''' </summary>
    Class MyDecoderFallBack : Inherits System.Text.DecoderFallback
    #Region "Private_classes"
    
    #End Region

    #Region "Members"
      Protected _FallBackBuffer As New MyDecoderFallBackBuffer
    #End Region

    #Region "Constructors"
      
    #End Region

    #Region "Methods"
      Public Overrides Function CreateFallbackBuffer() As System.Text.DecoderFallbackBuffer
        Return _FallBackBuffer
      End Function

    #End Region

    #Region "Properties"
      
    #End Region

    #Region "Shared_properties"
      
    #End Region

    #Region "Shared_methods"
      
    #End Region

      ''' <summary>
      ''' Reports the length of the last replacement string held by the shared buffer, which is zero
      ''' before any fallback has happened.
      ''' </summary>
      Public Overrides ReadOnly Property MaxCharCount As Integer
        Get
          Return _FallBackBuffer.Remaining
        End Get
      End Property
    End Class

    ''' <summary>
    ''' Turns each run of bytes the main encoding cannot read into text from the second encoding,
    ''' then feeds that text back to the decoder one char at a time.
    ''' </summary>
    Class MyDecoderFallBackBuffer : Inherits System.Text.DecoderFallbackBuffer
    #Region "Private_classes"
    
    #End Region

    #Region "Members"
      Private _Result As String = ""
      Private _Index As Integer = 0
      ''' <summary>
      ''' Second encoding, fetched by code page number 28591, used only to turn bytes the main
      ''' encoding cannot decode into characters.
      ''' </summary>
      Private _8559 As System.Text.Encoding = Text.Encoding.GetEncoding(28591)
    #End Region

    #Region "Constructors"
      
    #End Region

    #Region "Methods"
      ''' <summary>
      ''' Decodes the whole run of unknown bytes with _8559 and rewinds the read position; returning
      ''' True tells the decoder that replacement characters are ready. The index argument is not
      ''' used.
      ''' </summary>
      Public Overrides Function Fallback(ByVal bytesUnknown() As Byte, ByVal index As Integer) As Boolean
        _Index = 0
        _Result = _8559.GetString(bytesUnknown)
        Return True
      End Function

      ''' <summary>
      ''' Hands out the stored replacement one char per call; the Finally advances _Index after the
      ''' return value is taken, so for a result "ab" the calls give 'a', then 'b', then Chr(0),
      ''' which signals the end.
      ''' </summary>
      Public Overrides Function GetNextChar() As Char
        If _Index < _Result.Length Then
          Try
            Return _Result(_Index)
          Finally
            _Index += 1
          End Try
        End If
        Return Chr(0)
      End Function

      ''' <summary>
      ''' Stepping back is not supported, so the decoder is always told that no previous char is
      ''' available.
      ''' </summary>
      Public Overrides Function MovePrevious() As Boolean
        Return False
      End Function

    #End Region

    #Region "Properties"

      ''' <summary>
      ''' The number of chars remaining in this fallback buffer.
      ''' </summary>
      ''' <value>number of chars remaining.</value>
      ''' <remarks>
      ''' </remarks>
      Public Overrides ReadOnly Property Remaining As Integer
        Get
          Return _Result.Length
        End Get
      End Property

    #End Region

    #Region "Shared_properties"
      
    #End Region

    #Region "Shared_methods"
      
    #End Region
    End Class
  #End Region

  #Region "Delegates"
    
  #End Region

  #Region "Events"
    ''' <summary>
    ''' Happens before the FieldSet structure change has been carried out.
    ''' </summary>
    ''' <param name="e">Details of the pending change</param>
    ''' <remarks>Marked Handled=True will prevent the change</remarks>
    Public Event BeforeChangeStructure(ByVal e As FieldSetEventArgs)
    ''' <summary>
    ''' Happens after the FieldSet structure change has been carried out.
    ''' </summary>
    ''' <param name="e">Details of the pending change</param>
    ''' <remarks>Marked Handled=True will have no effect</remarks>
    Public Event AfterChangedStructure(ByVal e As FieldSetEventArgs)
    ''' <summary>
    ''' This event occurs when the fieldset TextEncoding CodePage is successfully changed
    ''' </summary>
    ''' <remarks></remarks>
    Public Event CodePageChanged(ByVal e As FieldSetEventArgs, ByVal PreviousCodePage As Integer)
  #End Region

  #Region "Members"
    Protected _Table As Table
    Protected _Fields As New List(Of Field)
    ''' <summary>
    ''' Starts as the platform default encoding, which carries none of the custom fallback until
    ''' CodePage is assigned a different value.
    ''' </summary>
    Protected _TextEncoding As System.Text.Encoding = Text.Encoding.Default
    ''' <summary>
    ''' Only stored here and carried over by both Clone methods.
    ''' </summary>
    Protected _FlushImmediatly As Boolean = True
  #End Region

  #Region "Constructors"
    ''' <summary>
    ''' Used only by Clone(), which fills _Table itself.
    ''' </summary>
    Private Sub New()
      ' ReSharper disable once TooWideVisibility
    End Sub
    
    Public Sub New(ByVal Table As Table)
      _Table = Table
    End Sub
  #End Region

  #Region "Methods"
    ''' <summary>
    ''' Swaps the encoding as given and ignores Nothing; unlike the CodePage setter it neither
    ''' attaches _DecoderFallBack nor raises CodePageChanged.
    ''' </summary>
    Public Sub SetTextEncoding(ByVal Encoding As System.Text.Encoding)
      If Encoding Is Nothing Then Exit Sub
      _TextEncoding = Encoding
    End Sub
  #End Region

  #Region "Properties"
    Public Property CodePage() As Integer
      Get
        Return _TextEncoding.CodePage
      End Get
      Set(ByVal value As Integer)
        ' Assigning the current code page again does nothing and raises no event.
        If value <> _TextEncoding.CodePage Then
          Dim previousCodePage As Integer
          Try
            previousCodePage = _TextEncoding.CodePage
            ' Unencodable chars get the default replacement, and undecodable bytes go to
            ' _DecoderFallBack. If GetEncoding throws, for example for an unknown code page, the
            ' catch below swallows it, so the old encoding stays and CodePageChanged is not
            ' raised.
            _TextEncoding = System.Text.Encoding.GetEncoding(value, New System.Text.EncoderReplacementFallback(), _DecoderFallBack)
            RaiseEvent CodePageChanged(New FieldSetEventArgs(Me), previousCodePage)
          Catch ex As Exception
            ' ReSharper disable once EmptyGeneralCatchClause
          End Try
        End If
      End Set
    End Property
    Public ReadOnly Property TextEncoding() As System.Text.Encoding
      Get
        Return _TextEncoding
      End Get
    End Property

    Public ReadOnly Property Table() As Table
      Get
        Return _Table
      End Get
    End Property
    Public Property FlushImmediatly() As Boolean
      Get
        Return _FlushImmediatly
      End Get
      Set(ByVal Value As Boolean)
        _FlushImmediatly = Value
      End Set
    End Property
  #End Region

  #Region "Shared_properties"
    
  #End Region

  #Region "Shared_methods"
    
  #End Region

    ''' <summary>
    ''' The getter is a plain list read and throws for an out-of-range index; the setter does
    ''' nothing while the table's structure is locked.
    ''' </summary>
    Default Public Property Item(index As Integer) As Field Implements IList(Of Field).Item
      Get
        Return _Fields(index)
      End Get
      Set(ByVal Value As Field)
        If _Table.CanChangeStructure Then
          ' Stores a clone bound to this set rather than Value itself; the event args carry that
          ' clone and the target index, so handlers see exactly what will be stored.
          Dim newField As Field = CType(Value.Clone(Me), Field), e As New FieldSetEventArgsAction(Me, newField, FieldSetEventArgsAction.eAction.Change, index)
          RaiseEvent BeforeChangeStructure(e)
          If Not e.Handled Then
            _Fields(index) = newField
            RaiseEvent AfterChangedStructure(e)
          End If
        End If
      End Set
    End Property
    ''' <summary>
    ''' Looks a field up by name ignoring case; an empty or unknown name gives Nothing. When two
    ''' fields differ only in case, FindIndex returns the first.
    ''' </summary>
    Default Public Overridable Property Item(name As String) As Field
      Get
        If String.IsNullOrEmpty(name) Then Return Nothing
        Dim i As Integer = _Fields.FindIndex(Function(x) name.Equals(x.Name, StringComparison.OrdinalIgnoreCase))
        If i = -1 Then Return Nothing
        Return _Fields(i)
      End Get
      Set(ByVal Value As Field)
        ' Only replaces an existing field with a matching name; a name that is not found adds
        ' nothing.
        If _Table.CanChangeStructure Then
          If String.IsNullOrEmpty(name) Then Exit Property
          Dim i As Integer = _Fields.FindIndex(Function(x) name.Equals(x.Name, StringComparison.OrdinalIgnoreCase))
          If i <> -1 Then
            Dim newField As Field = CType(Value.Clone(Me), Field), e As New FieldSetEventArgsAction(Me, newField, FieldSetEventArgsAction.eAction.Change, i)
            RaiseEvent BeforeChangeStructure(e)
            If Not e.Handled Then
              _Fields(i) = newField
              RaiseEvent AfterChangedStructure(e)
            End If
          End If
        End If
      End Set
    End Property
    ''' <summary>
    ''' Case-insensitive and returns -1 for empty or unknown names; the Field overload below instead
    ''' compares the instance through List.IndexOf.
    ''' </summary>
    Public Overridable Function IndexOf(name As String) As Integer
      If String.IsNullOrEmpty(name) Then Return -1
      Return _Fields.FindIndex(Function(x) name.Equals(x.Name, StringComparison.OrdinalIgnoreCase))
    End Function
    Public Function IndexOf(field As Field) As Integer Implements IList(Of Field).IndexOf
      Return _Fields.IndexOf(field)
    End Function
    Public ReadOnly Property Count() As Integer Implements ICollection(Of Field).Count
      Get
        Return _Fields.Count
      End Get
    End Property
    ''' <summary>
    ''' Nothing is added when the structure is locked, ValidateField rejects the item, or a handler
    ''' sets Handled; the caller's item is never stored, only its clone.
    ''' </summary>
    Public Sub Add(item As Field) Implements ICollection(Of Field).Add
      If _Table.CanChangeStructure Then
        If _Table.ValidateField(item) Then
          Dim newField As Field = CType(item.Clone(Me), Field), e As New FieldSetEventArgsAction(Me, newField, FieldSetEventArgsAction.eAction.Add)
          RaiseEvent BeforeChangeStructure(e)
          If Not e.Handled Then
            _Fields.Add(newField)
            RaiseEvent AfterChangedStructure(e)
          End If
        End If
      End If
    End Sub
    ''' <summary>
    ''' Bypasses CanChangeStructure, validation and events. An item already owned by this set is
    ''' stored as is, so adding it twice puts the same instance in two slots; items from elsewhere
    ''' are cloned into this set.
    ''' </summary>
    Public Sub AddRAW(item As Field)
      If item.FieldSet IsNot Me Then
        Dim clone As Field = item.Clone(Me)
        _Fields.Add(clone)
      Else
        _Fields.Add(item)
      End If
    End Sub
    ''' <summary>
    ''' Bulk form of AddRAW; with TakeClone False, items from another set are stored as is and keep
    ''' pointing at that set through FieldSet. A Nothing collection adds nothing.
    ''' </summary>
    Public Sub AddRAWRange(collection As IEnumerable(Of Field), Optional TakeClone As Boolean = True)
      If collection Is Nothing Then Exit Sub
      For Each item As Field In collection
        If item.FieldSet IsNot Me Then
          If TakeClone Then
            _Fields.Add(item.Clone(Me))
          Else
            _Fields.Add(item)
          End If
        Else
          _Fields.Add(item)
        End If
      Next
    End Sub
    Public Sub Insert(index As Integer, item As Field) Implements IList(Of Field).Insert
      If _Table.CanChangeStructure Then
        If _Table.ValidateField(item) Then
          ' The index goes straight to List.Insert, so a value below 0 or above Count throws after
          ' BeforeChangeStructure has already been raised.
          Dim newField As Field = CType(item.Clone(Me), Field), e As New FieldSetEventArgsAction(Me, newField, FieldSetEventArgsAction.eAction.Insert, index)
          RaiseEvent BeforeChangeStructure(e)
          If Not e.Handled Then
            _Fields.Insert(index, newField)
            RaiseEvent AfterChangedStructure(e)
          End If
        End If
      End If
    End Sub
    Public Function Remove(item As Field) As Boolean Implements ICollection(Of Field).Remove
      If _Table.CanChangeStructure Then
        ' No index is passed, so e.Index is looked up on demand: BeforeChangeStructure handlers
        ' get the field's current position, while AfterChangedStructure handlers get -1 once it
        ' has been removed.
        Dim e As New FieldSetEventArgsAction(Me, item, FieldSetEventArgsAction.eAction.Remove)
        RaiseEvent BeforeChangeStructure(e)
        ' A veto returns False without touching the list; otherwise the result is List.Remove's,
        ' which is False when the item was not present.
        If e.Handled Then Return False
        Remove = _Fields.Remove(item)
        RaiseEvent AfterChangedStructure(e)
      Else
        Return False
      End If
    End Function
    Public Sub RemoveAt(index As Integer) Implements IList(Of Field).RemoveAt
      If _Table.CanChangeStructure Then
        ' An index outside 0 to Count-1 is silently ignored and raises no events.
        If index >= 0 AndAlso index <= _Fields.Count - 1 Then
          Dim e As New FieldSetEventArgsAction(Me, _Fields(index), FieldSetEventArgsAction.eAction.Remove, index)
          RaiseEvent BeforeChangeStructure(e)
          If Not e.Handled Then
            _Fields.RemoveAt(index)
            RaiseEvent AfterChangedStructure(e)
          End If
        End If
      End If
    End Sub
    Public Sub Clear() Implements ICollection(Of Field).Clear
      If _Table.CanChangeStructure Then
        ' Clear uses the field-less args type, so handlers tell it apart from single-field actions
        ' by the args' type.
        Dim e As New FieldSetEventArgsClear(Me)
        RaiseEvent BeforeChangeStructure(e)
        If Not e.Handled Then
          _Fields.Clear()
          RaiseEvent AfterChangedStructure(e)
        End If
      End If
    End Sub
    Public Function Contains(item As Field) As Boolean Implements ICollection(Of Field).Contains
      Return _Fields.Contains(item)
    End Function
    Public Function Contains(ByVal Name As String, ByVal comparison As StringComparison) As Boolean
      If String.IsNullOrEmpty(Name) Then Return False
      Return _Fields.FindIndex(Function(x) Name.Equals(x.Name, comparison)) > -1
    End Function
    Public Sub CopyTo(array() As Field, arrayIndex As Integer) Implements ICollection(Of Field).CopyTo
      ' A negative arrayIndex is clamped to 0 instead of throwing.
      _Fields.CopyTo(array, Math.Max(arrayIndex, 0))
    End Sub
    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of Field).IsReadOnly
      Get
        Return Not _Table.CanChangeStructure
      End Get
    End Property
    ''' <summary>
    ''' Both enumerators come straight from the inner list, so changing the set while iterating
    ''' makes the enumerator throw.
    ''' </summary>
    Public Function GetEnumeratorOfField() As System.Collections.Generic.IEnumerator(Of Field) Implements IEnumerable(Of Field).GetEnumerator
      Return _Fields.GetEnumerator
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return _Fields.GetEnumerator
    End Function

    Public Function Fields() As Field()
      ' Returns a new array, so changes to the array do not change the set.
      Return _Fields.ToArray
    End Function
    Public Function FieldNames() As String()
      ' For an empty set this declares O(-1), which is a zero-length array.
      Dim O(_Fields.Count - 1) As String
      For i As Integer = 0 To _Fields.Count - 1
        O(i) = _Fields(i).Name
      Next
      Return O
    End Function
    ''' <summary>
    ''' Copies the table reference, encoding and flush flag, and clones every field with the
    ''' parameterless Field.Clone, so which FieldSet those clones point to is up to the Field
    ''' subclass.
    ''' </summary>
    Public Function Clone() As FieldSet
      Dim F As New FieldSet
      F._Table = _Table
      F._TextEncoding = _TextEncoding
      F._FlushImmediatly = _FlushImmediatly
      For i As Integer = 0 To _Fields.Count - 1
        F._Fields.Add(_Fields(i).Clone)
      Next
      Return F
    End Function
    ''' <summary>
    ''' Same copy as Clone(), but the new set belongs to the given Table.
    ''' </summary>
    Public Function Clone(ByVal Table As Table) As FieldSet
      Dim Fs As New FieldSet(Table)
      Fs._TextEncoding = _TextEncoding
      Fs._FlushImmediatly = _FlushImmediatly
      For i As Integer = 0 To _Fields.Count - 1
        Fs._Fields.Add(_Fields(i).Clone)
      Next
      Return Fs
    End Function

  #Region "Events"
    ''' <summary>
    ''' Base args for every structure event; Handled is the veto flag read after
    ''' BeforeChangeStructure.
    ''' </summary>
    Public Class FieldSetEventArgs : Inherits EventArgs
    #Region "Fields"
      Protected _Handled As Boolean = False
      ' ReSharper disable once TooWideVisibility ReSharper nags as private
      Protected _FieldSet As FieldSet
    #End Region

    #Region "Constructor and destructor"
      Public Sub New(ByVal FieldSet As FieldSet)
        _FieldSet = FieldSet
      End Sub

    #End Region

    #Region "Property Methods"
      Public ReadOnly Property FieldSet() As FieldSet
        Get
          Return _FieldSet
        End Get
      End Property
      Public Property Handled() As Boolean
        Get
          Return _Handled
        End Get
        Set(ByVal Value As Boolean)
          ' Handled can only be switched on: assigning False is ignored, so once one handler
          ' vetoes a change, no later handler can undo it.
          If Value Then _Handled = Value
        End Set
      End Property
    #End Region
    End Class
    ''' <summary>
    ''' Fired when a Clear() occurs
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FieldSetEventArgsClear : Inherits FieldSetEventArgs
    #Region "Fields"
    
    #End Region

    #Region "Constructor and destructor"
      Public Sub New(ByVal FieldSet As FieldSet)
        MyBase.New(FieldSet)
      End Sub
    #End Region
    End Class
    ''' <summary>
    ''' Fired when an Add/Insert/Change/Remove occurs
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FieldSetEventArgsAction : Inherits FieldSetEventArgs
      Public Enum eAction
        Add
        Insert
        Remove
        Change
      End Enum

    #Region "Fields"
      Protected _Field As Field
      Protected _Action As eAction
      Protected _Index As Integer
    #End Region

    #Region "Constructor and destructor"
      ''' <summary>
      ''' Index defaults to -1, meaning it is worked out from the field when read.
      ''' </summary>
      Public Sub New(ByVal FieldSet As FieldSet, ByVal Field As Field, ByVal Action As eAction, Optional Index As Integer = -1)
        MyBase.New(FieldSet)
        _Field = Field
        _Action = Action
        _Index = Index
      End Sub

    #End Region

    #Region "Property Methods"
      Public ReadOnly Property Field() As Field
        Get
          Return _Field
        End Get
      End Property
      Public ReadOnly Property Action() As eAction
        Get
          Return _Action
        End Get
      End Property
      Public ReadOnly Property Index() As Integer
        Get
          ' For Add events, which pass no index, this gives -1 during BeforeChangeStructure
          ' because the clone is not in the list yet, and its position during
          ' AfterChangedStructure.
          If _Index = -1 Then Return _FieldSet.IndexOf(_Field)
          Return _Index
        End Get
      End Property
    #End Region
    End Class
  #End Region

    ''' <summary>
    ''' The DecoderFallBack used by the fieldset text encoding
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents _DecoderFallBack As New MyDecoderFallBack
  End Class

  ''' <summary>
  ''' Abstract definition of one column: subclasses supply cloning, reading and writing a value
  ''' against a byte array, and the lengths; the base keeps the name, the owning set and the index
  ''' derived from that set.
  ''' </summary>
  Public MustInherit Class Field
  #Region "Members"
    Protected _FieldSet As FieldSet
    Protected _Name As String
    Protected _Length As Integer
  #End Region

  #Region "Constructors"
    Protected Sub New()
      ' ReSharper disable once TooWideVisibility
      _Name = ""
    End Sub
    Protected Sub New(name As String)
      _Name = name
    End Sub
    ''' <summary>
    ''' Leaves _Name as Nothing, unlike the parameterless constructor, which sets an empty string.
    ''' </summary>
    Protected Sub New(ByVal fieldSet As FieldSet)
      _FieldSet = fieldSet
    End Sub
  #End Region

  #Region "Methods"
    Public MustOverride Function Clone() As Field
    Public MustOverride Function Clone(ByVal FieldSet As FieldSet) As Field
    Public MustOverride Function Read(ByVal b() As Byte) As Object
    Public MustOverride Function Write(ByVal b() As Byte, ByVal Value As Object) As Boolean
    Public MustOverride Function ValueType() As Type
    Public MustOverride Function TypeOfValue() As String
    Public MustOverride Function TypeDescription() As String
    Public MustOverride Function Self() As Field
  #End Region

  #Region "Properties"
    Public MustOverride ReadOnly Property DataLength() As Integer
    Public MustOverride ReadOnly Property BinaryLength() As Integer
    Public Overridable Property Name() As String
      Get
        Return _Name
      End Get
      Set(ByVal Name As String)
        _Name = Name
      End Set
    End Property
    Public Overridable ReadOnly Property FieldSet() As FieldSet
      Get
        Return _FieldSet
      End Get
    End Property
    ''' <summary>
    ''' -1 when the field has no owning set or that set does not hold this exact instance.
    ''' </summary>
    Public Overridable ReadOnly Property Index As Integer
      Get
        If _FieldSet Is Nothing Then Return -1
        Return _FieldSet.IndexOf(Me)
      End Get
    End Property
  #End Region

  #Region "Shared_properties"
    
  #End Region

  #Region "Shared_methods"
    
  #End Region
  End Class
End Namespace
