' Provides the INI data model's sort comparers, its key entry and the arguments for its change
' events. The four comparer classes order sections or keys by name, value or comment. Each
' multiplies its result by a direction enum, so DSC reverses the order. Key holds a name, a value
' and a comment, and caches a lower-cased name hash. Its Name and Value setters raise Dirty for
' listeners. INIEventArgs packages who raised a change, what action it was, and the affected
' section, key and name.
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel

Namespace INI
	Public Class SectionComparer
		Implements IComparer(Of Section)

		Public Enum DirectionEnum
			ASC = 1
			DSC = -1
		End Enum

		Private _Direction As DirectionEnum = DirectionEnum.ASC
		Private _IgnoreCase As Boolean = True

		Sub New()

		End Sub

		Sub New(Direction As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
			_Direction = Direction
			_IgnoreCase = IgnoreCase
		End Sub

		Public Function Compare(x As Section, y As Section) As Integer Implements IComparer(Of Section).Compare
			' A reference-equal pair, including two Nothing values, counts as equal. Nothing sorts
			' first when ascending, and the sign flip puts it last for DSC: x Nothing with DSC
			' gives -1 * -1 = 1.
			If x Is y Then Return 0
			If x Is Nothing Then Return -1 * _Direction
			If y Is Nothing Then Return 1 * _Direction

			' Comparing "alpha" with "Beta" and case ignored gives a negative result. Multiplying
			' by DSC (-1) makes it positive, so "Beta" sorts first.
			Return String.Compare(x.Name, y.Name, _IgnoreCase) * _Direction
		End Function

	End Class

	Public Class KeyNameComparer
		Implements IComparer(Of Key)

		Public Enum DirectionEnum
			ASC = 1
			DSC = -1
		End Enum

		Private _Direction As DirectionEnum = DirectionEnum.ASC
		Private _IgnoreCase As Boolean = True

		Sub New()

		End Sub

		Sub New(Direction As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
			_Direction = Direction
			_IgnoreCase = IgnoreCase
		End Sub

		Public Function Compare(x As Key, y As Key) As Integer Implements IComparer(Of Key).Compare
			If x Is y Then Return 0
			If x Is Nothing Then Return -1 * _Direction
			If y Is Nothing Then Return 1 * _Direction

			' The same rule as SectionComparer, applied to key names. Case is ignored unless the
			' constructor was given False.
			Return String.Compare(x.Name, y.Name, _IgnoreCase) * _Direction
		End Function

	End Class

	Public Class KeyValueComparer
		Implements IComparer(Of Key)

		Public Enum DirectionEnum
			ASC = 1
			DSC = -1
		End Enum

		Private _Direction As DirectionEnum = DirectionEnum.ASC
		Private _IgnoreCase As Boolean = True

		Sub New()

		End Sub

		Sub New(Direction As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
			_Direction = Direction
			_IgnoreCase = IgnoreCase
		End Sub

		Public Function Compare(x As Key, y As Key) As Integer Implements IComparer(Of Key).Compare
			If x Is y Then Return 0
			If x Is Nothing Then Return -1 * _Direction
			If y Is Nothing Then Return 1 * _Direction

			' Orders by Value, so keys with equal values keep no defined relative order from this
			' comparer.
			Return String.Compare(x.Value, y.Value, _IgnoreCase) * _Direction
		End Function

	End Class

	Public Class KeyCommentComparer
		Implements IComparer(Of Key)

		Public Enum DirectionEnum
			ASC = 1
			DSC = -1
		End Enum

		Private _Direction As DirectionEnum = DirectionEnum.ASC
		Private _IgnoreCase As Boolean = True

		Sub New()

		End Sub

		Sub New(Direction As DirectionEnum, Optional ByVal IgnoreCase As Boolean = True)
			_Direction = Direction
			_IgnoreCase = IgnoreCase
		End Sub

		Public Function Compare(x As Key, y As Key) As Integer Implements IComparer(Of Key).Compare
			If x Is y Then Return 0
			If x Is Nothing Then Return -1 * _Direction
			If y Is Nothing Then Return 1 * _Direction

			' Orders by the public Comment field, which may be Nothing as passed to the
			' constructor.
			Return String.Compare(x.Comment, y.Comment, _IgnoreCase) * _Direction
		End Function

	End Class

	<DebuggerDisplay("INI.Key({Name}) = {Value}; Comment = {Comment}")>
	Public Class Key
		Implements ICloneable

		''' <summary>
		''' Raised only by the Name and Value property setters. Assigning Comment, Tag or the public
		''' _Value field directly raises nothing.
		''' </summary>
		Public Event Dirty(Key As Key)

		Private _Name As String
		Public _Value As String
		Public Comment As String
		''' <summary>
		''' Cached so GetHashCode does no work per call. The parameterized constructor and the Name
		''' setter store the lower-cased name's hash, or 0 when the name is Nothing.
		''' </summary>
		Private _HashCode As Integer

		Public Tag As Object

		Public Sub New()
			_Name = qi.gdo("")
			_Value = qi.gdo("")
			Comment = qi.gdo("")
			_HashCode = _Name.GetHashCode
		End Sub

		''' <summary>
		''' The array is declared with upper bound 5, so it holds six characters: tab, semicolon,
		''' CR, LF, equals sign and double quote. TestName rejects any name containing one of them.
		''' </summary>
		Protected Shared ReadOnly _InvalidChars() As Char = New Char(5) {ControlChars.Tab, ";"c, ControlChars.Cr, ControlChars.Lf, "="c, ControlChars.Quote}

		Public Sub New(Name As String, Optional Value As String = "", Optional Comment As String = "")
			_Name = Name

			Try
				' A Nothing name makes ToLower throw, and the catch stores hash 0 instead of
				' failing construction.
				_HashCode = Name.ToLower.GetHashCode
			Catch
				_HashCode = 0
			End Try

			_Value = Value
			Me.Comment = Comment
		End Sub

		Public Property Value() As String
			Get
				Return _Value
			End Get
			Set(ByVal value As String)
				' Nothing or an empty string is swapped for a fixed replacement before storing.
				' Dirty fires on every set, even when the value is unchanged.
				If String.IsNullOrEmpty(value) Then
					value = qi.gdo("")
				End If

				_Value = value

				RaiseEvent Dirty(Me)
			End Set
		End Property

		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = value
				Try
					_HashCode = _Name.ToLower.GetHashCode
				Catch
					_HashCode = 0
				End Try

				RaiseEvent Dirty(Me)
			End Set
		End Property

		''' <summary>
		''' Lets a Key be passed wherever a String is expected, yielding its Name. A Nothing key
		''' throws here.
		''' </summary>
		Public Shared Widening Operator CType(ByVal key As Key) As String
			Return key.Name
		End Operator

		Public Overrides Function ToString() As String
			Return Name
		End Function

		Public ReadOnly Property Display As String
			Get
				Return Name & qi.gdo("#Ŀȡ") & Value
			End Get
		End Property

		''' <summary>
		''' Builds a fresh Key through the constructor, so the hash is recomputed. Tag and Dirty
		''' handlers are not carried over.
		''' </summary>
		Public Function Clone() As Object Implements ICloneable.Clone
			Return New Key(Name, _Value, Comment)
		End Function

		''' <summary>
		''' Shadows rather than Overrides, so callers holding the key as Object still get
		''' Object.GetHashCode and not this cached value.
		''' </summary>
		Public Shadows Function GetHashCode() As Integer
			Return _HashCode
		End Function

		Public Function IsCommentOnly() As Boolean
			' Lower-cases the name and checks it against fixed marker strings. A Nothing name
			' throws here.
			Select Case _Name.ToLower
				Case qi.gdo(":"), qi.gdo("qŧɬ"), qi.gdo("vŦɯ̡")
					Return True
			End Select
			Return False
		End Function

		Public Function IsEmpty() As Boolean
			Return String.IsNullOrEmpty(_Name)
		End Function

		''' <summary>
		''' Ordinal and case-sensitive, unlike the comparer classes, which ignore case by default.
		''' Its signature fits a Comparison(Of Key) delegate.
		''' </summary>
		Public Shared Function Compare(ByVal x As Key, ByVal y As Key) As Integer
			If x Is y Then Return 0
			If x Is Nothing Then Return -1
			If y Is Nothing Then Return 1

			Return String.CompareOrdinal(x.Name, y.Name)
		End Function

		''' <summary>
		''' Nothing or an empty array both give an empty result. Otherwise the output has the same
		''' length, and a Nothing element throws.
		''' </summary>
		Public Shared Function ConvertToValueArray(keys() As Key) As String()
			If keys Is Nothing Then
				Return New String() {}
			Else
				Select Case keys.Length
					Case 0
						Return New String() {}
				End Select
			End If

			Dim v(keys.GetUpperBound(0)) As String

			For i As Integer = 0 To v.GetUpperBound(0)
				v(i) = keys(i).Value
			Next

			Return v
		End Function

		Public Shared Function ConvertToNameArray(keys() As Key) As String()
			If keys Is Nothing Then
				Return New String() {}
			Else
				Select Case keys.Length
					Case 0
						Return New String() {}
				End Select
			End If

			Dim v(keys.GetUpperBound(0)) As String

			For i As Integer = 0 To v.GetUpperBound(0)
				v(i) = keys(i).Name
			Next

			Return v
		End Function

		''' <summary>
		''' A name fails if it is blank, equals one marker ignoring case, or starts with another. It
		''' then fails on any invalid character; for example, "a=b" fails on '='.
		''' </summary>
		Public Shared Function TestName(Name As String) As Boolean
			If String.IsNullOrWhiteSpace(Name) OrElse
					String.Compare(Name, qi.gdo("qŧɬ"), True) = 0 OrElse
					Name.StartsWith(qi.gdo("vŦɯ̡"), StringComparison.OrdinalIgnoreCase) Then Return False

			For i As Integer = 0 To _InvalidChars.Length - 1
				If Name.Contains(_InvalidChars(i)) Then Return False
			Next

			Return True
		End Function

		Public Shared ReadOnly Property InvalidChars As Char()
			Get
				' Returns a copy so callers cannot change the shared array that TestName relies
				' on.
				Return DirectCast(_InvalidChars.Clone(), Char())
			End Get
		End Property

	End Class

	Public Class INIEventArgs
		Inherits EventArgs

		Public Enum EventCreator As Integer
			INIBase = 0
			INIFile = 1
			Section = 2
			Key = 3
		End Enum

		Public Enum EventAction As Integer
			Add = 0
			[Create] = 1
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
			Rename = 14
		End Enum

		Private _Creator As EventCreator
		Private _Section As Section = Nothing
		Private _Key As Key = Nothing
		Private _Action As EventAction
		Private _Name As String = Nothing
		Private _NewSection As Section = Nothing

		''' <summary>
		''' Used for two-section events such as Move. Name is read from OldSection, so passing
		''' Nothing there throws.
		''' </summary>
		Public Sub New(ByVal Type As EventCreator, ByVal EventAction As EventAction, ByVal OldSection As Section, ByVal NewSection As Section)
			_Creator = Type
			_Action = EventAction
			_Section = OldSection
			_NewSection = NewSection
			_Name = _Section.Name
		End Sub

		''' <summary>
		''' Key and Section stay Nothing here; only Creator, Action and the optional Name are set.
		''' </summary>
		Public Sub New(ByVal Type As EventCreator, ByVal EventAction As EventAction, Optional ByVal Name As String = Nothing)
			_Creator = Type
			_Action = EventAction
			_Name = Name
		End Sub

		''' <summary>
		''' Creator is forced to Key and Name is copied from the key, so Key must not be Nothing.
		''' </summary>
		Public Sub New(ByVal Key As Key, ByVal EventAction As EventAction)
			_Key = Key
			_Action = EventAction
			_Creator = EventCreator.Key
			_Name = Key.Name
		End Sub

		''' <summary>
		''' Creator is forced to Section, and the section's name becomes Name.
		''' </summary>
		Public Sub New(ByVal Section As Section, ByVal EventAction As EventAction)
			_Section = Section
			_Action = EventAction
			_Creator = EventCreator.Section
			_Name = _Section.Name
		End Sub

		''' <summary>
		''' Type of creator of event.
		''' </summary>
		Public ReadOnly Property Creator() As EventCreator
			Get
				Return _Creator
			End Get
		End Property

		''' <summary>
		''' Key that is created/removed/modified/moved.
		''' </summary>
		Public ReadOnly Property Key() As Key
			Get
				Return _Key
			End Get
		End Property

		''' <summary>
		''' Section that is created/removed.
		''' </summary>
		Public ReadOnly Property Section() As Section
			Get
				Return _Section
			End Get
		End Property

		''' <summary>
		''' Type of action that occured triggering this event.
		''' </summary>
		Public ReadOnly Property Action() As EventAction
			Get
				Return _Action
			End Get
		End Property

		''' <summary>
		''' Name of key/section that is created/removed/modified/moved.
		''' </summary>
		Public ReadOnly Property Name() As String
			Get
				Return _Name
			End Get
		End Property

		''' <summary>
		''' New section as a result of a section Move event.
		''' </summary>
		Public ReadOnly Property NewSection() As Section
			Get
				Return _NewSection
			End Get
		End Property

	End Class

End Namespace
