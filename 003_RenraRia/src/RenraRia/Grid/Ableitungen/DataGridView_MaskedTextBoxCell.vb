Namespace RenraRia.Grid.Ableitungen

    ''' <summary>
    ''' Repräsentiert eine Spalte in einem <see cref="System.Windows.Forms.DataGridView"/>.
    ''' </summary>
    Public Class DataGridView_MaskedTextBoxColumn
        Inherits DataGridViewColumn

        ''' <summary>
        ''' Initialisiert eine Instanz der <see cref="DataGridView_MaskedTextBoxColumn"/> Klasse.
        ''' </summary>
        Public Sub New()
            MyBase.New(New DataGridView_MaskedTextBoxCell())
        End Sub

        ''' <summary>
        ''' Ruft eine <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_MaskedTextBoxCell"/> ab.
        ''' </summary>
        ''' <value>Die <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_MaskedTextBoxCell"/> die standardmäßig verwendet werden soll.</value>
        ''' <returns>Die <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_MaskedTextBoxCell"/>, die standardmäßig verwendet wird.</returns>
        ''' <filterpriority>1</filterpriority>
        Overrides Property CellTemplate As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(value As DataGridViewCell)
                If value IsNot Nothing AndAlso Not value.GetType().IsAssignableFrom(GetType(DataGridView_MaskedTextBoxCell)) Then
                    Throw New InvalidCastException("CellTemplate_must_be_a_DataGridView_MaskedTextBoxCell")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Repräsentiert eine Zelle in einem <see cref="System.Windows.Forms.DataGridView"/>.
    ''' </summary>
    Public Class DataGridView_MaskedTextBoxCell
        Inherits DataGridViewTextBoxCell

        ''' <summary>
        ''' Initialisiert eine neue Instanz der <see cref="DataGridView_MaskedTextBoxCell"/> Klasse.
        ''' </summary>
        Public Sub New()
            Style.Format = String.Empty
        End Sub

        ''' <summary>
        ''' Initialisiert eine neue Instanz der <see cref="DataGridView_MaskedTextBoxCell"/> Klasse.
        ''' </summary>
        Public Sub New(ByVal format As String)
            Style.Format = format
        End Sub

        ''' <summary>
        ''' Initialisiert das Bearbeitungssteuerelement, das zum Bearbeiten einer Tabellenkalendertextfeldzelle verwendet wird.
        ''' </summary>
        ''' <param name="rowIndex">Der Zeilenindex der Tabellenkalendertextfeldzelle, die bearbeitet werden soll.</param>
        ''' <param name="initialFormattedValue">Ein <see cref="Object"/>, das den formatierten Wert der zu bearbeitenden Zelle enthält.</param>
        ''' <param name="dataGridViewCellStyle">Ein <see cref="DataGridViewCellStyle"/>, das die Formatierungs- und Stileinstellungen für die bearbeitete Zelle enthält.</param>
        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim ctrl = DirectCast(DataGridView.EditingControl, DataGridView_MaskedTextBoxEditingControl)
            ctrl.Mask = Me.Style.Format
            ctrl.Text = TryCast(Value, String)
        End Sub


        ''' <summary>
        ''' Ruft den Typ des Bearbeitungssteuerelements für die Zelle ab.
        ''' </summary>
        ''' <value>Ein <see cref="Type"/>, das das Bearbeitungssteuerelement für diese Zelle darstellt.</value>
        Public Overrides ReadOnly Property EditType As Type
            Get
                Return GetType(DataGridView_MaskedTextBoxEditingControl)
            End Get
        End Property

        ''' <summary>
        ''' Ruft den Typ von Zellenwerten ab.
        ''' </summary>
        ''' <value>Die <see cref="System.Type"/> von Zellenwerten.</value>
        Overrides ReadOnly Property ValueType As Type
            Get
                Return GetType(System.String)
            End Get
        End Property


        ''' <summary>
        ''' Ruft den Standardwert für eine neue Zelle ab, die mit einer Tabellenkalendertextfeldzelle verbunden ist.
        ''' </summary>
        ''' <value>Das als Standardwert für eine neue Zelle verwendete Objekt.</value>
        Public Overrides ReadOnly Property DefaultNewRowValue As Object
            Get
                ' Der Standardwert für neue Zeilen ist eine leere Zeichenfolge (""), kein
                ' Nullverweis.
                Return String.Empty
            End Get
        End Property

    End Class
End Namespace
