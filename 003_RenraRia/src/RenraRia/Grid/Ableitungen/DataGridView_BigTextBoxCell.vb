Namespace RenraRia.Grid.Ableitungen

    ''' <summary>
    ''' Repräsentiert eine Spalte in einem <see cref="System.Windows.Forms.DataGridView"/>.
    ''' </summary>
    Public Class DataGridView_BigTextBoxColumn
        Inherits DataGridViewColumn

        ''' <summary>
        ''' Initialisiert eine Instanz der <see cref="DataGridView_BigTextBoxColumn"/> Klasse.
        ''' </summary>
        Public Sub New()
            MyBase.New(New DataGridView_BigTextBoxCell())
        End Sub

        ''' <summary>
        ''' Ruft eine <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_BigTextBoxCell"/> ab.
        ''' </summary>
        ''' <value>Die <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_BigTextBoxCell"/> die standardmäßig verwendet werden soll.</value>
        ''' <returns>Die <see cref="System.Windows.Forms.DataGridView"/> vom Typ <see cref="DataGridView_BigTextBoxCell"/>, die standardmäßig verwendet wird.</returns>
        ''' <filterpriority>1</filterpriority>
        Overrides Property CellTemplate As DataGridViewCell
            Get
                Return MyBase.CellTemplate
            End Get
            Set(value As DataGridViewCell)
                If value IsNot Nothing AndAlso Not value.GetType().IsAssignableFrom(GetType(DataGridView_BigTextBoxCell)) Then
                    Throw New InvalidCastException("CellTemplate_must_be_a_DataTextBoxCell")
                End If
                MyBase.CellTemplate = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Repräsentiert eine Zelle in einem <see cref="System.Windows.Forms.DataGridView"/>.
    ''' </summary>
    Public Class DataGridView_BigTextBoxCell
        Inherits DataGridViewTextBoxCell


        Private _MultiLine As Boolean = True

        Private _Backup_AutoSizeRowsMode As DataGridViewAutoSizeRowsMode

        ''' <summary>
        ''' Initialisiert eine neue Instanz der <see cref="DataGridView_BigTextBoxCell"/> Klasse.
        ''' </summary>
        Public Sub New()
            Style.Format = String.Empty
        End Sub

        ''' <summary>
        ''' Initialisiert eine neue Instanz der <see cref="DataGridView_BigTextBoxCell"/> Klasse.
        ''' </summary>
        ''' <param name="multiline"><b>True</b>, wenn der Inhalt der <see cref="DataGridView_BigTextBoxColumn"/> verteilt auf mehrere Zeilen angezeigt werden soll, sonst <b>False</b>.</param>
        Public Sub New(ByVal multiline As Boolean)
            _MultiLine = multiline
        End Sub

        ''' <summary>
        ''' Initialisiert das Bearbeitungssteuerelement, das zum Bearbeiten einer Tabellenkalendertextfeldzelle verwendet wird.
        ''' </summary>
        ''' <param name="rowIndex">Der Zeilenindex der Tabellenkalendertextfeldzelle, die bearbeitet werden soll.</param>
        ''' <param name="initialFormattedValue">Ein <see cref="Object"/>, das den formatierten Wert der zu bearbeitenden Zelle enthält.</param>
        ''' <param name="dataGridViewCellStyle">Ein <see cref="DataGridViewCellStyle"/>, das die Formatierungs- und Stileinstellungen für die bearbeitete Zelle enthält.</param>
        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim ctrl = DirectCast(DataGridView.EditingControl, DataGridView_BigTextBoxEditingControl)
            If _MultiLine Then
                Dim dataGridView = ctrl.EditingControlDataGridView
                _Backup_AutoSizeRowsMode = dataGridView.AutoSizeRowsMode
                dataGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                dataGridView.AllowUserToResizeRows = False
                With dataGridView.Rows(ctrl.EditingControlRowIndex)
                    .Height += 100
                End With
            End If
            ctrl.Multiline = _MultiLine
            ctrl.Text = TryCast(Value, String)
        End Sub


        ''' <summary>
        ''' Ruft den Typ des Bearbeitungssteuerelements für die Zelle ab.
        ''' </summary>
        ''' <value>Ein <see cref="Type"/>, das das Bearbeitungssteuerelement für diese Zelle darstellt.</value>
        Public Overrides ReadOnly Property EditType As Type
            Get
                Return GetType(DataGridView_BigTextBoxEditingControl)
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


        ''' <summary>
        ''' Ruft einen Wert ab, der angibt, ob der Text, der untergebracht ist den Kontrollkasten verteilt über mehrere Zeilen oder in nur einer Linie gezeigt, oder legt diese fest.
        ''' </summary>
        ''' <value><b>True</b>, wenn der Text des <see cref="DataGridView_BigTextBoxCell"/> über mehrere Zeilen verteilt werden soll, sonst <b>False</b></value>
        Public Property MultiLine As Boolean
            Get
                Return _MultiLine
            End Get
            Set(value As Boolean)
                _MultiLine = value
            End Set
        End Property

    End Class
End Namespace
