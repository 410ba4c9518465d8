Namespace RenraRia.Picture.MetaData.JUMBF

  ''' <summary>
  ''' Represents a JUMBF superbox (jumb). Used to store one or more child boxes.
  ''' </summary>
  ''' 
  Public Class JUMBFSuperBox : Inherits JUMBFBox : Implements IEnumerable(Of JUMBFBox), IList(Of JUMBFBox)

    ''' <summary>
    ''' Create new <see cref="JUMBFSuperBox"/> instance.
    ''' </summary>
    Public Sub New()

      ' Create a new Superbox.
      _TBox = "jumb"

    End Sub

    ''' <summary>
    ''' Represents the different types of child box which may be contained within a <see cref="JUMBFSuperBox"/>.
    ''' </summary>
    ''' <remarks>
    ''' This enumeration has a <see cref="FlagsAttribute"/> that allows a bitwise combination of its member values.
    ''' </remarks>
    <Flags()>
    Public Enum ContentType
      ''' <summary>
      ''' Empty box
      ''' </summary>
      Empty = &H0

      ''' <summary>
      ''' Contains a child <see cref="JUMBFSuperBox"/>
      ''' </summary>
      JUMBFSuperBox = &H1

      ''' <summary>
      ''' Contains a <see cref="JUMBFDescriptionBox"/>
      ''' </summary>
      JUMBFDescriptionBox = &H2

      ''' <summary>
      ''' Contains a <see cref="JUMBFContentBox"/>
      ''' </summary>
      JUMBFContentBox = &H4

      ''' <summary>
      ''' Contains a <see cref="JUMBFContentBoxXML"/>
      ''' </summary>
      JUMBFContentXMLBox = &H8

      ''' <summary>
      ''' Contains a <see cref="JUMBFContentBoxJSON"/>
      ''' </summary>
      JUMBFContentJSONBox = &H10

      ''' <summary>
      ''' Unknown child box
      ''' </summary>
      Unknown = &H80000000
    End Enum

    ''' <summary>
    ''' Create new <see cref="JUMBFSuperBox"/> instance.
    ''' </summary>
    ''' <param name="Data">Memory containing an jumb at byte 'Offset'.</param>
    ''' <param name="Offset">Offset into 'Data' at which the box data is located. This is updated to after the end of the box.</param>
    Public Sub New(ByVal Data As Binary, ByRef Offset As Integer)
      Dim s As Integer

      ' Remember the offset in case an exception occurs.
      s = Offset

      ' Offset will have already been updated to the start of the box contents.
      ' Read the length of this box.
      _LBox = Data.getInteger(Offset)
      Offset += 4

      ' Read the type of this box.
      _TBox = Data.getString(Offset, 4)
      Offset += 4

      Try
        Dim le, o, p As Integer
        Dim c As JUMBFBox
        Dim b As String

        ' Calculate where this box ends.
        le = _LBox + s

        ' Loop reading child boxes until the end is reached.
        While Offset < le
          p = Offset
          o = Data.getInteger(Offset)
          b = Data.getString(Offset + 4, 4)
          Select Case b
            Case "jumd"
              c = New JUMBFDescriptionBox()
            Case "xml "
              c = New JUMBFContentBoxXML()
            Case "json"
              c = New JUMBFContentBoxJSON()
            Case "jumb"
              c = New JUMBFSuperBox(Data, Offset)
              _Childs.Add(c)
              ' A child box that does not move past its own start ends the scan.
              If Offset <= p Then Exit While
              Continue While
            Case Else
              c = New JUMBFContentBox()
          End Select
          c.Read(Data, Offset)
          _Childs.Add(c)
          If Offset <= p Then Exit While
        End While
      Catch ex As Exception
        System.Diagnostics.Debugger.Break()
      Finally
        ' Set pointer to after the end of this JUMBFSuperBox.
        Offset = s + _LBox
      End Try

    End Sub

#Region "Public Properties"

    Private _Childs As New List(Of JUMBFBox)
    ''' <summary>
    ''' Return array of all child boxes.
    ''' </summary>
    Public ReadOnly Property Boxes As JUMBFBox()
      Get
        Return _Childs.ToArray
      End Get
    End Property

    ''' <summary>
    ''' Get or set a single child box.
    ''' </summary>
    ''' <param name="index">The index of the child box to set.</param>
    Public Property Item(index As Integer) As JUMBFBox Implements IList(Of JUMBFBox).Item
      Get
        If index < 0 Then Return Nothing
        If index < _Childs.Count Then Return _Childs(index) Else Return Nothing
      End Get
      Set(value As JUMBFBox)
        If index < 0 Then Exit Property
        If index < _Childs.Count Then _Childs(index) = value
      End Set
    End Property

    ''' <summary>
    ''' Get a child box of specified type.
    ''' </summary>
    ''' <param name="type">The four character type of box to locate.</param>
    ''' <param name="recursive">Should we also recursively look through child jumb's?</param>
    ''' <returns>JUMBFBox or Nothing is not found.</returns>
    Public ReadOnly Property Box(ByVal type As String,
                                 Optional ByVal recursive As Boolean = False) As JUMBFBox
      Get
        Dim l As New List(Of JUMBFBox)
        Dim s As JUMBFBox

        ' Find first child with specified type.
        For Each b In _Childs
          If String.Equals(b.TBox, type) Then Return b
          If String.Equals(b.TBox, "jumb") AndAlso recursive = True Then
            l.Add(b)
          End If
        Next

        ' Do we need to check inside any child superboxes?
        If recursive = False Then Return Nothing

        ' Do a breadth first scan of any child superboxes.
        For Each sb In l
          s = CType(sb, JUMBFSuperBox).Box(type)
          If s IsNot Nothing Then Exit For
        Next
        If s Is Nothing Then Return Nothing

        Return s
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets the first <see cref="JUMBFDescriptionBox"/> if it exists, nothing otherwise.
    ''' </summary>
    Public Property JUMBFDescriptionBox As JUMBFDescriptionBox
      Get

        If _Childs.Count > 0 Then
          Dim b As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
          If b IsNot Nothing Then Return _Childs(0)
        End If
        Return Nothing

      End Get
      Set(value As JUMBFDescriptionBox)
        If value Is Nothing Then
          For index = _Childs.Count - 1 To 0 Step -1
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(index), JUMBFDescriptionBox)
            If dbox IsNot Nothing Then
              _Childs.RemoveAt(index)
            End If
          Next
          Return
        End If
        Select Case _Childs.Count
          Case 0
            _Childs.Add(value)
          Case 1
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
            If dbox IsNot Nothing Then
              _Childs(0) = value
            Else
              _Childs.Insert(0, value)
            End If
          Case Else
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
            If dbox Is Nothing Then
              _Childs.Insert(0, value)
            Else
              _Childs(0) = value
            End If
            Dim cbox As JUMBFContentBox = TryCast(_Childs(1), JUMBFContentBox)
            If cbox Is Nothing Then
              ' Keep only child SuperBoxes after the description box.
              For index = _Childs.Count - 1 To 1 Step -1
                Dim sbox As JUMBFSuperBox = TryCast(_Childs(index), JUMBFSuperBox)
                If sbox Is Nothing Then
                  _Childs.RemoveAt(index)
                End If
              Next
            Else
              If _Childs.Count > 2 Then _Childs.RemoveRange(2, _Childs.Count - 2)
            End If
        End Select

      End Set
    End Property

    ''' <summary>
    ''' Gets or sets the first <see cref="JUMBFContentBox"/> if it exists, nothing otherwise.
    ''' </summary>
    Public Property JUMBFContentBox As JUMBFContentBox
      Get
        For Each dbox In _Childs
          Dim cbox As JUMBFContentBox = TryCast(dbox, JUMBFContentBox)
          If cbox Is Nothing Then Continue For
          Return dbox
        Next
        Return Nothing
      End Get
      Set(value As JUMBFContentBox)
        If value Is Nothing Then
          For index = _Childs.Count - 1 To 0 Step -1
            Dim cbox As JUMBFContentBox = TryCast(_Childs(index), JUMBFContentBox)
            If cbox IsNot Nothing Then
              _Childs.RemoveAt(index)
            End If
          Next
          Return
        End If
        Select Case _Childs.Count
          Case 0
            _Childs.Add(value)
          Case 1
            Dim cbox As JUMBFContentBox = TryCast(_Childs(0), JUMBFContentBox)
            If cbox IsNot Nothing Then
              _Childs(0) = value
              Return
            End If
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
            If dbox IsNot Nothing Then
              _Childs.Add(value)
            Else
              _Childs(0) = value
            End If
          Case Else
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
            If dbox Is Nothing Then
              _Childs(0) = value
              _Childs.RemoveRange(1, _Childs.Count - 1)
            Else
              _Childs(1) = value
              _Childs.RemoveRange(2, _Childs.Count - 2)
            End If
        End Select
      End Set
    End Property

    ''' <summary>
    ''' Gets or sets a child <see cref="JUMBFSuperBox"/>.
    ''' Setting Nothing removes the child SuperBox(es) instead.
    ''' </summary>
    ''' <param name="index">Set or get the child box with this index. -1 is the first SuperBox (setting appends),
    ''' -2 inserts the SuperBox before the first SuperBox or after the description box.</param>
    ''' <returns>The <see cref="JUMBFSuperBox"/> or nothing if it doesn't exist.</returns>
    Public Property JUMBFSuperBox(Optional ByVal index As Integer = -1) As JUMBFSuperBox
      Get

        ' Just return the first SuperBox child.
        If index = -1 Then
          For Each dbox In _Childs
            Dim sbox As JUMBFSuperBox = TryCast(dbox, JUMBFSuperBox)
            If sbox Is Nothing Then Continue For
            Return CType(dbox, JUMBFSuperBox)
          Next
          Return Nothing
        End If
        If index < 0 Then Return Nothing
        If index >= _Childs.Count Then Return Nothing
        Dim sbox2 As JUMBFSuperBox = TryCast(_Childs(index), JUMBFSuperBox)
        If sbox2 Is Nothing Then Return Nothing
        Return CType(_Childs(index), JUMBFSuperBox)

      End Get
      Set(value As JUMBFSuperBox)

        ' Remove SuperBoxes.
        If value Is Nothing Then
          If index < -1 Then Return

          ' Remove all child SuperBoxes.
          If index = -1 Then
            For i = _Childs.Count - 1 To 0 Step -1
              Dim sbox As JUMBFSuperBox = TryCast(_Childs(i), JUMBFSuperBox)
              If sbox IsNot Nothing Then
                _Childs.RemoveAt(i)
              End If
            Next
            Return
          End If

          ' Remove the child at this index if it is a SuperBox.
          If index >= _Childs.Count Then Return
          Dim rbox As JUMBFSuperBox = TryCast(_Childs(index), JUMBFSuperBox)
          If rbox IsNot Nothing Then _Childs.RemoveAt(index)
          Return
        End If

        ' Only SuperBoxes may follow the first child.
        For i = _Childs.Count - 1 To 1 Step -1
          Dim sbox As JUMBFSuperBox = TryCast(_Childs(i), JUMBFSuperBox)
          If sbox Is Nothing Then
            _Childs.RemoveAt(i)
          End If
        Next

        ' The first child must be a SuperBox or a description box.
        If _Childs.Count > 0 Then
          Dim fbox As JUMBFSuperBox = TryCast(_Childs(0), JUMBFSuperBox)
          If fbox Is Nothing Then
            Dim dbox As JUMBFDescriptionBox = TryCast(_Childs(0), JUMBFDescriptionBox)
            If dbox Is Nothing Then _Childs.RemoveAt(0)
          End If
        End If

        If index < -2 Then Return

        ' Insert the superbox at the start of the SuperBoxes.
        If index = -2 Then
          If _Childs.Count = 0 Then
            _Childs.Add(value)
            Return
          End If
          Dim first As JUMBFSuperBox = TryCast(_Childs(0), JUMBFSuperBox)
          If first IsNot Nothing Then
            _Childs.Insert(0, value)
            Return
          End If
          Dim car As JUMBFBox = _Childs(0)
          If car Is Me.JUMBFDescriptionBox Then _Childs.Insert(1, value)
          Return
        End If

        ' Append the superbox.
        If index = -1 Then
          _Childs.Add(value)
          Return
        End If

        If index >= _Childs.Count Then Throw New System.IndexOutOfRangeException("")
        _Childs(index) = value

      End Set
    End Property

    ''' <summary>
    ''' Returns information about the child type contained within the SuperBox.
    ''' </summary>
    Public ReadOnly Property TypesOfChilds As ContentType
      Get
        Dim r As ContentType = 0
        For Each ch In _Childs
          Select Case True
            Case TypeOf ch Is JUMBFSuperBox
              r = r Or ContentType.JUMBFSuperBox
            Case TypeOf ch Is JUMBFDescriptionBox
              r = r Or ContentType.JUMBFDescriptionBox
            Case TypeOf ch Is JUMBFContentBoxXML
              r = r Or ContentType.JUMBFContentXMLBox
            Case TypeOf ch Is JUMBFContentBoxJSON
              r = r Or ContentType.JUMBFContentJSONBox
            Case TypeOf ch Is JUMBFContentBox
              r = r Or ContentType.JUMBFContentBox
            Case Else
              r = r Or ContentType.Unknown
          End Select
        Next
        Return r
      End Get
    End Property

    ''' <summary>
    ''' Returns true if this SuperBox has a valid child combination of Type, Data and/or Stream.
    ''' </summary>
    Public ReadOnly Property IsValidContainer As Boolean
      Get
        Select Case TypesOfChilds
          Case ContentType.JUMBFSuperBox
            Return True
          Case ContentType.JUMBFDescriptionBox Or ContentType.JUMBFContentBox Or ContentType.JUMBFContentJSONBox
            Return _Childs.Count = 2
          Case ContentType.JUMBFDescriptionBox Or ContentType.JUMBFContentBox Or ContentType.JUMBFContentXMLBox
            Return _Childs.Count = 2
          Case ContentType.JUMBFDescriptionBox Or ContentType.JUMBFContentBox
            Return _Childs.Count = 2
          Case Else
        End Select

        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property Length As Integer
      Get
        Dim s As Integer = 8
        If _Childs Is Nothing Then Return s
        For Each v In _Childs
          s += v.Length
        Next
        Return s
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Searches for a nested <see cref="JUMBFSuperBox"/> (and its children) with the specified GUID and returns the first occurrence within the <see cref="JUMBFSuperBox"/>.
    ''' </summary>
    ''' <param name="Type">The GUID to locate.</param>
    ''' <returns>The <see cref="JUMBFSuperBox"/> represented by GUID, or null if not found.</returns>
    Public Function FindSuperBoxByGuid(ByVal Type As Guid) As JUMBFSuperBox

      If TypesOfChilds And ContentType.JUMBFDescriptionBox Then
        If JUMBFDescriptionBox.Type = Type Then Return Me
      End If

      For Each dbox In _Childs
        Dim sbox As JUMBFSuperBox = CType(TryCast(dbox, JUMBFSuperBox), JUMBFSuperBox)
        If sbox Is Nothing Then Continue For
        Dim f As JUMBFSuperBox = sbox.FindSuperBoxByGuid(Type)
        If f IsNot Nothing Then Return f
        sbox = Nothing
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Searches for a nested <see cref="JUMBFSuperBox"/> (and its children) with the specified label and returns the first occurrence within the <see cref="JUMBFSuperBox"/>.
    ''' </summary>
    ''' <param name="Label">The Label of the data to locate.</param>
    ''' <returns>The <see cref="JUMBFSuperBox"/> with the label specified, or null if not found.</returns>
    Public Function FindSuperBoxByLabel(ByVal Label As String) As JUMBFSuperBox

      If String.IsNullOrEmpty(Label) Then Return Nothing

      If TypesOfChilds And ContentType.JUMBFDescriptionBox Then
        Dim Desc As JUMBFDescriptionBox = JUMBFDescriptionBox
        If Desc.Toggles And eToggles.Label Then
          If Label.Equals(Desc.Label, StringComparison.OrdinalIgnoreCase) = True Then Return Me
        End If
      End If

      For Each dbox In _Childs
        Dim sbox As JUMBFSuperBox = CType(TryCast(dbox, JUMBFSuperBox), JUMBFSuperBox)
        If sbox Is Nothing Then Continue For
        Dim f As JUMBFSuperBox = sbox.FindSuperBoxByLabel(Label)
        If f IsNot Nothing Then Return f
        sbox = Nothing
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Create a <see cref="JUMBFSuperBox"/> from the specified <see cref="JUMBFDescriptionBox"/> and <see cref="JUMBFContentBox"/>.
    ''' </summary>
    ''' <param name="Description">The <see cref="JUMBFDescriptionBox"/> to be added to the Super box.</param>
    ''' <param name="Data">The <see cref="JUMBFContentBox"/> to be added to the Super box.</param>
    Public Shared Function CreateSuperBox(ByVal Description As JUMBFDescriptionBox,
                                          ByVal Data As JUMBFContentBox) As JUMBFSuperBox

      Dim r As New JUMBFSuperBox
      r.Add(Description)
      r.Add(Data)
      Return r

    End Function

