Namespace RenraRia.HTML

    <Diagnostics.DebuggerDisplay("HTML.TagProperty: {_name}")>
    Public Class TagProperty
        Protected _Name As String
        Protected _Value As String
        Protected _Delimiter As String
        ''' <summary>
        ''' Initializes a new <see cref="TagProperty"/> class.
        ''' </summary>
        ''' <param name="TagContent">The text for this tag property that
        ''' will be parsed to set the Name and Value properties.</param>
        Public Sub New(ByVal TagContent As String)
            _Delimiter = "#"
            DeconstructTagProperty(TagContent, _Name, _Value, _Delimiter)
        End Sub
        ''' <summary>
        ''' Initializes a new <see cref="TagProperty"/> class.
        ''' </summary>
        ''' <param name="Name">The property name.</param>
        ''' <param name="Value">The property value.</param>
        Public Sub New(ByVal Name As String, ByVal Value As String)
            _Delimiter = "#"
            _Name = Name
            _Value = Value
        End Sub

        Protected Shared Sub DeconstructTagProperty(ByVal Text As String,
                                                    ByRef Name As String,
                                                    ByRef Value As String,
                                                    ByRef Delim As String)
            Dim Q1 As Integer = Text.IndexOf("="c)
            Dim QM1 As Integer = -1

            If Q1 = QM1 Then
                '***** No = character found.
                Name = Text.Trim({ChrW(9), " "c})
                Value = ""
                Delim = ""
                Exit Sub
            End If

            '***** Get property name.
            Name = Text.Substring(0, Q1).Trim({ChrW(9), " "c, ChrW(13), ChrW(10)})

            '***** Get property value.
            Dim T As String = Text.Substring(Q1 + 1).Trim({ChrW(9), " "c, ChrW(13), ChrW(10)})

            If T.StartsWith("#") = True Then
                '***** Handle delimiting between the property value and other properties by a hash (#).
                Delim = "#"
                If T.EndsWith("#") Then
                    Value = T.Substring(1, T.Length - 2)
                Else
                    Value = T.Substring(1, T.Length - 1)
                End If
            ElseIf T.StartsWith("&") = True Then
                '***** Handle delimiting between the property value and other properties by an ampersand (&).
                Delim = "&"
                If T.EndsWith("&") Then
                    Value = T.Substring(1, T.Length - 2)
                Else
                    Value = T.Substring(1, T.Length - 1)
                End If
            Else
                '***** Any other delimiting character that is before another property name
                '***** we cannot detect at this stage.
                Delim = ""
            End If
        End Sub
        ''' <summary>
        ''' Gets or sets the property name and value in one string containing its name and
        ''' value separated by an "less than" character.
        ''' </summary>
        Public Property Content() As String
            Get
                If String.IsNullOrWhiteSpace(_Value) Then
                    Return _Name
                Else
                    Return _Name & "<" & _Delimiter & _Value & _Delimiter
                End If
            End Get
            Set(ByVal value As String)
                DeconstructTagProperty(value, _Name, _Value, _Delimiter)
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the property name.
        ''' </summary>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets the property value.
        ''' </summary>
        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal value As String)
                _Value = value
            End Set
        End Property
        ''' <summary>
        ''' Gets the property delimiter.
        ''' Can be a hash sign, an ampersand or empty.
        ''' </summary>
        Public Property Delimiter() As String
            Get
                Return _Delimiter
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    value = ""
                End If

                _Delimiter = value
            End Set
        End Property
    End Class

End Namespace
