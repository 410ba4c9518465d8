Imports System.ComponentModel

''' <summary>
''' Farbauswahl als ComboBox
''' </summary>
Partial Public Class WPColorComboBox

   Inherits WPComboBox

   ''' <summary>
   ''' Returns True only when the component is sited and the site reports design mode; an unsited
   ''' control counts as runtime.
   ''' </summary>
   Public Shared Function IsComponentInDesignMode(ByVal Component As IComponent) As Boolean
      Dim Site As ISite = Component.Site

      If (Not Site Is Nothing AndAlso Component.Site.DesignMode) Then
         Return True
      End If
      Return False
   End Function

   Public Sub New()

      ViewboxAsBar = False

      Me.BeginUpdate()
      MyBase.ImagePlaceWidth = 25
      Try
         Me.DisplayMember = qi.gdo("JŢɯͤ")

      Finally
         Me.EndUpdate()
      End Try

      Me.Padding = New Windows.Forms.Padding(2)

      AddHandler SelectedIndexChanged, AddressOf ComboSelectedIndexChanged

   End Sub

   Protected Overrides Sub OnParentChanged(e As EventArgs)

      ' A Static local in an instance method is kept per control, so the list is filled on the
      ' first parent change only and never again. If that first call is in design mode, the list
      ' stays empty.
      Static bFillItems As Boolean = False

      If Not bFillItems Then
         bFillItems = True

         'Im Design-Modus soll die ComboBox leer sein
         If Not IsComponentInDesignMode(Me) Then

            Dim p As System.Reflection.PropertyInfo
            For Each p In GetType(Drawing.Color).GetProperties
               If p.PropertyType Is GetType(Drawing.Color) Then
                  Me.Items.Add(Drawing.Color.FromName(p.Name))
               End If
            Next
            ' System colours can share ARGB values with named colours, so CurrentColor matches by
            ' Equals before it falls back to ARGB.
            For Each p In GetType(Drawing.SystemColors).GetProperties
               If p.PropertyType Is GetType(Drawing.Color) Then
                  Me.Items.Add(Drawing.Color.FromName(p.Name))
               End If
            Next
         End If
      End If

      MyBase.OnParentChanged(e)

   End Sub

   Protected _DefaultColor As Drawing.Color = Drawing.Color.Transparent

   ''' <summary>
   ''' Farbe, die voreingestellt wird
   ''' </summary>
   <Description("Farbe, die voreingestellt wird")>
   <DefaultValue(GetType(Drawing.Color), "Transparent")>
   <Category("Appearance")>
   Public Property DefaultColor As Drawing.Color
      Set(value As Drawing.Color)
         _DefaultColor = value
         ' Setting the default also selects it. Transparent has alpha 0, so the default clears the
         ' selection.
         CurrentColor = _DefaultColor
      End Set
      Get
         Return _DefaultColor
      End Get
   End Property

   <Browsable(False)> _
   Public Overrides Property ImagePlaceWidth As Integer
      Set
         'Die BreitenAngabe immer auf "25" festnageln

      End Set
      Get
         ' The setter discards values, so the width stays at the 25 set through MyBase in the
         ' constructor.
         Return MyBase.ImagePlaceWidth
      End Get
   End Property

   <Browsable(False)> _
   Public Overrides Property ImageSize As Drawing.Size
      Set

      End Set
      Get

      End Get
   End Property

   Public Property ViewboxAsBar As Boolean

   <DefaultValue(GetType(String()), Nothing)> _
   <Browsable(False)> _
   <DisplayName("Items")> _
   Public Overrides Property StringItems As String()
      Get
         ' Every item must be a Color, because DrawColorRect, CurrentColor and OnKeyPress cast
         ' items without checks.
         Return Nothing
      End Get
      Set

      End Set
   End Property

   Protected Overrides Sub OnDrawMainItem(e As DrawItemEventArgs)

      Select Case e.Index
         ' With no item selected, no swatch is drawn.
         Case -1

         Case Else
            MyBase.OnDrawMainItem(e)

            DrawColorRect(e)
      End Select

   End Sub

   Private Sub DrawComboItemColor(sender As Object, e As DrawItemEventArgs) Handles Me.DrawItem

      Select Case e.Index
         Case -1

         Case Else
            DrawColorRect(e)
      End Select

   End Sub

   Protected Overridable Sub DrawColorRect(e As DrawItemEventArgs)

      ' Farbfeld malen
      Dim Rect As Rectangle

      ' Bounds of 100x20 give a 20x15 swatch at offset (2,2), inside the 25-pixel image area.
      Rect = e.Bounds
      Rect.Width = 20
      Rect.X = Rect.X + 2
      Rect.Y = Rect.Y + 2
      Rect.Height = Rect.Height - 5
      Dim ItemColor As Drawing.Color = CType(Me.Items(e.Index), Drawing.Color)
      If _ViewboxAsBar Then
         RenraRia.Dialog.Routinen.Graphics.DrawBarOS(Rect, CType(Me.Items(e.Index), Drawing.Color), e.Graphics)
      Else
         Using aBrush As New Drawing.SolidBrush(CType(Me.Items(e.Index), Drawing.Color))
            e.Graphics.FillRectangle(aBrush, Rect)
         End Using
         e.Graphics.DrawRectangle(Drawing.Pens.Black, Rect)
      End If
   End Sub

   ''' <summary>
   ''' Farbe, die angezeigt wird
   ''' </summary>
   <Browsable(False)> _
   <Description("Farbe, die angezeigt wird")>
   <Category("Appearance")>
   Public Property CurrentColor As System.Drawing.Color
      Get
         Select Case SelectedIndex
            Case -1
               ' Color.Empty means nothing is selected.
               Return Drawing.Color.Empty
            Case Else
               Return CType(Me.SelectedItem, Drawing.Color)
         End Select
      End Get
      Set(value As System.Drawing.Color)

         'Falls eine "Nichts"-Farbe gesetzt wird
         If value.IsEmpty OrElse value.A = 0 Then
            ' Any colour with alpha 0, including Transparent, clears the selection instead of
            ' matching an item.
            SelectedIndex = -1
            Exit Property
         End If

         Dim i As Integer
         Dim ColorArgb As Integer
         Dim MyColor As Drawing.Color
         For i = 0 To Me.Items.Count - 1
            MyColor = CType(Me.Items(i), Drawing.Color)
            ' Equals also compares name and known-colour state, so a FromArgb colour never matches
            ' a named item here.
            If MyColor.Equals(value) Then
               Me.SelectedIndex = i
               Exit Property
            End If
         Next
         'Wenn die Farbe nicht gefunden wurde, dann wird sicherheitshalber noch ein Vergleich der ArgbValues durchgeführt
         Dim j As Integer
         ' Alpha is forced to 255, so 0x80FF0000 matches Red (0xFFFF0000). If nothing matches, the
         ' selection is left unchanged.
         MyColor = Drawing.Color.FromArgb(255, value)
         ColorArgb = MyColor.ToArgb
         For j = 0 To Me.Items.Count - 1
            MyColor = CType(Me.Items(j), Drawing.Color)
            If MyColor.ToArgb = ColorArgb Then
               Me.SelectedIndex = j
               Exit Property
            End If
         Next
      End Set
   End Property

   Public Event ColorChanged(NewColor As System.Drawing.Color)

   ' Meldet die neu gewählte Farbe (im Konstruktor an SelectedIndexChanged gehängt)
   Private Sub ComboSelectedIndexChanged(sender As Object, e As EventArgs)
      RaiseEvent ColorChanged(CurrentColor)
   End Sub

#Region "Tastatur-Events"

   Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
      Try
         ' These statics keep the typed prefix and its timing between key presses of this control.
         Static psStringBuffer As String = String.Empty
         Static piLastChar As Char = Nothing
         Static pdLastKeyPress As Date = Now
         Static pbNeueSuche As Boolean = False

         Dim dJetzt As Date = Now
         Dim lastSearchOffsetBuffer As Integer = 0
         Dim pbSecondRound As Boolean = False

         If Me.Items.Count = 0 Then Exit Sub

         Dim sKey As String = e.KeyChar.ToString.ToLower

         ' Nur die für die alphanumerische Suche relevanten Zeichen werden ausgewertet,
         ' alle anderen Zeichen löschen den Stringbuffer.

         If (sKey >= qi.gdo("`") AndAlso sKey <= qi.gdo("{")) OrElse _
            (sKey >= qi.gdo("1") AndAlso sKey <= qi.gdo("8")) OrElse _
            sKey = qi.gdo("å") OrElse sKey = qi.gdo("÷") OrElse sKey = qi.gdo("ý") OrElse _
            sKey = qi.gdo("Å") OrElse sKey = qi.gdo("×") OrElse sKey = qi.gdo("Ý") OrElse _
            sKey = qi.gdo("Þ") Then

            ' Marked handled so the base combo box does not also move the selection.
            e.Handled = True

            Try

               ' Läuft noch eine Suche oder wurde die Eingabe schnell genug getätigt?

               If pbNeueSuche OrElse dJetzt < pdLastKeyPress Then

                  ' A key within 500 ms of the previous one extends the prefix.
                  If e.KeyChar <> piLastChar Then

                     ' Dann Buchstabe anhängen

                     psStringBuffer &= CStr(e.KeyChar)
                     lastSearchOffsetBuffer = 0
                  Else

                     ' Den gleichen Buchstaben anhängen und bei Misserfolg eine zweite Runde suchen
                     psStringBuffer &= CStr(e.KeyChar)
                     lastSearchOffsetBuffer = 0
                     ' A repeated letter such as "rr" that finds nothing retries with "r" alone,
                     ' cycling through entries that start with r.
                     pbSecondRound = True
                  End If
               Else
NeuerBuffer:
                  ' Bei zu langsamer Eingabe emulierter Levelwechsel --> einfach den Buchstaben currenten Stringbuffer setzen
                  psStringBuffer = CStr(e.KeyChar)
                  ' Offset 1 starts a fresh one-letter search after the current item, so repeated
                  ' slow presses step to the next match.
                  lastSearchOffsetBuffer = 1
               End If


               Dim lowString As String = psStringBuffer.ToLower

               pbNeueSuche = True

               Dim iStart As Integer = Me.SelectedIndex
               ' With nothing selected, item 0 is reached only by the wrap-around loop when the
               ' offset is 1.
               If iStart = -1 Then iStart = 0

               ' Die Liste (ab dem aktuell selektierten Eintrag) nach einem Eintrag durchsuchen, dessen Name mit der Eingabe beginnt

               For l As Integer = iStart + lastSearchOffsetBuffer To Me.Items.Count - 1
                  Dim co As Drawing.Color = CType(Me.Items(l), Drawing.Color)
                  ' Left returns the whole name when it is shorter than the prefix, so short names
                  ' never throw.
                  If (Microsoft.VisualBasic.Strings.Left(co.Name.TrimStart(" "c), lowString.Length).ToLower = lowString) Then
                     Me.SelectedIndex = l
                     Exit Sub
                  End If
               Next

               ' Falls kein Eintrag existiert, dann Suche (von Beginn an bis zum aktuellen Eintrag)
               ' nach dem passenden Eintrag durchführen

               For l As Integer = 0 To iStart

                  ' Wraps from the start up to and including the current item, so the current item
                  ' is checked last.
                  Dim co As Drawing.Color = CType(Me.Items(l), Drawing.Color)
                  If (Microsoft.VisualBasic.Strings.Left(co.Name.TrimStart(" "c), lowString.Length).ToLower = lowString) Then
                     Me.SelectedIndex = l
                     Exit Sub
                  End If
               Next

               ' Wurde in der zweiten Runde der Suche kein Treffer gefunden, dann wird mit dem Buchstaben allein neu gesucht

               If pbSecondRound Then
                  pbSecondRound = False
                  GoTo NeuerBuffer
               End If

               Exit Sub

            Finally
               ' Runs on every Exit Sub as well, setting the 500 ms deadline for the next key.
               pdLastKeyPress = Now.AddMilliseconds(500)
               piLastChar = e.KeyChar
               pbNeueSuche = False
            End Try
         End If
         ' Reached only for keys outside the search set, because the search branch always exits.
         psStringBuffer = String.Empty '   Wird der Buchstabe anders geschrieben, dann wird der Stringbuffer gelöscht
      Finally
         ' The base handler runs in every case, even when the list is empty or the key was
         ' handled.
         MyBase.OnKeyPress(e)
      End Try
   End Sub

#End Region
End Class