#End Region

#Region "IEnumerator Implementation"

    Public Function GetEnumerator() As IEnumerator(Of JUMBFBox) Implements IEnumerable(Of JUMBFBox).GetEnumerator

      Return _Childs.GetEnumerator

    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator

      Return _Childs.GetEnumerator

    End Function

#End Region

#Region "IList(Of JUMBFBox) Implementation"

    Public Sub Add(item As JUMBFBox) Implements ICollection(Of JUMBFBox).Add

      _Childs.Add(item)

    End Sub

    Public Sub Clear() Implements ICollection(Of JUMBFBox).Clear

      _Childs.Clear()

    End Sub

    Public Function Contains(item As JUMBFBox) As Boolean Implements ICollection(Of JUMBFBox).Contains

      Return _Childs.Contains(item)

    End Function

    Public Sub CopyTo(array() As JUMBFBox, arrayIndex As Integer) Implements ICollection(Of JUMBFBox).CopyTo

      _Childs.CopyTo(array, arrayIndex)

    End Sub

    Public ReadOnly Property Count As Integer Implements ICollection(Of JUMBFBox).Count
      Get

        Return _Childs.Count

      End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of JUMBFBox).IsReadOnly
      Get

        Return False

      End Get
    End Property

    Public Function Remove(item As JUMBFBox) As Boolean Implements ICollection(Of JUMBFBox).Remove

      Return _Childs.Remove(item)

    End Function

    Public Function IndexOf(item As JUMBFBox) As Integer Implements IList(Of JUMBFBox).IndexOf

      Return _Childs.IndexOf(item)

    End Function


    Public Sub Insert(index As Integer, item As JUMBFBox) Implements IList(Of JUMBFBox).Insert

      _Childs.Insert(index, item)

    End Sub


    Public Sub RemoveAt(index As Integer) Implements IList(Of JUMBFBox).RemoveAt

      _Childs.RemoveAt(index)

    End Sub

    Public Function toArray() As JUMBFBox()

      Return _Childs.ToArray

    End Function

#End Region

  End Class

End Namespace
