Imports System.ComponentModel

Namespace RenraRia.Grid

    Public Class RatingCell

        Inherits System.Windows.Forms.DataGridViewCell

        Sub New()
            MyBase.New()
        End Sub

        Sub New(ByVal stars As Integer, ByVal BFace As Boolean, ByVal BColor As Color)
            MyBase.New
            _Stars = stars
            _ButtonFace = BFace
            _StarColor = BColor
        End Sub

        Public Overrides Function Clone() As Object
            Dim c As RatingCell = DirectCast(MyBase.Clone(), RatingCell)
            c._Stars = _Stars
            c._ButtonFace = _ButtonFace
            c._StarColor = _StarColor
            c._ValueType = _ValueType
            Return c
        End Function

        Private WithEvents _Rating As RatingEditingColumn



        Private WithEvents _Panel As Panel

        Public Event DataChanged(ByVal sender As Control)
        Public Event ValueChanged(ByVal sender As Control)

        <Category("Appearance"),
        Description("Farbe der Bewertungssterne"),
        DefaultValue("Gold")>
        Public Overloads Property StarColor() As Color
            Get
                Return _StarColor
            End Get
            Set(ByVal value As Color)
                _StarColor = value
            End Set
        End Property
        Private _ButtonFace As Boolean = False
        <Category("Appearance"),
        DefaultValue("False"),
        Description("Hintergrundtyp")>
        Public Overloads Property ButtonFace() As Boolean
            Get
                Return _ButtonFace
            End Get
            Set(ByVal value As Boolean)
                _ButtonFace = value
            End Set
        End Property
        Private _Stars As Integer = 5
        <Category("Appearance"),
        DefaultValue("5"),
        Description("Anzahl der Bewertungssterne")>
        Public Overloads Property StarsCount As Integer
            Get
                Return _Stars

            End Get
            Set(ByVal value As Integer)
                _Stars = value
            End Set
        End Property


        Public Overrides Property [ReadOnly]() As Boolean
            Get
                Return (DirectCast(MyBase.[ReadOnly], Boolean))
            End Get
            Set(ByVal value As Boolean)
                MyBase.[ReadOnly] = value
            End Set
        End Property

        ' Override the InitializeEditingControl method so that the value
        ' is set before the editing control is shown. This ensures
        ' that no flickering occurs.
        Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, _
            ByVal initialFormattedValue As Object, _
            ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)

            ' Set the value of the editing control to the current cell value.
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
               dataGridViewCellStyle)

            ' Store a reference to the editing control
            Me._Rating = CType(Me.DataGridView.EditingControl(), RatingEditingColumn)
            With _Rating
                .BorderStyle = BorderStyle.None
                .StarsCount = _Stars
                .ButtonBackground = _ButtonFace
                .BackColor = dataGridViewCellStyle.BackColor
                .ForeColor = dataGridViewCellStyle.ForeColor
                .StarColor = _StarColor
                .InnerPointsDivisor = 2.5
                .ValueType = _ValueType
                .Padding = New Padding(1, 0, 1, 0)

                Select Case dataGridViewCellStyle.Alignment
                    Case DataGridViewContentAlignment.TopLeft,
                         DataGridViewContentAlignment.MiddleLeft,
                         DataGridViewContentAlignment.BottomLeft
                        .Alignment = HorizontalAlignment.Left

                    Case DataGridViewContentAlignment.BottomCenter,
                         DataGridViewContentAlignment.MiddleCenter,
                         DataGridViewContentAlignment.TopCenter,
                         DataGridViewContentAlignment.NotSet
                        .Alignment = HorizontalAlignment.Center

                    Case DataGridViewContentAlignment.TopRight,
                            DataGridViewContentAlignment.MiddleRight,
                            DataGridViewContentAlignment.BottomRight
                        .Alignment = HorizontalAlignment.Right

                End Select

                If _
                    Value Is Nothing Then
                    .Rating = 0

                Else
                    If _
                  IsNumeric(Value) Then
                        Select Case True
                            Case Me._ValueType.Equals(GetType(Int32))
                                .Rating = Value
                            Case Me._ValueType.Equals(GetType(Double))
                                .RatingPercent = Value
                        End Select
                    Else
                        .Rating = 0
                    End If


                End If


            End With
        End Sub

        ' Restore the normal appearance.
        Public Overrides Sub DetachEditingControl()
            Me._Rating = Nothing
            Me._Panel = Nothing
            MyBase.DetachEditingControl()
        End Sub

        Public Overrides ReadOnly Property FormattedValueType() As Type
            Get
                ' Return the type of the value that this cell contains.
                Return Me._ValueType
            End Get
        End Property

        Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, _
            ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
            ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, _
            ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object

            ' The formatted value type is the same as the cell value type
            ' so no parsing is necessary.
            Return (formattedValue)


        End Function


        Public Overrides ReadOnly Property EditType() As Type
            Get
                ' Return the type of the editing contol that this cell uses.
                Return GetType(RatingEditingColumn)

            End Get
        End Property


        ' Only getFormattedValue (which is used to format the
        ' display of the value when the control is not in edit mode.)
        Protected Overrides Function GetFormattedValue(
        ByVal value As Object, _
        ByVal rowIndex As Integer, _
        ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
        ByVal valueTypeConverter As System.ComponentModel.TypeConverter, _
        ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, _
        ByVal [context] As System.Windows.Forms.DataGridViewDataErrorContexts) As Object

            ' The value type is the same as the formatted value type so no
            ' additional processing is required.
            If IsNumeric(value) Then
                Select Case True
                    Case Me._ValueType.Equals(GetType(Int32))
                        Return (CType(value, Integer))
                    Case Me._ValueType.Equals(GetType(Double))
                        Return (CType(value, Double))
                    Case Else
                        Return (0)
                End Select

            ElseIf value Is Nothing Then
                Return (0)

            Else
                Return (0)

            End If


        End Function

        Public Overrides Property ValueType() As Type
            Get
                Return Me._ValueType
            End Get
            Set(ByVal value As Type)

                Dim hh As Boolean = True
                Select Case hh
                    Case value.Equals(GetType(Int32))
                        Me._ValueType = value

                    Case value.Equals(GetType(Double))
                        _ValueType = value

                    Case Else
                        Throw New InvalidCastException("Type must be Int32 or Double")

                End Select
            End Set
        End Property
        Private _ValueType As Type = GetType(Int32)

        Public Overrides ReadOnly Property DefaultNewRowValue() As Object
            Get
                ' Use zero as the default value.
                Return (0)

            End Get
        End Property

        Private _StarColor As Color = Color.Gold

        Protected Overrides Sub Paint(
            ByVal graphics As System.Drawing.Graphics, _
            ByVal clipBounds As System.Drawing.Rectangle, _
            ByVal cellBounds As System.Drawing.Rectangle, _
            ByVal rowIndex As Integer, _
            ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
            ByVal value As Object, _
            ByVal formattedValue As Object, _
            ByVal errorText As String, _
            ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
            ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
            ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

            ' Set clientRect to the CellBounds but account for the border (only left and top) of the control - Otherwise corners don't draw correctly.
            Dim clientRect As Rectangle = cellBounds
            Dim aRect As Rectangle = cellBounds
            aRect.Offset(-1, -1)


            clientRect.Offset(0, -1)
            clientRect.Width += 2
            clientRect.Height += 1

            ' Set the backcolor to the SelectionBackColor if the cell is selected or if the row is selected
            Dim backcolor As Color
            Select Case True
                Case (cellState And DataGridViewElementStates.Selected) <> 0
                    backcolor = cellStyle.SelectionBackColor
                Case Else
                    backcolor = cellStyle.BackColor
            End Select

            ' Set clip so nothing will paint outside our cells bounds
            Dim gwContainer As System.Drawing.Drawing2D.GraphicsContainer = graphics.BeginContainer()


            aRect.Y += 1
            aRect.Height += 1
            graphics.SetClip(aRect)
            aRect.Y -= 1
            aRect.Height -= 1

            ' Set the HAlignment
            Dim HAlign As HorizontalAlignment

            Select Case cellStyle.Alignment
                Case DataGridViewContentAlignment.TopRight,
                DataGridViewContentAlignment.BottomRight,
                DataGridViewContentAlignment.MiddleRight
                    HAlign = HorizontalAlignment.Right

                Case DataGridViewContentAlignment.TopCenter,
                 DataGridViewContentAlignment.BottomCenter,
                 DataGridViewContentAlignment.MiddleCenter,
                 DataGridViewContentAlignment.NotSet
                    HAlign = HorizontalAlignment.Center

                Case DataGridViewContentAlignment.BottomLeft,
                     DataGridViewContentAlignment.MiddleLeft,
                     DataGridViewContentAlignment.TopLeft
                    HAlign = HorizontalAlignment.Left

            End Select

            ' Handle any paint parts the DataGridView has passed to this cell.
            Dim whichOnes As Boolean = ((paintParts And (DataGridViewPaintParts.Background _
                            Or DataGridViewPaintParts.ContentBackground)) <> Nothing)

            'Draw the control core on the specified graphics
            Rating.OpenPaint(graphics, formattedValue, True, _Stars, 5, _StarColor, cellStyle.ForeColor, backcolor, _ButtonFace, clientRect, 2.5, BorderStyle.None, New Padding(1), HAlign, whichOnes)

            ' Draw the cell border only if requested to by the gridview (Thats the paintpart value)
            'Disable additional Drawings
            paintParts = (DataGridViewPaintParts.Border Or DataGridViewPaintParts.ErrorIcon _
                Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)

            ' Draw the cell rectangle unless the grid has no cell borders
            If (Me.DataGridView.CellBorderStyle <> DataGridViewCellBorderStyle.None) Then
                'Paint the border
                Using cellBrush As Pen = New Pen(Me.DataGridView.GridColor)
                    graphics.DrawRectangle(cellBrush, aRect)
                End Using
            End If

            ' Make sure nothing paints outside the cell bounds (ie. its better that a portion of the star is cut off if the fontsize is large, than it
            ' overlaps a neighboring cell)
            graphics.EndContainer(gwContainer)

            'Paint the CellBorder peroperties
            PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)

            ' Let DataGridViewCell handle the rest of the paint parts
            MyBase.Paint(graphics, clipBounds, cellBounds, _
                rowIndex, cellState, value, _
                formattedValue, errorText, _
                cellStyle, advancedBorderStyle, _
                paintParts)



        End Sub

        Public Overrides Function KeyEntersEditMode(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
            If (((e.KeyData >= Keys.D0) AndAlso (e.KeyData <= Keys.D9)) _
            OrElse ((e.KeyData >= Keys.NumPad0) AndAlso (e.KeyData <= Keys.NumPad9))) Then
                Return True

            Else
                Return MyBase.KeyEntersEditMode(e)

            End If

        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
            If (Not Me.[ReadOnly]) Then
                ' Begin editing if the cell is selected and the
                ' user just clicked inside it.
                If (Me.Selected) Then
                    Me.DataGridView.BeginEdit(True)
                End If
            End If

            MyBase.OnMouseDown(e)

        End Sub

        Private Sub _Rating_DataChanged(ByVal sender As Control) Handles _Rating.DataChanged

            RaiseEvent DataChanged(sender)

        End Sub

        Private Sub _Rating_ValueChanged(ByVal sender As Control) Handles _Rating.ValueChanged
            RaiseEvent ValueChanged(sender)
        End Sub

    End Class
End Namespace
