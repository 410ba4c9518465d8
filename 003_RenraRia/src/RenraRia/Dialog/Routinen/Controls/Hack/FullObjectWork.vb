' Lists and manipulates the fields, properties and methods of any object through reflection,
' including non-public instance members. The wrapped target is stored once by the constructor, and
' every member reads it from _Class. Fields and Methods walk the target's type and each BaseType
' up to Object, returning flat string arrays grouped by type. The Field, Property and Method
' members read, write or invoke a single member by name. Their optional Type argument selects the
' declaring type to search, while the call still acts on the stored target.
Namespace RenraRia.Dialog.Routinen.Controls.Hack
    Public Class FullObjectWork
        ''' <summary>
        ''' Every other member acts on this reference; a Nothing target fails at its first GetType
        ''' call.
        ''' </summary>
        Protected _Class As Object

        Sub New(ByVal Target As Object)
            Me._Class = Target
        End Sub

        ''' <summary>
        ''' PrivateField True yields bare field names only; False appends the literal shown plus the
        ''' field type's ToString to each name.
        ''' </summary>
        Public Function Fields(Optional ByVal PrivateField As Boolean = False) As String()
            Dim Liste As New List(Of String)
            Dim Typ As Type
            Dim Flags As System.Reflection.BindingFlags
            ' DeclaredOnly is absent, so non-private fields inherited from a base type can appear
            ' under both the derived and the base header.
            Flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetField
            Typ = Me._Class.GetType

            ' BaseType of Object is Nothing, which ends the walk; a Derived-from-Base target
            ' yields three groups: Derived, Base, Object.
            While Not Typ Is Nothing
                Dim Anzahl As Integer = Liste.Count
                ' An empty entry separates groups but is skipped before the first header, so the
                ' array never starts with a blank.
                If Anzahl > 0 Then
                    Liste.Add("")
                End If
                ' The group header is the short type name, a closing parenthesis, then the full
                ' name.
                Liste.Add("" & Typ.Name & ")" & Typ.FullName & "")
                If PrivateField Then
                    For Each Member As System.Reflection.FieldInfo In Typ.GetFields(Flags)
                        Liste.Add(Member.Name)
                    Next
                Else
                    For Each Member As System.Reflection.FieldInfo In Typ.GetFields(Flags)
                        With Liste
                            ' Every access branch appends the same text.
                            If Member.IsPrivate Then
                                .Add("" & Member.Name & "$łɱ̡" & Member.FieldType.ToString)
                            ElseIf Member.IsFamily Then
                                .Add("" & Member.Name & "$łɱ̡" & Member.FieldType.ToString)
                            ElseIf Member.IsAssembly Then
                                .Add("" & Member.Name & "$łɱ̡" & Member.FieldType.ToString)
                            Else
                                .Add("" & Member.Name & "$łɱ̡" & Member.FieldType.ToString)
                            End If
                        End With
                    Next
                End If
                Typ = Typ.BaseType
            End While

            Return Liste.ToArray

        End Function
        ''' <summary>
        ''' Returns the same grouped layout as Fields; PrivateMethods True gives bare names, False
        ''' gives one composed signature line per method.
        ''' </summary>
        Public Function Methods(Optional ByVal PrivateMethods As Boolean = False) As String()
            Dim Liste As New List(Of String)
            Dim Typ As Type
            Dim Flags As System.Reflection.BindingFlags
            Flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic

            Typ = Me._Class.GetType
            While Not Typ Is Nothing
                Dim AnzahlTyp As Integer = Liste.Count
                If AnzahlTyp > 0 Then
                    Liste.Add("")
                End If
                Liste.Add("" & Typ.Name & ")" & Typ.FullName & "")
                If PrivateMethods Then
                    For Each Methodinfo As System.Reflection.MethodInfo In Typ.GetMethods(Flags)
                        Liste.Add(Methodinfo.Name)
                    Next

                Else
                    For Each Methodinfo As System.Reflection.MethodInfo In Typ.GetMethods(Flags)
                        ' Each entry is built as prefix, method name, ")", joined parameters, "(",
                        ' and the return-type text.
                        Dim Description As New System.Text.StringBuilder
                        With Description
                            If Methodinfo.IsPrivate Then
                                .Append("")
                            ElseIf Methodinfo.IsFamily Then
                                .Append("")
                            ElseIf Methodinfo.IsAssembly Then
                                .Append("")
                            Else
                                .Append("")
                            End If
                        End With

                        Dim Parameters() As System.Reflection.ParameterInfo = Methodinfo.GetParameters
                        ' GetUpperBound(0) is -1 for an empty array, so a method without
                        ' parameters gets a count of 0 and Signatur(-1) creates a zero-length
                        ' array.
                        Dim AnzahlMember As Integer = Parameters.GetUpperBound(0) + 1
                        Dim Signatur(AnzahlMember - 1) As String
                        Dim Type As String = ""
                        For Each ParameterInfo As System.Reflection.ParameterInfo In Parameters
                            If ParameterInfo.IsRetval Then
                                Type = Type & "$łɱ̡" & ParameterInfo.ParameterType.FullName
                            Else

                                ' Parameters are placed by Position rather than enumeration order,
                                ' so each slot in Signatur matches the declared order.
                                Dim Position As Integer = ParameterInfo.Position
                                Signatur(Position) = ""
                                If ParameterInfo.IsIn AndAlso ParameterInfo.IsOut Then
                                    Signatur(Position) = Signatur(Position) & ""
                                ElseIf ParameterInfo.IsIn Then
                                    Signatur(Position) = Signatur(Position) & ""
                                ElseIf ParameterInfo.IsOut Then
                                    Signatur(Position) = Signatur(Position) & ""
                                End If
                                If ParameterInfo.IsOptional Then
                                    Signatur(Position) = Signatur(Position) & ""
                                End If
                                Signatur(Position) = Signatur(Position) & ParameterInfo.Name & "$łɱ̡"
                                Signatur(Position) = Signatur(Position) & ParameterInfo.ParameterType.FullName

                                ' Only parameters flagged HasDefault get the default-value suffix;
                                ' Convert.ToString turns a Nothing default into an empty string.
                                If (ParameterInfo.Attributes And System.Reflection.ParameterAttributes.HasDefault) <> 0 Then
                                    Signatur(Position) = Signatur(Position) & "#Ŀȡ" & System.Convert.ToString(ParameterInfo.DefaultValue)
                                End If
                            End If
                        Next
                        ' When no return-value parameter was seen, the return type comes from
                        ' ReturnType, which for a Sub is System.Void.
                        If Type = "" Then
                            If Methodinfo.ReturnType IsNot Nothing Then Type = "$łɱ̡" & Methodinfo.ReturnType.FullName
                        End If
                        If Type = "" Then Type = ""
                        ' The literal prefix is used only when Type is still empty after the
                        ' fallbacks.
                        If Type.Length > 0 Then
                            Description.Append("" & Methodinfo.Name & ")")
                        Else
                            Description.Append("WŶɠ̡" & Methodinfo.Name & ")")
                        End If
                        If Signatur.Length > 0 Then
                            ' For two parameters a and b, this inserts the two slot strings joined
                            ' by the literal shown.
                            Description.Append(String.Join(".ġ", Signatur))
                        End If
                        Description.Append("(")
                        Description.Append(Type)

                        Liste.Add(Description.ToString)
                    Next
                End If
                Typ = Typ.BaseType
            End While

            Dim List As String()
            List = Liste.ToArray

            Return List

        End Function

        'Fields
        Default Public Property Field(ByVal Name As String, Optional ByVal Type As Type = Nothing) As Object
            Get
                Dim t As Type
                If Type Is Nothing Then t = Me._Class.GetType Else t = Type
                ' An unknown name makes GetField return Nothing, and the chained GetValue then
                ' throws NullReferenceException.
                Return t.GetField(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetField).GetValue(Me._Class)
            End Get
            Set(value As Object)
                Dim t As Type
                If Type Is Nothing Then t = Me._Class.GetType Else t = Type
                t.GetField(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetField).SetValue(Me._Class, value)
            End Set
        End Property

        'Properties
        Public Property [Property](Name As String) As Object
            Get
                Dim t As Type = Me._Class.GetType
                ' GetGetMethod(True) also returns non-public accessors; a write-only property has
                ' no getter, so this call chain throws.
                Return t.GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetProperty).GetGetMethod(True).Invoke(Me._Class, {})
            End Get
            Set(value As Object)
                Dim t As Type = Me._Class.GetType
                Dim Params(0) As Object
                Params(0) = value
                ' The single-element array carries the new value as the setter's only argument.
                t.GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty).GetSetMethod(True).Invoke(Me._Class, Params)
            End Set

        End Property
        ''' <summary>
        ''' For indexed properties, Arguments carries the index values, and Type can name the
        ''' declaring type.
        ''' </summary>
        Public Property [Property](Name As String, ByVal Type As Type, ParamArray Arguments() As Object) As Object
            Get
                Dim t As Type
                If Type Is Nothing Then t = Me._Class.GetType Else t = Type
                Return t.GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetProperty).GetGetMethod(True).Invoke(Me._Class, Arguments)
            End Get
            Set(value As Object)
                Dim t As Type
                If Type Is Nothing Then t = Me._Class.GetType Else t = Type
                ' A setter takes the index arguments first and the value last, hence the value is
                ' concatenated onto the end of Arguments.
                t.GetProperty(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty).GetSetMethod(True).Invoke(Me._Class, Arguments.Concat({value}).ToArray)
            End Set
        End Property


        'Methods
        Public Function Method(ByVal Name As String, ParamArray Arguments As Object()) As Object
            ' GetMethod throws AmbiguousMatchException when the name matches several overloads,
            ' because no parameter types are given.
            Return Me._Class.GetType.GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.InvokeMethod).Invoke(Me._Class, Arguments)
        End Function
        ''' <summary>
        ''' The lookup runs on Type when given, but Invoke still uses the stored target, so that
        ''' target must be an instance of Type.
        ''' </summary>
        Public Function Method(ByVal Name As String, ByVal Type As Type, ParamArray Arguments() As Object) As Object
            Dim t As Type
            If Type Is Nothing Then t = Me._Class.GetType Else t = Type

            Return t.GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.InvokeMethod).Invoke(Me._Class, Arguments)
        End Function
    End Class

End Namespace
