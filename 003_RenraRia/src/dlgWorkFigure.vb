Public Class dlgWorkFigure

  ''' <summary>
  ''' Speichert den Namen der Schriftart, die beim Laden des Dialogs
  ''' in der Liste ausgewählt werden soll.
  ''' </summary>
  Protected _StartFontName As String = Nothing

  ''' <summary>
  ''' Initialisiert eine neue Instanz der dlgWorkFigure-Klasse.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

#Region " Eigenschaften und Buttons mit ihren Routinen "

  Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

    DialogResult = DialogResult.OK
    Me.Close()

  End Sub

  Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

    DialogResult = DialogResult.Cancel
    Me.Close()

  End Sub

  ''' <summary>
  ''' Holt oder setzt den Namen der Schriftart, die in der cmbFont-Combobox ausgewählt ist.
  ''' Ist die Liste noch leer, wird der Name gespeichert und beim Laden ausgewählt.
  ''' </summary>
  ''' <returns>
  ''' Der Name der ausgewählten Schriftart oder ein fester Ersatzwert,
  ''' wenn kein Item in der Liste selektiert ist.
  ''' </returns>
  Public Property FontName() As String
    Get
      Dim m_Index As Integer = Me.cmbFont.SelectedIndex

      If m_Index = -1 Then
        Return "DŶɪͣѭ"
      End If
      Return CType(Me.cmbFont.SelectedItem, FontFamily).Name
    End Get
    Set(ByVal value As String)
      If Me.cmbFont.Items.Count > 0 Then
        Me.cmbFont.SelectedIndex = Me.cmbFont.FindString(value)
      Else
        _StartFontName = value
      End If
    End Set

  End Property

  ''' <summary>
  ''' Holt oder setzt die Schriftgröße, die im numFontSize-NumericUpDown angezeigt wird.
  ''' </summary>
  ''' <value>
  ''' Die Schriftgröße in Punkten.
  ''' </value>
  ''' <returns>
  ''' Die Schriftgröße in Punkten (pt).
  ''' </returns>
  Public Property FontSize() As Single
    Get
      Return Me.numFontSize.Value
    End Get
    Set(ByVal Value As Single)
      Me.numFontSize.Value = CDec(Value)
    End Set
  End Property

  ''' <summary>
  ''' Holt oder setzt die Liniendicke, die im numFrameThickness-NumericUpDown angezeigt wird.
  ''' </summary>
  ''' <value>
  ''' Die Breite in Punkten (pt).
  ''' </value>
  ''' <returns>
  ''' Die Breite in Punkten (pt).
  ''' </returns>
  Public Property LineWidth() As Single
    Get
      Return Me.numFrameThickness.Value
    End Get
    Set(ByVal Value As Single)
      Me.numFrameThickness.Value = CDec(Value)
    End Set
  End Property

#End Region

#Region " Zeichnen der Combobox cmbFont"

  ''' <summary>
  ''' Füllt die cmbFont-Combobox mit den verfügbaren Schriftarten.
  ''' </summary>
  ''' <param name="e">Ein Übergabeparameter.</param>
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)

    With Me.cmbFont
      Try
        .BeginUpdate()
        .Items.Clear()
        .Items.AddRange(FontFamily.Families)

        If String.IsNullOrEmpty(_StartFontName) Then
          _StartFontName = ""
        End If
        Dim i As Integer
        For i = 0 To .Items.Count - 1
          If (CType(Me.cmbFont.Items.Item(i), FontFamily).Name = _StartFontName) Then
            .SelectedIndex = i
            Exit For
          End If
        Next i
      Finally
        .EndUpdate()
      End Try
    End With

  End Sub

  ''' <summary>
  ''' Zeichnet die Items in der Combobox.
  ''' </summary>
  ''' <param name="sender">Sender-Objekt</param>
  ''' <param name="e">Ein Übergabeparameter.</param>
  Private Sub cmbFont_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cmbFont.DrawItem

    e.DrawBackground()

    If (e.Index = -1) Then
      Exit Sub
    End If

    Dim fontFamily As FontFamily = CType(cmbFont.Items(e.Index), FontFamily)

    Try
      Using itemFont As Font = New Font(fontFamily.Name, Me.Font.Size)
        TextRenderer.DrawText(e.Graphics, fontFamily.Name, itemFont, e.Bounds, cmbFont.ForeColor, TextFormatFlags.VerticalCenter)
      End Using
    Catch
      TextRenderer.DrawText(e.Graphics, fontFamily.Name, e.Font, e.Bounds, cmbFont.ForeColor, TextFormatFlags.VerticalCenter)
    End Try
  End Sub

  ''' <summary>
  ''' Zeichnet das oberste Item in der Combobox.
  ''' </summary>
  ''' <param name="sender">Sender-Objekt</param>
  ''' <param name="e">Ein Übergabeparameter.</param>
  Private Sub cmbFont_DrawMainItem(sender As Object, e As WPComboBox.DrawMainItemEventArgs) Handles cmbFont.DrawMainItem

    If e.Index = -1 Then
      Return
    End If

    Dim fontFamily As FontFamily = CType(cmbFont.Items(e.Index), FontFamily)
    TextRenderer.DrawText(e.Graphics, fontFamily.Name, e.Font, e.Bounds, cmbFont.ForeColor, TextFormatFlags.VerticalCenter)
    e.Handled = True

  End Sub

#End Region

End Class
