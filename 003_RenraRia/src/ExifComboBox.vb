Imports RenraRia.Picture

''' <summary>
''' Auswahlliste für einen Exif-Eintrag mit festen Werten (z. B. das Belichtungsprogramm): zeigt den
''' Eintrag von ExifTag aus ExifInfo als gewählten Listeneintrag und schreibt eine neue Auswahl in den
''' Eintrag zurück. Die Farbe zeigt, ob der Eintrag im Bild vorhanden ist (wie ExifTextBox).
''' </summary>
Public Class ExifComboBox
    Inherits WPComboBox

    ''' <summary>Listeneintrag: Data ist der Wert im Exif-Eintrag, Display der angezeigte Text.</summary>
    Public Class ListItemString
        Public Property Data As Object
        Public Property Display As String

        Public Overrides Function ToString() As String
            Return If(Display, If(Data Is Nothing, "", Data.ToString))
        End Function
    End Class

    Public Event ValueChanged()

    Private _Tiff As Tiff
    Private _ExifTag As ExifTag
    Private _ReadOnly As Boolean
    Private _Intern As Boolean
    Private _ForeColorExist As Color = Color.Green
    Private _ForeColorNoExist As Color = Color.Red

    ''' <summary>Stelle im Wert, wenn der Eintrag mehrere Werte hat (-1: der ganze Wert).</summary>
    Public Property ArrayIndex As Integer = -1

    ''' <summary>Trenner der Werte, wenn der Eintrag mehrere Werte hat und ArrayIndex -1 ist.</summary>
    Public Property Delimiter As String

    ''' <summary>Werte der Listeneinträge nach ihrer Reihenfolge, wo ein Eintrag selbst keinen Wert trägt.</summary>
    Public Property Values As String()

    Public Property ExifInfo As Tiff
        Get
            Return _Tiff
        End Get
        Set(value As Tiff)
            _Tiff = value
            ExifUpdate()
        End Set
    End Property

    Public Property ExifTag As ExifTag
        Get
            Return _ExifTag
        End Get
        Set(value As ExifTag)
            _ExifTag = value
            ExifUpdate()
        End Set
    End Property

    Public Shadows Property [ReadOnly] As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(value As Boolean)
            _ReadOnly = value
        End Set
    End Property

    Public Property ForeColorByTagExists As Color
        Get
            Return _ForeColorExist
        End Get
        Set(value As Color)
            _ForeColorExist = value
            ExifUpdate()
        End Set
    End Property

    Public Property ForeColorByTagDoesNotExist As Color
        Get
            Return _ForeColorNoExist
        End Get
        Set(value As Color)
            _ForeColorNoExist = value
            ExifUpdate()
        End Set
    End Property

    ' Der Wert eines Listeneintrags als Text
    Private Function ItemValue(ByVal Index As Integer) As String
        Dim Item As ListItemString = TryCast(Items(Index), ListItemString)
        If Item IsNot Nothing AndAlso Item.Data IsNot Nothing Then Return Item.Data.ToString
        If Values IsNot Nothing AndAlso Index < Values.Length Then Return Values(Index)
        Return Index.ToString
    End Function

    Private Function FindTag(ByRef Parent As IFD) As IFDTag
        Parent = Nothing
        If _Tiff Is Nothing Then Return Nothing
        Dim Position As IFDPos = IFDTag.ParentIFD(_ExifTag)
        If CInt(Position) = -1 Then Position = IFDPos.Page0
        Parent = _Tiff.GetIFDByDef(Position)
        If Parent Is Nothing Then Return Nothing
        Return Parent.Tag(_ExifTag)
    End Function

    Private Sub ExifUpdate()
        _Intern = True
        Try
            Dim Parent As IFD = Nothing
            Dim Tag As IFDTag = FindTag(Parent)
            SelectedIndex = -1
            If Tag Is Nothing OrElse Tag.Value Is Nothing Then
                MyBase.ForeColor = If(_Tiff Is Nothing, Control.DefaultForeColor, _ForeColorNoExist)
                Return
            End If
            Dim Value As String
            If TypeOf Tag.Value Is Array Then
                Dim Parts As New List(Of String)
                For Each Part As Object In DirectCast(Tag.Value, Array)
                    Parts.Add(CStr(Part))
                Next
                Value = If(ArrayIndex >= 0 AndAlso ArrayIndex < Parts.Count, Parts(ArrayIndex), String.Join(If(Delimiter, " "), Parts.ToArray))
            Else
                Value = CStr(Tag.Value).TrimEnd(ChrW(0))
            End If
            For i As Integer = 0 To Items.Count - 1
                If ItemValue(i) = Value Then
                    SelectedIndex = i
                    Exit For
                End If
            Next
            If SelectedIndex = -1 Then Text = Value
            MyBase.ForeColor = _ForeColorExist
        Finally
            _Intern = False
        End Try
    End Sub

    ' Eine Auswahl durch den Benutzer wird in den Exif-Eintrag geschrieben.
    Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
        MyBase.OnSelectionChangeCommitted(e)
        If _Intern OrElse _Tiff Is Nothing OrElse SelectedIndex < 0 Then Return
        If _ReadOnly Then
            ExifUpdate()
            Return
        End If
        Dim Parent As IFD = Nothing
        Dim Tag As IFDTag = FindTag(Parent)
        If Parent Is Nothing Then Return
        Dim NewValue As UShort
        If Not UShort.TryParse(ItemValue(SelectedIndex), NewValue) Then Return
        If Tag Is Nothing Then
            Parent.TagAdd(_ExifTag, NewValue)
        Else
            Tag.Value = NewValue
        End If
        MyBase.ForeColor = _ForeColorExist
        RaiseEvent ValueChanged()
    End Sub

End Class
