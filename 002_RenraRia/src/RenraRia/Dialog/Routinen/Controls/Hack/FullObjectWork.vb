' Wraps one object instance and uses reflection to list its instance fields and methods as text,
' and to read or write its fields and properties and call its methods by name, including
' non-public members. The constructor stores the instance in _Class and every member works on it,
' so no other call order is needed. The listing functions walk the type chain from the runtime
' type up through each BaseType, adding one text block per type. The access members look names up
' on the runtime type, or on a type the caller passes in.
Imports System.Reflection

Namespace RenraRia.Dialog.Routinen.Controls.Hack

Public Class FullObjectWork

    ''' <summary>
    ''' The wrapped instance. It is set only by the constructor and is the target of every lookup,
    ''' read, write and call.
    ''' </summary>
    Protected _Class As Object

    Sub New(ByVal [as] As Object)
        _Class = [as]
    End Sub

    ''' <summary>
    ''' Builds one header entry per type in the chain followed by that type's fields. True gives
    ''' bare names, False adds an access label and the field type.
    ''' </summary>
    Public Function Fields(Optional ByVal fields_private As Boolean = False) As String()
        Dim l As New List(Of String)
        ' Without DeclaredOnly, members a base type passes down can be listed again under that
        ' base's own header.
        Dim BF As BindingFlags = BindingFlags.Instance Or _
                                 BindingFlags.Public Or _
                                 BindingFlags.NonPublic Or _
                                 BindingFlags.GetField
        Dim _t As Type
        _t = _Class.GetType

        While _t IsNot Nothing
            ' Count is treated as a Boolean, so a blank entry separates each type's block from the
            ' one before it but never comes before the first.
            If l.Count Then l.Add("")
            l.Add(vbLf & "(Field " & _t.Name & ")" & vbLf & _t.FullName & vbLf & "")
            If fields_private Then
                For Each F As FieldInfo In _t.GetFields(BF)
                    l.Add(F.Name)
                Next
            Else
                For Each F As FieldInfo In _t.GetFields(BF)
                    With l
                        .Add( _
                            If(F.IsPrivate, "<Private> ", _
                            If(F.IsFamily, "<Protected> ", _
                            If(F.IsAssembly, "<Internal> ", _
                            "<Public> "))) _
                            & F.Name & " as " & F.FieldType.ToString())
                    End With
                Next
            End If
            ' Ends after System.Object, whose BaseType is Nothing.
            _t = _t.BaseType
        End While
        Return l.ToArray
    End Function

    ''' <summary>
    ''' Same walk as Fields, but over instance methods. In the detailed form each entry is built in
    ''' the order access label, name, ")", parameter list, "(", return type.
    ''' </summary>
    Public Function Methods(Optional ByVal fields_private As Boolean = False) As String()
        Dim l As New List(Of String)
        Dim BF As BindingFlags = BindingFlags.Instance Or _
                                 BindingFlags.Public Or _
                                 BindingFlags.NonPublic
        Dim _t As Type
        _t = _Class.GetType

        While _t IsNot Nothing
            If l.Count Then l.Add("")
            l.Add(vbLf & "(Method " & _t.Name & ")" & vbLf & _t.FullName & vbLf & "")
            If fields_private Then
                For Each F As MethodInfo In _t.GetMethods(BF)
                    l.Add(F.Name)
                Next
            Else
                For Each F As MethodInfo In _t.GetMethods(BF)
                    With New Text.StringBuilder
                        .Append( _
                             If(F.IsPrivate, "Private ", _
                             If(F.IsFamily, "Protected ", _
                             If(F.IsAssembly, "Internal ", _
                             "Public "))))
                        Dim Param As ParameterInfo() = F.GetParameters()
                        ' Sized from the upper bound, so two parameters give slots 0 and 1. With
                        ' no parameters the bound is -1 and the array is empty.
                        Dim _ar(Param.GetUpperBound(0)) As String
                        Dim _s As String = ""
                        For Each _p As ParameterInfo In Param
                            If _p.IsRetval Then
                                _s &= "$łɱ̡" & _p.ParameterType.FullName
                            Else
                                ' Each parameter goes into the slot at its Position, so the list
                                ' follows declaration order whatever order the loop sees.
                                Dim i As Integer = _p.Position
                                _ar(i) = ""

                                If _p.IsIn AndAlso _p.IsOut Then
                                    _ar(i) &= " IN OUT"
                                ElseIf _p.IsIn Then
                                    _ar(i) &= " IN"
                                ElseIf _p.IsOut Then
                                    _ar(i) &= " OUT"
                                End If
                                If _p.IsOptional Then _ar(i) &= " Optional"
                                _ar(i) &= _p.Name & "$łɱ̡"
                                _ar(i) &= _p.ParameterType.FullName

                                ' A default value is appended only when the metadata flag says one
                                ' exists. Convert.ToString turns it into text.
                                If (_p.Attributes And ParameterAttributes.HasDefault) Then
                                    _ar(i) &= "#Ŀȡ" & System.Convert.ToString(_p.DefaultValue)
                                End If

                            End If
                        Next
                        ' When no parameter has supplied a return type, the method's ReturnType is
                        ' used.
                        If _s.Length = 0 AndAlso F.ReturnType IsNot Nothing Then _
                            _s = "$łɱ̡" & F.ReturnType.FullName

                        If _s = "" Then _s = ""
                        .Append(If(_s.Length > 0, "", "WŶɠ̡") & F.Name & ")")
                        ' Parameter entries are joined with a fixed separator. The step is skipped
                        ' when there are none.
                        If _ar.Length > 0 Then .Append(String.Join(".ġ", _ar))
                        .Append("(")
                        .Append(_s)
                        l.Add(.ToString)
                    End With
                Next
            End If
            _t = _t.BaseType
        End While
        Return l.ToArray
    End Function

    ''' <summary>
    ''' Default property that reads or writes a field by name. Passing with_type lets a caller reach
    ''' a field declared on a base type, such as a private one, which the runtime type's lookup
    ''' would not return.
    ''' </summary>
    Default Public Property Field(ByVal [as] As String, Optional ByVal with_type As Type = Nothing) As Object
        Set(ByVal value As Object)
            Dim _t As Type
            _t = If(with_type Is Nothing, _Class.GetType, with_type)
            Dim BF As BindingFlags = BindingFlags.Instance Or _
                                    BindingFlags.Public Or _
                                    BindingFlags.NonPublic Or _
                                    BindingFlags.SetField
            ' If no field matches, GetField returns Nothing and the call on it throws
            ' NullReferenceException.
            With _t.GetField([as], BF)
                .SetValue(_Class, value)
            End With
        End Set
        Get
            Dim _t As Type
            _t = If(with_type Is Nothing, _Class.GetType, with_type)
            Dim BF As BindingFlags = BindingFlags.Instance Or _
                                     BindingFlags.Public Or _
                                     BindingFlags.NonPublic Or _
                                     BindingFlags.GetField
            With _t.GetField([as], BF)
                Return .GetValue(_Class)
            End With
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a property by name, with by holding any index arguments. GetGetMethod(True) and
    ''' GetSetMethod(True) also return non-public accessors.
    ''' </summary>
    Property [Property](ByVal [as] As String, ByVal ParamArray by As Object()) As Object
        Get
            ' Lookup is by name only, so several properties with the same name, such as overloaded
            ' indexers, make GetProperty throw AmbiguousMatchException.
            With _Class.GetType.GetProperty([as], BindingFlags.Instance Or _
                                             BindingFlags.Public Or _
                                             BindingFlags.NonPublic Or _
                                             BindingFlags.GetProperty)
                Return .GetGetMethod(True).Invoke(_Class, by)
            End With
        End Get
        Set(ByVal value As Object)
            With _Class.GetType.GetProperty([as], BindingFlags.Instance Or _
                                             BindingFlags.Public Or _
                                             BindingFlags.NonPublic Or _
                                             BindingFlags.SetProperty)
                ' The setter takes the index arguments followed by the value, so args has one more
                ' slot than by. For example, by = {3} gives args = {3, value}.
                Dim args(by.Length) As Object
                by.CopyTo(args, 0)
                args(by.Length) = value
                .GetSetMethod(True).Invoke(_Class, args)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Same as the overload above, but it looks the property up on with_type when one is given and
    ''' otherwise on the runtime type.
    ''' </summary>
    Property [Property](ByVal [as] As String, ByVal with_type As Type, ByVal ParamArray by As Object()) As Object
        Get
            Dim _t As Type
            _t = If(with_type Is Nothing, _Class.GetType, with_type)
            With _t.GetProperty([as], BindingFlags.Instance Or _
                                      BindingFlags.Public Or _
                                      BindingFlags.NonPublic Or _
                                      BindingFlags.GetProperty)
                Return .GetGetMethod(True).Invoke(_Class, by)
            End With
        End Get
        Set(ByVal value As Object)
            Dim _t As Type
            _t = If(with_type Is Nothing, _Class.GetType, with_type)
            With _t.GetProperty([as], BindingFlags.Instance Or _
                                      BindingFlags.Public Or _
                                      BindingFlags.NonPublic Or _
                                      BindingFlags.SetProperty)
                Dim args(by.Length) As Object
                by.CopyTo(args, 0)
                args(by.Length) = value
                .GetSetMethod(True).Invoke(_Class, args)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Calls an instance method by name with the arguments in by. GetMethod throws
    ''' AmbiguousMatchException when the name has more than one overload.
    ''' </summary>
    Function Method(ByVal [as] As String, ByVal ParamArray by As Object()) As Object
        With _Class.GetType.GetMethod([as], BindingFlags.Instance Or _
                                         BindingFlags.Public Or _
                                         BindingFlags.NonPublic Or _
                                         BindingFlags.InvokeMethod)
            Return .Invoke(_Class, by)
        End With
    End Function

    ''' <summary>
    ''' Like the overload above, but the method is looked up on with_type when it is not Nothing,
    ''' which reaches methods declared on a base type.
    ''' </summary>
    Function Method(ByVal [as] As String, ByVal with_type As Type, ByVal ParamArray by As Object()) As Object
        Dim _t As Type
        _t = If(with_type Is Nothing, _Class.GetType, with_type)
        With _t.GetMethod([as], BindingFlags.Instance Or _
                                BindingFlags.Public Or _
                                BindingFlags.NonPublic Or _
                                BindingFlags.InvokeMethod)
            Return .Invoke(_Class, by)
        End With
    End Function

End Class

End Namespace
