Imports System.IO

Namespace INI
    ''' <summary>
    ''' Sorts <see cref="Section">Sections</see> in Ascending or Descending direction by the Name.
    ''' </summary>
    ''' <remarks>Works case sensitive or not.</remarks>
    Public Class SectionComparer
        Implements System.Collections.Generic.IComparer(Of INI.Section)

        ''' <summary>
        ''' Provides the direction for a sorting condition.
        ''' </summary>
        Public Enum DirectionEnum
            ''' <summary>
            ''' Ascending
            ''' </summary>
            ASC = 1
            ''' <summary>
            ''' Descending
            ''' </summary>
            DSC = -1
        End Enum
        ''' <summary>
        ''' Defaults give an ascending sort that ignores case.
        ''' </summary>
        Private _Direction As DirectionEnum = DirectionEnum.ASC
        Private _IgnoreCase As Boolean = True

        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        ''' <param name="eDirection">Direction to sort</param>
        ''' <param name="IgnoreCase">Sorts case sensitive or not.</param>
        Sub New(ByVal eDirection As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
            _Direction = eDirection
            _IgnoreCase = IgnoreCase
        End Sub
        ''' <summary>
        ''' Nothing sorts before any section when ascending and after every section when descending.
        ''' For example, Compare(s, Nothing) gives 1 with ASC and -1 with DSC.
        ''' </summary>
        Public Function Compare(ByVal x As Section, ByVal y As Section) As Integer Implements IComparer(Of Section).Compare
            If x Is y Then Return 0
            If y Is Nothing Then Return (1 * _Direction)
            If x Is Nothing Then Return (-1 * _Direction)
            ' Multiplying by the enum value flips the sign for DSC, so one comparison serves both
            ' directions.
            Return String.Compare(x.Name, y.Name, _IgnoreCase) * _Direction
        End Function
    End Class

End Namespace

Namespace INI
    ''' <summary>
    ''' Sorts <see cref="Key">Keys</see> in Ascending or Descending direction by the Name.
    ''' </summary>
    ''' <remarks>Works case sensitive or not.</remarks>
    Public Class KeyNameComparer
        Implements System.Collections.Generic.IComparer(Of INI.Key)

        ''' <summary>
        ''' Provides the direction for a sorting condition.
        ''' </summary>
        Public Enum DirectionEnum
            ''' <summary>
            ''' Ascending
            ''' </summary>
            ASC = 1
            ''' <summary>
            ''' Descending
            ''' </summary>
            DSC = -1
        End Enum
        ''' <summary>
        ''' Defaults give an ascending sort by Name that ignores case.
        ''' </summary>
        Private _Direction As DirectionEnum = DirectionEnum.ASC
        Private _IgnoreCase As Boolean = True

        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        ''' <param name="eDirection">Direction to sort</param>
        ''' <param name="IgnoreCase">Sorts case sensitive or not.</param>
        Sub New(ByVal eDirection As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
            _Direction = eDirection
            _IgnoreCase = IgnoreCase
        End Sub
        ''' <summary>
        ''' Nothing ranks lowest when ascending and highest when descending, the same as in
        ''' SectionComparer.
        ''' </summary>
        Public Function Compare(ByVal x As Key, ByVal y As Key) As Integer Implements IComparer(Of Key).Compare
            If x Is y Then Return 0
            If y Is Nothing Then Return (1 * _Direction)
            If x Is Nothing Then Return (-1 * _Direction)
            Return String.Compare(x.Name, y.Name, _IgnoreCase) * _Direction
        End Function
    End Class

End Namespace

Namespace INI
    ''' <summary>
    ''' Sorts <see cref="Key">Keys</see> in Ascending or Descending direction by the Value.
    ''' </summary>
    ''' <remarks>Works case sensitive or not.</remarks>
    Public Class KeyValueComparer
        Implements System.Collections.Generic.IComparer(Of INI.Key)

        ''' <summary>
        ''' Provides the direction for a sorting condition.
        ''' </summary>
        Public Enum DirectionEnum
            ''' <summary>
            ''' Ascending
            ''' </summary>
            ASC = 1
            ''' <summary>
            ''' Descending
            ''' </summary>
            DSC = -1
        End Enum
        ''' <summary>
        ''' Defaults give an ascending sort by Value that ignores case.
        ''' </summary>
        Private _Direction As DirectionEnum = DirectionEnum.ASC
        Private _IgnoreCase As Boolean = True

        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        ''' <param name="eDirection">Direction to sort</param>
        ''' <param name="IgnoreCase">Sorts case sensitive or not.</param>
        Sub New(ByVal eDirection As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
            _Direction = eDirection
            _IgnoreCase = IgnoreCase
        End Sub
        ''' <summary>
        ''' Nothing ranks lowest when ascending and highest when descending. Equal values keep no
        ''' defined order between them.
        ''' </summary>
        Public Function Compare(ByVal x As Key, ByVal y As Key) As Integer Implements IComparer(Of Key).Compare
            If x Is y Then Return 0
            If y Is Nothing Then Return (1 * _Direction)
            If x Is Nothing Then Return (-1 * _Direction)
            Return String.Compare(x.Value, y.Value, _IgnoreCase) * _Direction
        End Function
    End Class

End Namespace

Namespace INI
    ''' <summary>
    ''' Sorts <see cref="Key">Keys</see> in Ascending or Descending direction by the Comment.
    ''' </summary>
    ''' <remarks>Works case sensitive or not.</remarks>
    Public Class KeyCommentComparer
        Implements System.Collections.Generic.IComparer(Of INI.Key)

        ''' <summary>
        ''' Provides the direction for a sorting condition.
        ''' </summary>
        Public Enum DirectionEnum
            ''' <summary>
            ''' Ascending
            ''' </summary>
            ASC = 1
            ''' <summary>
            ''' Descending
            ''' </summary>
            DSC = -1
        End Enum
        ''' <summary>
        ''' Defaults give an ascending sort by Comment that ignores case.
        ''' </summary>
        Private _Direction As DirectionEnum = DirectionEnum.ASC
        Private _IgnoreCase As Boolean = True

        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        ''' <param name="eDirection">Direction to sort</param>
        ''' <param name="IgnoreCase">Sorts case sensitive or not.</param>
        Sub New(ByVal eDirection As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
            _Direction = eDirection
            _IgnoreCase = IgnoreCase
        End Sub
        ''' <summary>
        ''' Nothing ranks lowest when ascending and highest when descending. Keys with the same
        ''' comment compare as 0.
        ''' </summary>
        Public Function Compare(ByVal x As Key, ByVal y As Key) As Integer Implements IComparer(Of Key).Compare
            If x Is y Then Return 0
            If y Is Nothing Then Return (1 * _Direction)
            If x Is Nothing Then Return (-1 * _Direction)
            Return String.Compare(x.Comment, y.Comment, _IgnoreCase) * _Direction
        End Function
    End Class

End Namespace


Namespace INI
    ''' <summary>
    ''' The debugger shows name, value and comment in one line.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("INI.Key({Name}) = {Value}; Comment = {Comment}")> _
    Public Class Key
        Implements ICloneable

        ''' <summary>
        ''' Raised by the Name and Value setters after the new value is stored. Comment and Tag are
        ''' public fields and raise nothing.
        ''' </summary>
        Public Event Dirty(ByVal oKey As Key)
        ''' <summary>
        ''' Name for the Key.
        ''' </summary>
        ''' <remarks>Shouldn't contain the equal sign, a leading minus but no semicolon.</remarks>
        Dim _Name As String = ""
        ''' <summary>
        ''' Value for the Key.
        ''' </summary>
        ''' <remarks>Should not contain carriage feed, line feed and no semicolon.</remarks>
        Public _Value As String = ""
        ''' <summary>
        ''' Comment for the Key.
        ''' </summary>
        ''' <remarks>It won't get displayed when setlocked.</remarks>
        Public Comment As String = ""
        ''' <summary>
        ''' Holds the current precalculated HashCode.
        ''' </summary>
        Dim _HashCode As Integer = _Name.GetHashCode
        ''' <summary>
        ''' User defined object to associate with the instance .
        ''' </summary>
        Public Tag As Object

        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        Sub New()
        End Sub
        ''' <summary>
        ''' Inits a new instance.
        ''' </summary>
        ''' <param name="sName">Name of the key.</param>
        ''' <param name="sValue">Value of the key.</param>
        ''' <param name="sComment">Comment of the key.</param>
        Sub New(ByVal sName As String, Optional ByVal sValue As String = "", Optional ByVal sComment As String = "")
            ' The hash comes from the lower-cased name, so names that differ only in case get the
            ' same hash. A name of Nothing makes ToLower throw, and the hash then falls back to 0.
            _Name = sName
            Try
                _HashCode = sName.ToLower.GetHashCode
            Catch
                _HashCode = 0
            End Try
            _Value = sValue
            Comment = sComment
        End Sub
        ''' <summary>
        ''' Gets or sets the value of the key.
        ''' </summary>
        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as "", so Value never returns Nothing once it has been set
                ' through this property.
                If String.IsNullOrEmpty(value) Then value = ""
                _Value = value
                ' Handlers see the value that has already been stored.
                RaiseEvent Dirty(Me)
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the name of the key.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as given and is not turned into "". The hash is recomputed so
                ' that it always follows the current name.
                _Name = Value
                Try
                    _HashCode = _Name.ToLower.GetHashCode
                Catch
                    _HashCode = 0
                End Try
                RaiseEvent Dirty(Me)
            End Set
        End Property
        ''' <summary>
        ''' Return the name of the key when the instance gets converted to a string.
        ''' </summary>
        Public Shared Widening Operator CType(oKey As Key) As String
            ' A key of Nothing throws here, because Name is read from it directly.
            Return oKey.Name
        End Operator
        ''' <summary>
        ''' Name of the key.
        ''' </summary>
        ''' <returns>Name</returns>
        Public Overrides Function ToString() As String
            Return Me.Name
        End Function
        ''' <summary>
        ''' Concatanates Name, equal sign and value. No comment.
        ''' </summary>
        Public ReadOnly Property Display As String
            Get
                Return Me.Name & " = " & Me.Value
            End Get
        End Property

        ''' <summary>
        ''' Clones a Key by creating a new instance.
        ''' </summary>
        ''' <returns>New INI.Key instance.</returns>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The new key goes through the constructor, so its hash is rebuilt. Tag and any Dirty
            ' handlers are not carried over.
            Return New Key(Name, _Value, Comment)
        End Function
        ''' <summary>
        ''' Returns the stored HashCode as the keys are very often used as a key in a Dictionary.
        ''' </summary>
        ''' <returns>Current HashCode.</returns>
        Public Shadows Function GetHashCode() As Integer
            ' Shadows rather than Overrides, so this value is returned only when the call is made
            ' through a Key reference.
            Return _HashCode
        End Function
        ''' <summary>
        ''' Checks whether the Name represents a CommentOnly key.
        ''' </summary>
        ''' <returns>Returns true if Name is ";", "REM" or "REM "</returns>
        Public Function IsCommentOnly() As Boolean
            ' The name must not be Nothing here. The match ignores case, so "REM" and "Rem " both
            ' count as comment-only.
            Select Case _Name.ToLower
                Case ";", "rem", "rem "
                    Return True
            End Select
            Return False
        End Function
        ''' <summary>
        ''' Checks whether the Name of the key is defined.
        ''' </summary>
        ''' <returns>Returns true if Name is null or an empty string.</returns>
        Public Function IsEmpty() As Boolean
            Return String.IsNullOrEmpty(_Name)
        End Function
        ''' <summary>
        ''' Compares two keys case-sensitive based on Name.
        ''' </summary>
        ''' <param name="oKey1">First INI Key.</param>
        ''' <param name="oKey2">Second INI.Key</param>
        ''' <returns>Like String.CampareOrdinal(Name) do.</returns>
        Public Shared Function Compare(ByVal oKey1 As Key, ByVal oKey2 As Key) As Integer
            ' Nothing sorts first. The comparison is ordinal and case-sensitive, unlike the
            ' comparer classes.
            If Object.ReferenceEquals(oKey1, oKey2) Then
                Return 0
            ElseIf oKey1 Is Nothing Then
                Return -1
            ElseIf oKey2 Is Nothing Then
                Return 1
            Else
                Return String.CompareOrdinal(oKey1.Name, oKey2.Name)
            End If
        End Function
        ''' <summary>
        ''' Converts keys to an array of Value.
        ''' </summary>
        ''' <param name="oKey">Array of INI Keys.</param>
        ''' <returns>Array of Key.Value</returns>
        Public Shared Function ConvertToValueArray(ByVal oKey() As Key) As String()
            ' A null or empty input gives an empty array, never Nothing.
            If oKey Is Nothing OrElse oKey.Length = 0 Then Return New String() {}
            ' The result has the same length as the input. No element of the input may be Nothing.
            Dim eArray(oKey.GetUpperBound(0)) As String

            For i As Integer = 0 To eArray.GetUpperBound(0)
                eArray(i) = oKey(i).Value
            Next

            Return eArray
        End Function
        ''' <summary>
        ''' Converts keys to an array of Name.
        ''' </summary>
        ''' <param name="oKey">Array of INI Keys.</param>
        ''' <returns>Array of Key.Name</returns>
        Public Shared Function ConvertToNameArray(ByVal oKey() As Key) As String()
            ' A null or empty input gives an empty array, never Nothing.
            If oKey Is Nothing OrElse oKey.Length = 0 Then Return New String() {}
            ' The result has the same length as the input, in the same order. No element may be
            ' Nothing.
            Dim eArray(oKey.GetUpperBound(0)) As String

            For i As Integer = 0 To eArray.GetUpperBound(0)
                eArray(i) = oKey(i).Name
            Next

            Return eArray
        End Function

    End Class

End Namespace

Namespace INI
    ''' <summary>
    ''' Provides data about events dispatched by Base, File, Section and Key
    ''' </summary>
    Public Class INIEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Who created the event
        ''' </summary>
        Public Enum EventCreator
            ''' <summary>
            ''' The numbers are fixed, so they can be compared or stored as integers.
            ''' </summary>
            INIBase = 0
            INIFile = 1
            Section = 2
            Key = 3
        End Enum

        ''' <summary>
        ''' Which action created the event
        ''' </summary>
        Public Enum EventAction
            ''' <summary>
            ''' The numbers are fixed. New actions should only be added after the last value.
            ''' </summary>
            Add = 0
            Create = 1
            Remove = 2
            Delete = 3
            Modified = 4
            SearchSection = 5
            SearchKey = 6
            Move = 7
            Sort = 8
            AutoLoad = 9
            AutoSave = 10
            SaveIntervalModified = 11
            AutoLoadModified = 12
            AutoSaveModified = 13
        End Enum
        Private _Creator As EventCreator
        Private _Section As INI.Section = Nothing
        Private _Key As INI.Key = Nothing
        Private _Action As EventAction
        Private _Name As String = Nothing
        Private _NewSection As INI.Section = Nothing

        ''' <summary>
        ''' Inits a new instance. Creator = Type
        ''' </summary>
        ''' <param name="Action">Action the creates the event.</param>
        ''' <param name="OldSection">Modified section in any way.</param>
        ''' <param name="NewSection">New insterted section.</param>
        Public Sub New(ByVal Type As EventCreator, ByVal Action As EventAction, ByVal OldSection As Section, ByVal NewSection As Section)
            ' OldSection must not be Nothing, because its name becomes the event name. NewSection
            ' may be Nothing.
            _Creator = Type
            _Action = Action
            _Section = OldSection
            _NewSection = NewSection
            _Name = _Section.Name
        End Sub
        ''' <summary>
        ''' Inits a new instance. Creator = different
        ''' </summary>
        ''' <param name="Action">Action the creates the event.</param>
        Public Sub New(ByVal Type As EventCreator, ByVal Action As EventAction, Optional ByVal Name As String = Nothing)
            _Creator = Type
            _Action = Action
            _Name = Name
        End Sub
        ''' <summary>
        ''' Inits a new instance. Creator = Key
        ''' </summary>
        ''' <param name="Key">INI Key.</param>
        ''' <param name="Action">Action the creates the event.</param>
        Public Sub New(ByVal Key As Key, ByVal Action As EventAction)
            _Key = Key
            _Action = Action
            _Creator = EventCreator.Key
            ' Key must not be Nothing. The event name is the key name at the moment the event is
            ' created.
            _Name = Key.Name
        End Sub
        ''' <summary>
        ''' Inits a new instance. Creator = Section
        ''' </summary>
        ''' <param name="Section">INI Section.</param>
        ''' <param name="Action">Action the creates the event.</param>
        Public Sub New(ByVal Section As Section, ByVal Action As EventAction)
            _Section = Section
            _Action = Action
            _Creator = EventCreator.Section
            ' Section must not be Nothing.
            _Name = _Section.Name
        End Sub
        ''' <summary>
        ''' Entity, that creates the event.
        ''' </summary>
        Public ReadOnly Property Creator() As EventCreator
            Get
                Return _Creator
            End Get
        End Property
        ''' <summary>
        ''' Gets the INI Key.
        ''' </summary>
        Public ReadOnly Property Key() As Key
            Get
                Return _Key
            End Get
        End Property
        ''' <summary>
        ''' Gets the INI Section.
        ''' </summary>
        Public ReadOnly Property Section() As Section
            Get
                Return _Section
            End Get
        End Property
        ''' <summary>
        ''' Gets the name of an action represented through an EventAction which caused the and event to be fired.
        ''' </summary>
        Public ReadOnly Property Action() As EventAction
            Get
                Return _Action
            End Get
        End Property
        ''' <summary>
        ''' Gets the Name of the INI Base, File, Section or Key.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property
        ''' <summary>
        ''' Gets the new inserted section.
        ''' </summary>
        Public ReadOnly Property NewSection() As Section
            Get
                Return _NewSection
            End Get
        End Property
    End Class

End Namespace
