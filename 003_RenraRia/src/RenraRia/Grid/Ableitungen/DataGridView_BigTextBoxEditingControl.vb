Imports System.ComponentModel
Imports System.Windows.Forms

Namespace RenraRia.Grid.Ableitungen

    ''' <summary>
    ''' Stellt die Funktionalität eines Bearbeitungssteueerlement zur Verfügung, das verwendet werden kann, um eine <see cref="System.Windows.Forms.DataGridViewTextBoxCell"/> zu bearbeiten
    ''' </summary>
    Friend Class DataGridView_BigTextBoxEditingControl
        Inherits TextBox
        Implements IDataGridViewEditingControl



#Region "Implements IDataGridViewEditingControl"

        ''' <summary>
        ''' Ruft den Wert der Zelle ab, oder legt diesen fest.
        ''' </summary>
        ''' <value>Der formatierte Wert der Zelle.</value>
        ''' <returns>Der formatierten Wert der Zelle oder <see cref="String"/>.<see cref="String.Empty">Empty</see>, wenn die tatsächlichen Werte der Zelle <b>Null</b> sind.</returns>
        Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
            Get
                Return Me.Text
            End Get
            Set(value As Object)
                Dim strValue As String = TryCast(value, String)
                If strValue IsNot Nothing Then

                    Me.Text = CStr(value)

                End If
            End Set
        End Property

        ''' <summary>
        ''' Ruft den formatierten Wert der Zelle ab.
        ''' </summary>
        ''' <param name="context">
        ''' Eine Bitkombination von <see cref="DataGridViewDataErrorContexts"/>-Werten, die angibt, warum der formatierte Wert der Zelle abgerufen wird.
        ''' </param>
        ''' <returns>Der formatierten Wert der Zelle oder <see cref="String"/>.<see cref="String.Empty">Empty</see>, wenn die tatsächlichen Werte der Zelle <b>Null</b> sind oder wenn <paramref name="context"/> unbekannt ist.</returns>
        Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As [Object] Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
            Return Me.Text
        End Function


        ''' <summary>
        ''' Wendet die für den Anzeigebereich der Zelle definierten <see cref="DataGridViewCellStyle"/> auf das Bearbeitungssteuerelement an.
        ''' </summary>
        ''' <param name="dataGridViewCellStyle">Ein <see cref="DataGridViewCellStyle"/>, das die anzuwendende Formatierung abfragt.</param>
        Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
            Me.Font = dataGridViewCellStyle.Font
            Me.ForeColor = dataGridViewCellStyle.ForeColor
            Me.BackColor = dataGridViewCellStyle.BackColor
        End Sub

        ''' <summary>
        ''' Ruft den <see cref="DataGridView"/> Zeilenindex der Zelle ab, die sich aktuell im Bearbeitungsmodus befindet, oder legt diesen fest.
        ''' </summary>
        ''' <value>Der Zeilenindex der Zelle, die aktuell im Bearbeitungsmodus ist.</value>
        ''' <returns>Der Zeilenindex der Zelle, die aktuell im Bearbeitungsmodus ist.</returns>
        Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
            Get
                Return _rowIndexNum
            End Get
            Set(value As Integer)
                _rowIndexNum = value
            End Set
        End Property

        ''' <summary>
        ''' Legt fest, ob das Bearbeitungssteuerelement das angegebene Schlüsselereignis behandelt.
        ''' </summary>
        ''' <param name="keyData">Ein <see cref="Keys"/>-Wert, der ein Tastatureingabeereignis darstellt, das von der <see cref="System.Windows.Forms.DataGridView"/> abgefragt wird.</param>
        ''' <param name="dataGridViewWantsInputKey">True, wenn die Tastatureingabetaste von <see cref="System.Windows.Forms.DataGridView"/> gewünscht wird, sonst false.</param>
        ''' <returns>Gibt true zurück, wenn die angegebenen Schlüsseleingaben als Eingabe vom Bearbeitungssteuerelement benötigt werden, andernfalls andernfalls false.</returns>
        Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
            Select Case keyData And Keys.KeyCode
                Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, _
                    Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp, _
                    Keys.Control Or Keys.Return, Keys.Enter, Keys.Escape
                    Return True
                Case Else
                    Return Not dataGridViewWantsInputKey
            End Select
        End Function

        ''' <summary>
        ''' Bereitet das aktuell ausgewählte Steuerelement zum Bearbeiten auf.
        ''' </summary>
        ''' <param name="selectAll">True, um den Abschnitt zu wählen, wenn die Zelle einen Eingabefokus erhält, so daß das gesamte Inhalt des Bearbeitungssteuerelements ausgewählt wird, sonst False.</param>
        Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
            If Me.Multiline = True Then
                Me.Top = 0
                Me.Left = 0
            End If


        End Sub

        ''' <summary>
        ''' Ruft einen Wert ab, der angibt, ob der Wert des Bearbeitungssteuerelement eine Neupositionierung bewursacht, oder legt diese fest.
        ''' </summary>
        ''' <value><b>True</b>, wenn eine Änderung des Wert des Bearbeitungssteuerelements eine Neupositionierung verursacht, sonst<b>False</b>.</value>
        ''' <returns>Immer<b>False</b>.</returns>
        ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Ruft das <see cref="System.Windows.Forms.DataGridView"/> ab, das das Bearbeitungssteuerelement enthält, oder legt dieses fest.
        ''' </summary>
        ''' <value>Die <see cref="System.Windows.Forms.DataGridView"/>, die das Bearbeitungssteuerelement enthält.</value>
        Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
            Get
                Return _dataGridViewControl
            End Get
            Set(value As DataGridView)
                _dataGridViewControl = value
                _BackupAutoSizeRowsMode = _dataGridViewControl.AutoSizeRowsMode
                _AllowUserToResizeRows = _dataGridViewControl.AllowUserToResizeRows
            End Set
        End Property

        ''' <summary>
        ''' Ruft einen Wert ab, der angibt, ob sich der Wert des Bearbeitungssteuerelement geändert hat oder legt diesen fest.
        ''' </summary>
        ''' <value><b>True</b> wenn sich der Wert des Bearbeitungssteuerelements geändert hat, sonst <b>False</b>.</value>
        Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
            Get
                Return _valueIsChanged
            End Get
            Set(value As Boolean)
                _valueIsChanged = value
            End Set
        End Property

        ''' <summary>
        ''' Ruft die Cursorart ab, die für das Bearbeitungssteuerelement verwendet wird.
        ''' </summary>
        ''' <value>Die vom Bearbeitungssteuerelement verwendete <see cref="Cursor"/>.</value>
        ''' <returns>Die verwendete <see cref="Cursor"/>, wenn der Mauszeiger über der Zelle des Bearbeitungssteuerelements steht.</returns>
        ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
            Get
                Return Me.Cursor
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Stellt die Koordinaten des oberen linken Eckpunkt des TextBox richtig ein.
        ''' </summary>
        Private Sub DataGridView_BigTextBoxEditingControl_Move(sender As Object, e As EventArgs) Handles Me.Move
            If Me.Multiline = True Then
                Me.Left = 0
                Me.Top = 0
            End If
        End Sub


        ''' <summary>
        ''' Meldet dem <see cref="System.Windows.Forms.DataGridView"/> jede Änderung des Textes, damit die Zelle geändert gilt.
        ''' </summary>
        Private Sub DataGridView_BigTextBoxEditingControl_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged
            If _dataGridViewControl Is Nothing Then Exit Sub
            _valueIsChanged = True
            _dataGridViewControl.NotifyCurrentCellDirty(True)
        End Sub

        ''' <summary>
        ''' Wird aufgerufen, wenn der Benutzer eine Taste drückt, die einen Wert in der Vorschau
        ''' anzeigen kann.
        ''' </summary>
        Private Sub DataGridView_BigTextBoxEditingControl_PreviewKeyDown( _
            ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) _
            Handles Me.PreviewKeyDown

            Select Case e.KeyData

                Case Keys.Enter

                    _valueIsChanged = True
                    _dataGridViewControl.NotifyCurrentCellDirty(True)
                    _dataGridViewControl.EndEdit()

            End Select

        End Sub

        ''' <summary>
        ''' Bewirkt die Auswahl des TextBox durch STRG + A, sowie das Drücken von Enter innerhalb des TextBox
        ''' </summary>
        Private Sub DataGridView_BigTextBoxEditingControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            Select Case e.KeyData

                Case Keys.Enter

                    e.Handled = True

                    e.SuppressKeyPress = True


                Case Keys.Escape

                    _valueIsChanged = False

                    _dataGridViewControl.NotifyCurrentCellDirty(False)

                    _dataGridViewControl.EndEdit()

                    e.Handled = True
                    e.SuppressKeyPress = True


                Case Keys.Control Or Keys.A

                    Me.SelectAll()
                    e.Handled = True
                    e.SuppressKeyPress = True


            End Select


        End Sub

        Private Sub DataGridViewControl_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles _dataGridViewControl.CellEndEdit
            Dim multiline As Boolean
            Dim cellRowIndex As Integer = e.RowIndex
            Dim HeaderRowIndex = -1

            If cellRowIndex = HeaderRowIndex Then
                Exit Sub
            End If

            Dim cellColumnIndex As Integer = e.ColumnIndex
            Dim HeaderColumnIndex = -1

            If cellColumnIndex = HeaderColumnIndex Then
                Exit Sub
            End If

            Dim dgv = DirectCast(sender, DataGridView)


            ' test, if the cell is type of BigTextBoxCell
            Dim Cell = TryCast(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridView_BigTextBoxCell)

            If Cell IsNot Nothing Then

                ' Ist MultiLine ausgewählt?
                multiline = (DirectCast(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridView_BigTextBoxCell)).MultiLine

                ' If Multiline is True, we restore the height and the settings of the rows
                If multiline Then
                    With dgv.Rows(_rowIndexNum)
                        .Height -= 100
                    End With
                    dgv.AutoSizeRowsMode = _BackupAutoSizeRowsMode
                    dgv.AllowUserToResizeRows = _AllowUserToResizeRows
                    dgv.AutoResizeRows()
                End If

            End If

            dgv = Nothing

        End Sub

        Private Sub DataGridView_BigTextBoxEditingControl_Resize(sender As Object, e As EventArgs) Handles Me.Resize
            If Me.Multiline = True Then
                Me.Left = 0
                Me.Top = 0
            End If
        End Sub


        Private _valueIsChanged As Boolean = False
        Private WithEvents _dataGridViewControl As Windows.Forms.DataGridView
        Private _rowIndexNum As Integer
        Private _BackupAutoSizeRowsMode As DataGridViewAutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        Private _AllowUserToResizeRows As Boolean = True

        ''' <summary>
        ''' Initialisiert eine Instanz der <see cref="DataGridView_BigTextBoxEditingControl"/> Klasse.
        ''' </summary>
        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            AcceptsTab = True
            WordWrap = True
            ScrollBars = ScrollBars.Both

        End Sub
    End Class
End Namespace
