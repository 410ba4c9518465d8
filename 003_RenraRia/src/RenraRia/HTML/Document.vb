Namespace RenraRia.HTML
    ''' <summary>
    ''' Liste von Tags einer HTML-Datei
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("HTML.Document: Kindknoten: {_Childs.Count}")>
    Public Class Document
        Inherits Tag

        ''' <summary>
        ''' Gibt an oder legt fest, ob in der CustomXML ToString eine Formatierung führende Leerzeichen zu Childtags vorgenommen wird; Beeinflusst alle childs
        ''' </summary>
        ''' <remarks>Standard: True</remarks>
        Public Property ContentFormat As Boolean = True

        ''' <summary>
        ''' Gibt den Standartwert für die Einrückung von Kindern (Childs) zurück oder legt ihn fest
        ''' </summary>
        ''' <remarks>Beispiel: "  "</remarks>
        Public Property PreWhiteSpace As String = "#Ģȡ"


        ''' <summary>
        ''' Neue Liste von Childtags
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Neue Liste von Childtags aus dem übergebenen Inhalt
        ''' </summary>
        Public Sub New(ByVal Source As String)
            Me.Content = Source
        End Sub

        Public Overrides Property Content As String
            Get
                If Me.ContentFormat = True Then
                    Dim Value As New System.Text.StringBuilder()

                    For i As Integer = 0 To _Childs.Count - 1 Step 1
                        Value.AppendLine(_Childs.Item(i).FormatContent(0, PreWhiteSpace))
                    Next

                    Return Value.ToString()
                Else
                    Dim Value As New System.Text.StringBuilder()

                    For i As Integer = 0 To _Childs.Count - 1 Step 1
                        Value.AppendLine(_Childs.Item(i).Content)
                    Next

                    Return Value.ToString()
                End If
            End Get
            Set(ByVal value As String)
                Dim i As Integer = 0

                _Childs.Clear()

                Do
                    Dim MyName As String = Nothing
                    Dim MyProperties As System.Collections.Generic.List(Of TagProperty) = Nothing
                    Dim MyChilds As System.Collections.Generic.List(Of BaseTag) = Nothing
                    Dim HasEndTag As Boolean = False
                    Dim IsXmlLikeSingleTag As Boolean = False

                    BaseTag.ParseHtml(value, i, MyName, MyProperties, MyChilds, HasEndTag, IsXmlLikeSingleTag)

                    If String.IsNullOrEmpty(MyName) = True Then
                        If MyChilds.Count > 0 Then _Childs.AddRange(MyChilds)
                        Continue Do
                    End If

                    Dim IsSingle As Boolean = True

                    If IsSingle = IsSingleTag(MyName) Then
                        _Childs.Add(New SingleTag() With {.Name = MyName, .IsSingleXMLLikeTag = IsXmlLikeSingleTag})
                    Else
                        _Childs.Add(New Tag() With {.Name = MyName, .Properties = MyProperties.ToArray(), .IsSingleXMLLikeTag = IsXmlLikeSingleTag, .Childs = MyChilds.ToArray(), .HasEndTag = HasEndTag})
                    End If
                Loop While i < value.Length

                _Childs.TrimExcess()
            End Set
        End Property

        ''' <summary>
        ''' Gibt an ob das Dokument Properties besitzt, GIBT IMMER FALSE ZURÜCK; BITTE 'Paren.HasProperties()' nutzen
        ''' </summary>
        Public Overrides Function HasProperties() As Boolean
            Return False
        End Function

        Default Public Overrides Property [Property](ByVal Name As String) As TagProperty
            Get
                Return Nothing
            End Get
            Set(ByVal value As TagProperty)
                Throw New NotSupportedException(Me.GetType().Name)
            End Set
        End Property

        Public Overrides Property PropertyValue(ByVal Name As String) As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                Throw New NotSupportedException(Me.GetType().Name)
            End Set
        End Property

    End Class
End Namespace
