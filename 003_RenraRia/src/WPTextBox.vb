Imports System.ComponentModel

Namespace RenraRia

    ''' <summary>
    ''' TextBox, die sich merkt, ob der Benutzer ihren Inhalt geändert hat (Dirty), und das mit ChangedColor anzeigt.
    ''' Data setzt den Text von außen, ohne ihn als geändert zu markieren. ValueChanged meldet jede Eingabe,
    ''' DataChanged den geänderten Text, sobald er übernommen wird (beim Verlassen oder mit LeaveAction).
    ''' </summary>
    <DefaultEvent("DataChanged")>
    Public Class WPTextBox
        Inherits TextBox

        Public Event DataChanged(ByVal sender As Control)
        Public Event ValueChanged(ByVal sender As Control)

        Private _Dirty As Boolean = False
        Private _Intern As Boolean = False
        Private _ChangedColor As Color = Color.Red
        Private _BaseColor As Color = SystemColors.WindowText
        Private _CommittedText As String = String.Empty
        Private _AutoCompleteActiveList As Boolean = False

        ''' <summary>
        ''' Farbe, die eine Änderung des Textes anzeigt.
        ''' </summary>
        <Category("Appearance"), Description("Farbe, die eine Änderung des Textes anzeigt."), DefaultValue(GetType(Color), "Red")>
        Public Property ChangedColor As Color
            Get
                Return _ChangedColor
            End Get
            Set(value As Color)
                _ChangedColor = value
                If _Dirty Then MyBase.ForeColor = _ChangedColor
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                If Not _Dirty Then _BaseColor = value
                MyBase.ForeColor = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, ob der Text seit dem letzten Setzen über Data geändert wurde.
        ''' </summary>
        <Browsable(False)>
        Public Property Dirty As Boolean
            Get
                Return _Dirty
            End Get
            Set(value As Boolean)
                _Dirty = value
                MyBase.ForeColor = If(_Dirty, _ChangedColor, _BaseColor)
                If Not _Dirty Then _CommittedText = Text
            End Set
        End Property

        ''' <summary>
        ''' Der Wert des Feldes: setzt den Text, ohne ihn als Änderung zu werten.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Data As String
            Get
                Return Text
            End Get
            Set(value As String)
                _Intern = True
                Try
                    Text = value
                Finally
                    _Intern = False
                End Try
                Dirty = False
            End Set
        End Property

        ''' <summary>
        ''' Legt fest, ob ein leeres Feld einen Hinweistext zeigen darf.
        ''' </summary>
        <Category("Appearance"), DefaultValue(False)>
        Public Property UseNoteText As Boolean

        ''' <summary>
        ''' Schlägt beim Tippen die Einträge aus AutoCompleteCustomSource vor.
        ''' </summary>
        <Category("Behavior"), DefaultValue(False)>
        Public Property AutoCompleteActiveList As Boolean
            Get
                Return _AutoCompleteActiveList
            End Get
            Set(value As Boolean)
                _AutoCompleteActiveList = value
                If value Then
                    AutoCompleteSource = AutoCompleteSource.CustomSource
                    AutoCompleteMode = AutoCompleteMode.SuggestAppend
                Else
                    AutoCompleteMode = AutoCompleteMode.None
                End If
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If _Intern Then Return
            If Not _Dirty Then
                _Dirty = True
                MyBase.ForeColor = _ChangedColor
            End If
            RaiseEvent ValueChanged(Me)
        End Sub

        ''' <summary>
        ''' Übernimmt den eingegebenen Text wie beim Verlassen des Feldes: ist er seit der letzten Übernahme
        ''' geändert, wird DataChanged ausgelöst.
        ''' </summary>
        Public Sub LeaveAction()
            If Not _Dirty OrElse String.Equals(Text, _CommittedText, StringComparison.Ordinal) Then Return
            _CommittedText = Text
            RaiseEvent DataChanged(Me)
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            LeaveAction()
            MyBase.OnLeave(e)
        End Sub

    End Class

End Namespace
