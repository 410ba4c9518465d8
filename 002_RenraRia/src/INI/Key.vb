' Holds one name/value pair of an INI section plus a free comment and a Tag. Setting Name or Value
' through the properties raises Dirty so a listener can mark its data changed; the constructors
' and the public _Value field do not. A case-insensitive hash of the name is cached each time the
' name is set, while Compare orders names ordinally and case-sensitively.
Imports Microsoft.VisualBasic
Imports System.Diagnostics

Namespace INI
<DebuggerDisplay("INI.Key({Name}) = {Value}; Comment = {Comment}")> _
Public Class Key
    Implements ICloneable


    '// Events
    Public Event Dirty(sender As Key)


    '// Key = Value
    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
            ' ToLower on a Nothing name throws, which the Catch turns into hash 0; "Key" and "KEY"
            ' get the same hash.
            Try
                _HashCode = _Name.ToLower().GetHashCode()
            Catch
                _HashCode = 0
            End Try

            '// Mark as dirty
            RaiseEvent Dirty(Me)
        End Set
    End Property


    ''' <summary>
    ''' Writing this field directly skips the normalisation and the Dirty event of the Value
    ''' property.
    ''' </summary>
    Public _Value As String
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            ' Nothing and "" are both stored as "", so after a set through this property Value
            ' never returns Nothing.
            If (String.IsNullOrEmpty(value)) Then value = ""
            _Value = value

            '// Mark as dirty
            RaiseEvent Dirty(Me)
        End Set
    End Property


    '// Additional Informations
    Public Comment As String
    Public ReadOnly Property Display() As String
        '// Display without Comment --> GUI
        Get
            ' Name and Value joined by the StringDecoder string; Comment is left out.
            Return Name & StringDecoder.DecodeString("#Ŀȡ") & Value
        End Get
    End Property


    Public Tag As Object


    '// Additional INI.Key --> INI.Section.Keys
    Public Sub New()
        _Name = ""
        _Value = ""
        Comment = ""
        ' Neither constructor raises Dirty; the hash of "" equals what the Name setter computes
        ' for an empty name.
        _HashCode = _Name.GetHashCode()
    End Sub

    Public Sub New(keyName As String, Optional keyValue As String = "", Optional keyComment As String = "")
        _Name = keyName
        Try
            _HashCode = keyName.ToLower().GetHashCode()
        Catch
            _HashCode = 0
        End Try
        ' Unlike the Value setter, an explicit Nothing keyValue is stored as it is.
        _Value = keyValue
        Comment = keyComment
    End Sub


    '// INI.Section.Key Name
    Private _HashCode As Integer

    Public Shared Widening Operator CType(N As Key) As String
        Return N.Name
    End Operator
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function


    Public Overloads Function Clone() As Object Implements ICloneable.Clone
        ' Tag is not copied, and the clone starts with no Dirty handlers attached.
        Return New Key(Name, _Value, Comment)
    End Function

    Public Overloads Function GetHashCode() As Integer
        ' Returns the hash cached by the Name setter or constructor; nothing is recomputed here.
        Return _HashCode
    End Function

    Public Function IsCommentOnly() As Boolean
        ' The name is lowercased first, so the three decoded names match in any letter case.
        Select Case _Name.ToLower()
            Case StringDecoder.DecodeString(":"), StringDecoder.DecodeString("qŧɬ"), StringDecoder.DecodeString("vŦɯ̡")
                Return True
            Case Else
                Return False

        End Select
    End Function
    Public Function IsEmpty() As Boolean
        ' Nothing and "" both count as empty.
        Return String.IsNullOrEmpty(_Name)
    End Function

    '// Compare
    Public Shared Function Compare(x As Key, y As Key) As Integer
        ' Nothing sorts before any key; otherwise the order is ordinal, so "a" (97) against "B"
        ' (66) is positive and "B" sorts first.
        If x Is y Then
            Return 0
        Else
            If x Is Nothing Then
                Return -1
            Else
                If y Is Nothing Then
                    Return 1
                Else

                    Return String.CompareOrdinal(x.Name, y.Name)
                End If
            End If
        End If
    End Function
End Class
End Namespace
