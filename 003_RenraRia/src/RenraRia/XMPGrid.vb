' Shows the sections and entries of an XMP document in a two-column DataGridView, with one colored
' header row per section that folds its entries in and out. Setting XMPData rebuilds the header
' rows and keeps one SectionInfo per section, whose IsVisible flag survives reloads; AddItems
' inserts a section's entries below its header the first time it is expanded. Header rows are
' recognised everywhere by a SectionInfo in the Tag of their first cell. Edits in the value column
' are written back to the XmlNode held in the second cell's Tag, and _bInternValue stops the
' document's change event from echoing back. Custom painting, hot tracking, type-ahead search, a
' filter box over the column headers, a delete menu, localized strings and persisted settings sit
' on top.
Option Strict On
Option Explicit On

Imports RenraRia.Types
Imports RenraRia.Grid
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Graphics
Imports RenraRia.Picture.XMP
Imports RenraRia.Skin

Imports System.ComponentModel

Namespace RenraRia
''' <summary>
''' Anzeige von XMP-Daten in einer Bereichs-Liste
''' </summary>
<Description("Anzeige von XMP-Daten in einer Bereichs-Liste")>
Partial Public Class XMPGrid
   Inherits System.Windows.Forms.DataGridView
   Implements Localization.ILocalizationResource
   Implements Initialization.Initable

#Region "Typedefinitionen"

   ''' <summary>
   ''' Struktur zur Speicherung einer Section. Die Daten werden aus einer Section-Datei geladen.
   ''' </summary>
   Private Class SectionInfo
      ''' <summary>
      ''' Name der Section
      ''' </summary>
      Public Name As String
      ''' <summary>
      ''' Originaler Name der Section.
      ''' </summary>
      Public RawName As String
      ''' <summary>
      ''' Aktuelle Zeile für die Section
      ''' </summary>
      Public Header As DataGridViewRow
      ''' <summary>
      ''' Zeigt an, ob die Section sichtbar ist.
      ''' </summary>
      Public IsVisible As Boolean = False
      ''' <summary>
      ''' Zeigt an, ob die Daten der Section geladen sind.
      ''' </summary>
      Public IsLoaded As Boolean = False
      ''' <summary>
      ''' Zeigt an, ob die Informationen in XMP gefunden wurden.
      ''' </summary>
      Public IsExisting As Boolean = False
      ''' <summary>
      ''' Richtung des 3d-Textes.
      ''' <seealso cref="RenraRia.Dialog.Routinen.Graphics.Text3DDirection"/> 
      ''' </summary>
      Public Text3D As Text3DDirection = Text3DDirection.None

      ''' <summary>
      ''' Resets a section for a reload: the header row reference is dropped, and the section counts
      ''' as neither loaded nor present until XMPData finds it again. IsVisible is left as it is,
      ''' which is how a section that was expanded gets its entries loaded and shown again after the
      ''' document is replaced or refreshed.
      ''' </summary>
      Public Sub Clear(Optional h_ClearHeader As Boolean = True)
         Header = Nothing
         IsLoaded = False
         IsExisting = False
      End Sub

   End Class

   ''' <summary>
   ''' Struktur für die Suche nach Daten.
   ''' </summary>
   ''' <remarks>Such-Konzept existiert weil in dieser Struktur zusätzliche Daten abgelegt werden sollen.</remarks>
   Private Class SectionFinder
      ''' <summary>
      ''' Name to match; Found compares it without regard to case against SectionInfo.Name, which
      ''' XMPData stores lower-cased.
      ''' </summary>
      Public Property Name As String
         Get
            Return _Name
         End Get
         Set(ByVal h_Name As String)
            _Name = h_Name
         End Set
      End Property
      Private _Name As String

      Public Sub New()
         Name = "Undefined"
         _Name = ""
      End Sub

      Public Sub New(h_Name As String)
         Name = "Undefined"
         _Name = h_Name
      End Sub

      ''' <summary>
      ''' Predicate for List.FindIndex. StrComp with CompareMethod.Text returns 0 for names that
      ''' differ only in case, so "Adobe_GPS" matches a stored "adobe_gps". Any other result falls
      ''' out of the Select, and the function then returns its default value False.
      ''' </summary>
      Public Function Found(h_Section As SectionInfo) As Boolean
         Select Case StrComp(h_Section.Name, _Name, CompareMethod.Text)
            Case 0 : Return True
         End Select
      End Function

   End Class

#End Region

#Region "Events"

   ''' <summary>
   ''' Listeners take no arguments and must read Dirty or XMPData themselves to see what changed.
   ''' </summary>
   Public Delegate Sub DataChangedEventHandler()

   ''' <summary>
   ''' Raised by SetDirty after an edited value has been written into the XMP document, and when
   ''' Dirty is switched on.
   ''' </summary>
   Public Event DataChanged As DataChangedEventHandler

#End Region

#Region "Konstruktor"

   ''' <summary>
   ''' Legt die beiden Spalten (Beschreibung, Wert), die Liste der Sections, die Symbole zum Auf- und Zuklappen
   ''' (leere Platzhalter: sie sind keine Ressource dieses Builds) und das Kontextmenü zum Löschen an.
   ''' </summary>
   Public Sub New()
      ' The two columns are only created here. XMPData adds them to the grid each time a document
      ' is assigned and removes them again before rebuilding or when the document is cleared.
      _Sections = New List(Of SectionInfo)
      _ColDescription = New DataGridViewTextBoxColumn With {.Name = "Description", .ReadOnly = True}
      _ColValues = New DataGridViewTextBoxColumn With {.Name = "Values"}
      _ListMinus = New System.Drawing.Bitmap(9, 9)
      _ListPlus = New System.Drawing.Bitmap(9, 9)
      _ContextMenu = New ContextMenuStrip
      ' The menu texts are read from the shared _Resources once, so a later culture change does
      ' not relabel the menu item of an instance that already exists.
      _ContextMenu.Items.Add(New ToolStripMenuItem(_Resources(ResourceIndex.mnuDelete)) With {.Name = "mnuDelete", .ToolTipText = _Resources(ResourceIndex.mnuDeleteToolTip)})
      ' With row headers hidden, column 0 is the leftmost painted area and holds the fold glyph of
      ' header rows.
      RowHeadersVisible = False
   End Sub

#End Region

#Region "Member Variablen"

   ''' <summary>
   ''' Die aktuellen Bilddaten. 
   ''' </summary>
   ''' <remarks>Zugriff über <seealso cref="XMPData"/>.</remarks>
   Private WithEvents _XMP As Document
   ''' <summary>
   ''' Spalte in der die Beschreibungen der XMP-Felder stehen.
   ''' </summary>
   Private _ColDescription As DataGridViewTextBoxColumn
   ''' <summary>
   ''' Spalte in der die Werte der XMP-Felder stehen.
   ''' </summary>
   Private _ColValues As DataGridViewTextBoxColumn
   ''' <summary>
   ''' Liste der geladenen Sections.
   ''' </summary>
   Private _Sections As List(Of SectionInfo)
   Private _ListMinus As System.Drawing.Image
   Private _ListPlus As System.Drawing.Image
   ''' <summary>
   ''' Set by SetDirty after an edit reached the document, and changed through the Dirty property.
   ''' </summary>
   Private _Dirty As Boolean
   ''' <summary>
   ''' Column (X) and row (Y) of the first displayed cell, saved before XMPData rebuilds the rows
   ''' and restored afterwards so the scroll position survives a reload.
   ''' </summary>
   Private _FirstCellPosition As System.Drawing.Point
   ''' <summary>
   ''' Column (X) and row (Y) of the current cell, saved and restored by XMPData in the same way.
   ''' </summary>
   Private _FocusedCellPosition As System.Drawing.Point
   ''' <summary>
   ''' Kontextmenü.
   ''' </summary>
   Private WithEvents _ContextMenu As ContextMenuStrip

   ''' <summary>
   ''' Form that hosts the grid, found in OnParentChanged or on the first XMPData assignment.
   ''' Because it is WithEvents, assigning it wires the form's activation events to OnActivateForm
   ''' and OnDeactivateForm.
   ''' </summary>
   Private WithEvents _Form As Form
   ''' <summary>
   ''' Index of the row entered last, set in OnRowEnter. It drives the focused-row highlight and is
   ''' the default row for Collapse, Expand and the plus and minus keys.
   ''' </summary>
   Protected _CurrentRow As Integer
   ''' <summary>
   ''' _FocusControl and _FocusForm must both be True for the current row to be painted with the
   ''' focus highlight. OnEnter and OnLeave keep the first, and the form activation handlers keep
   ''' the second.
   ''' </summary>
   Protected _FocusControl As Boolean
   Protected _FocusForm As Boolean

   ''' <summary>
   ''' Shared localization source captured by SetResources. While it is Nothing, only the built-in
   ''' string tables of GetLocalResources are used.
   ''' </summary>
   Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase
   ''' <summary>
   ''' Culture that supplied the current _Resources, or Nothing until one has been recorded.
   ''' </summary>
   Private Shared _CurrentCultureName As String

   Protected _AttachMouseWheelRedirector As Boolean

   Private _MaxDataLength As Integer
   ''' <summary>
   ''' Zeigt an, ob der Bereich sichtbar ist, indem eine beliegige Stelle in der Zeile angeklickt werden soll.
   ''' </summary>
   Private _ToggleFullRowClick As Boolean
   Private _HotTracking As Boolean

   ''' <summary>
   ''' True while the grid writes into an XmlNode or while the node handler writes into a cell.
   ''' OnCellValueChanged and OnXMPNodeChanged then ignore the change they caused themselves, which
   ''' prevents an endless echo between grid and document.
   ''' </summary>
   Private _bInternValue As Boolean
   ''' <summary>
   ''' Bounds of column 0 of the header row painted last. Header painting in column 1 starts from
   ''' this X, so the header bar and label span both columns.
   ''' </summary>
   Private _LastBounds As Rectangle
   ''' <summary>
   ''' Full-width bounds of the row being painted, captured in OnRowPrePaint and used for the header
   ''' bar.
   ''' </summary>
   Protected _RowBounds As Rectangle
   ''' <summary>
   ''' Row under the mouse for hot tracking, or -1 after the mouse has left the grid.
   ''' </summary>
   Protected _MouseRow As Integer
   ''' <summary>
   ''' One-shot timer started by OnMouseWheel. Its tick re-runs hover tracking once the rows have
   ''' scrolled under a mouse that did not move.
   ''' </summary>
   Private WithEvents _MouseTimer As Timer

   ''' <summary>
   ''' Never assigned, so it keeps the default Point value; it serves as the marker for "no cell
   ''' recorded" for the context menu.
   ''' </summary>
   Private ReadOnly _PointEmpty As Point
   ''' <summary>
   ''' Address of the cell the context menu was opened for with the Apps key. It is reset to
   ''' _PointEmpty after every menu click.
   ''' </summary>
   Private _GridCellOfContextMenu As Point

   ''' <summary>
   ''' Values captured by InitDefaults. LoadProperties passes them as defaults, and ResetProperties
   ''' restores them.
   ''' </summary>
   Private _InitHotTracking As Boolean
   Private _InitToggleFullRowClick As Boolean
   Private _DoInit As Boolean


#Region "Filter Textbox"

   ''' <summary>
   ''' Festhalten, ob Textbox sichtbar (latente Boolean-Variable)
   ''' </summary>
   Protected _FilterTextBoxVisible As Boolean
   ''' <summary>
   ''' Die Filter-Textbox zur Filterung des Inhaltes der Grid.
   ''' </summary>
   Protected WithEvents _FilterTextBox As System.Windows.Forms.TextBox

   ''' <summary>
   ''' Zeigt an, ob Spaltenüberschriften sichtbar sind.
   ''' </summary>
   Private _ColumnHeadersVisible As Boolean
   ''' <summary>
   ''' Festhalten, Höhe der Überschriften.
   ''' </summary>
   Private _ColumnHeadersHeight As Int32
   ''' <summary>
   ''' Überschrift-Größenmodus.
   ''' </summary>
   Private _HeaderSizing As DataGridViewColumnHeadersHeightSizeMode
   ''' <summary>
   ''' Panel für die Texteingabe-Anzeige.
   ''' </summary>
   Private WithEvents _Panel As Panel
   ''' <summary>
   ''' Höhe des Panel in Pixeln.
   ''' </summary>
   Private Const _cPanelHeight As Integer = 21
   ''' <summary>
   ''' Der aktuell angewendete Filter-Text.
   ''' </summary>
   Friend _Filtertext As String
   ''' <summary>
   ''' Zeigt an, ob der CancelButton des Formulars geändert wurde.
   ''' </summary>
   Private _FormChangeCancel As Boolean
   ''' <summary>
   ''' Der bisherige CancelButton-Button.
   ''' </summary>
   Private _CancelControl As IButtonControl
   ''' <summary>
   ''' Zeigt an, ob die Filter-Textbox durch SendKeys angezeigt wird.
   ''' </summary>
   Private _SendKeys As Boolean
   ''' <summary>
   ''' Vertical scroll bar found among the child controls while the filter box is shown. Its
   ''' VisibleChanged event resizes the panel to the new display width.
   ''' </summary>
   Private WithEvents _VerticalSrollBar As VScrollBar
   ''' <summary>
   ''' Filter-Löschen-Button.
   ''' </summary>
   Private WithEvents _FilterDelButton As Button
   ''' <summary>
   ''' Der Status des Löschen-Buttons.
   ''' </summary>
   Private _FilterDelButtonState As Windows.Forms.VisualStyles.PushButtonState
   ''' <summary>
   ''' Status der TextBox für den Filter.
   ''' </summary>
   Private _TextboxState As Windows.Forms.VisualStyles.TextBoxState
   ''' <summary>
   ''' Zeigt an, ob ein Filter-Ereignis intern ausgelöst wurde.
   ''' </summary>
   Private _FilterIntern As Boolean

#End Region

#End Region

#Region "Localization"

   ''' <summary>
   ''' Indexes into _Resources. The member names are also the keys used to read and write localized
   ''' values, so their order must match the order of the built-in arrays in GetLocalResources.
   ''' </summary>
   Public Enum ResourceIndex
      mnuDelete
      mnuDeleteToolTip
   End Enum

   ''' <summary>
   ''' Class name under which the localization source keeps this control's strings;
   ''' GetResourceClassName returns the same value.
   ''' </summary>
   Private Shared ReadOnly _ResourceClassName As String = "SōɈ"
   ''' <summary>
   ''' Filled once by SetResources when the type is initialised and shared by every instance.
   ''' SetCultureData and SetCurrentCultureName replace the whole array.
   ''' </summary>
   Private Shared _Resources As String() = SetResources()

   ''' <summary>
   ''' Returns the built-in strings for a culture. Only the first two characters are compared, so a
   ''' culture of one character, or an empty one, is used whole and ends in the English table.
   ''' UsedCulture receives the dialect code that matched, or an empty string for the English
   ''' fallback; callers that do not need it pass Nothing.
   ''' </summary>
   Public Shared Function GetLocalResources(ByVal Culture As String, ByRef UsedCulture As String) As String()
      Dim Dialect As String = If(Culture.Length >= 2, Culture.Substring(0, 2), Culture)
      Select Case Dialect
         Case "fŤ" : GetLocalResources = New String() {"Löschen", "XMP-Daten löschen"} : UsedCulture = "fŤ"
         Case Else : GetLocalResources = New String() {"Delete", "Delete XMP items"} : UsedCulture = ""
      End Select
   End Function

   ''' <summary>
   ''' Prefers strings from the shared localization source for the application culture, with the
   ''' built-in table for that culture as defaults, and records the full culture name. Without a
   ''' source or a matching section, the built-in table is returned, and _CurrentCultureName
   ''' receives the matched dialect code instead.
   ''' </summary>
   Private Shared Function SetResources() As String()

      _LocalizationBase = Localization.LocalizationBase.LanguageResource

      Dim Culture As String = My.Application.Culture.Name
      Dim Section As INI.Section
      If Not _LocalizationBase Is Nothing Then
         Section = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
         If Not Section Is Nothing Then
            _CurrentCultureName = Culture
            Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(Culture, Nothing))
         End If
      End If

      Return GetLocalResources(Culture, _CurrentCultureName)

   End Function

   ''' <summary>
   ''' Names of the localizable entries, in ResourceIndex order.
   ''' </summary>
   Public Shared Function ResourceNames() As String()
      Return [Enum].GetNames(GetType(ResourceIndex))
   End Function

#Region "ILocalizationResource"

   Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
      Return _ResourceClassName
   End Function

   ''' <summary>
   ''' Cultures that have a built-in table: the dialect code matched in GetLocalResources and the
   ''' empty name of the English fallback.
   ''' </summary>
   Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
      Return New String() {"fŤ", ""}
   End Function

   ''' <summary>
   ''' Uses the recorded culture if there is one. Otherwise the culture is derived from the
   ''' application culture with the same prefix rule as in GetLocalResources.
   ''' </summary>
   Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
      If Not _CurrentCultureName Is Nothing Then
         Return _CurrentCultureName
      ElseIf My.Application.Culture.Name.StartsWith("fŤ") Then
         Return "fŤ"
      Else
         Return ""
      End If
   End Function

   ''' <summary>
   ''' Hands out the resource names and a copy of the current strings, so a caller that changes
   ''' Values does not alter the shared array. Before _Resources exists, the built-in table of the
   ''' current culture is returned. The Culture argument is not used here.
   ''' </summary>
   Private Function GetCultureData(ByVal Culture As String, ByRef Resources() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData

      Resources = [Enum].GetNames(GetType(ResourceIndex))
      If _Resources Is Nothing Then
         Values = GetLocalResources(GetCurrentCultureName(), Nothing)
      Else
         Dim x = _Resources.Clone()
         Values = DirectCast(x, String())
      End If

      Return True

   End Function

   ''' <summary>
   ''' Builds the strings for Culture from its built-in table and overrides each entry whose name in
   ''' Resources parses as a ResourceIndex; names that do not parse keep the built-in text. Values
   ''' is read at the same positions as Resources, so it must be at least as long. Example:
   ''' Resources {"mnuDelete"} with Values {"Remove"} replaces only the menu text and keeps the
   ''' built-in tooltip.
   ''' </summary>
   Private Function SetCultureData(ByVal Culture As String, ByVal Resources() As String, ByVal Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData

      Dim retVal() As String
      Dim idxRes As ResourceIndex
      Dim Names() As String = [Enum].GetNames(GetType(ResourceIndex))

      retVal = GetLocalResources(Culture, Nothing)

      For i = 0 To Resources.GetUpperBound(0)
         If [Enum].TryParse(Resources(i), idxRes) Then
            retVal(idxRes) = Values(i)
         End If
      Next

      _CurrentCultureName = Culture
      _Resources = retVal

      Return True

   End Function

   ''' <summary>
   ''' Switches the shared strings to Culture. A section from the localization source wins, with the
   ''' English built-in table (culture "") as defaults. Without a source or a section, the built-in
   ''' table for Culture is used.
   ''' </summary>
   Private Sub SetCurrentCultureName(ByVal Culture As String) Implements Localization.ILocalizationResource.SetCurrentCultureName

      Dim Section As INI.Section

      If Not _LocalizationBase Is Nothing Then
         Section = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName())
         If Not Section Is Nothing Then
            _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
            If Not _Resources Is Nothing Then
               _CurrentCultureName = Culture
               Return
            End If
         End If
      End If

      _Resources = GetLocalResources(Culture, _CurrentCultureName)

   End Sub

#End Region

#End Region

#Region "Properties"

   ''' <summary>
   ''' Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.
   ''' </summary>
   ''' <value>
   ''' True, wenn Mauszeiger über den Control sein muss; andernfalls False (Default-Wert).
   ''' </value>
   <Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
   <DefaultValue(GetType(Boolean), "False")>
   Public Property AttachMouseWheelRedirector As Boolean
      Get
         Return _AttachMouseWheelRedirector
      End Get
      Set(ByVal h_AttachMouseWheelRedirector As Boolean)
         ' Only a real change attaches or detaches, so setting the same value twice never
         ' registers the grid with the redirector twice.
         If h_AttachMouseWheelRedirector <> _AttachMouseWheelRedirector Then
            _AttachMouseWheelRedirector = h_AttachMouseWheelRedirector
            If h_AttachMouseWheelRedirector Then
               MouseAction.MouseWheelRedirector.Attach(Me)
            Else
               MouseAction.MouseWheelRedirector.Detach(Me)
            End If
         End If
      End Set
   End Property

   ''' <summary>
   ''' Die Bild-Daten.
   ''' </summary>
   <Browsable(False)>
   Public Property XMPData As Document
      Get
         Return _XMP
      End Get
      Set(ByVal h_Picture As Document)

         ' The host form is also looked up here, in case the grid receives its document before
         ' OnParentChanged has found a form.
         If _Form Is Nothing Then
            _Form = FindForm()
         End If

         ' Remember the scroll and focus positions before the rows are rebuilt. Each getter is
         ' wrapped so that a failure here never stops the reload.
         If RowCount > 0 Then
            Try
               Dim x = FirstDisplayedCell
               If Not x Is Nothing Then
                  _FirstCellPosition.Y = x.RowIndex
                  _FirstCellPosition.X = x.ColumnIndex
                  x = Nothing
               End If
            Catch
            End Try
            Try
               Dim y = CurrentCell
               If Not y Is Nothing Then
                  _FocusedCellPosition.X = y.ColumnIndex
                  _FocusedCellPosition.Y = y.RowIndex
                  y = Nothing
               End If
            Catch
            End Try
         End If

         Try
            SuspendLayout()
            ' Clearing: every section is marked absent and unloaded but keeps IsVisible. _XMP
            ' becomes Nothing, which also detaches the WithEvents handlers from the previous
            ' document.
            If h_Picture Is Nothing Then
               Columns.Clear()
               Dim Section As SectionInfo
               _XMP = Nothing
               For Each Section In _Sections
                  Section.Clear()
               Next
            Else
               ' On a reassignment the old columns are removed and every section is reset, so all
               ' header rows are rebuilt from the new document.
               If Columns.Count > 0 Then
                  Columns.Clear()
                  Dim Section As SectionInfo
                  For Each Section In _Sections
                     Section.Clear()
                  Next
               End If
               Columns.AddRange(New DataGridViewColumn() {_ColDescription, _ColValues})
               Rows.Clear()
               _XMP = h_Picture
               Dim Item = _XMP.XMPItems
               ' Section names come back as a string array. The loop starts at index 1, so element
               ' 0 never gets a header row.
               Dim Sections() As String = DirectCast(Item.Sections(VariantType.Array Or VariantType.String), String())
               Dim FieldColor As Color = Color.Black
               Dim ValueColor As Color = Color.White
               Dim SectionText3D As Text3DDirection
               Dim DisplayName As String
               Dim SectionSearch As New SectionFinder
               ' Each lower-cased name selects a text color, a background, a 3D text direction and
               ' a header label. An empty label leaves the header blank, and unknown names get
               ' black text on light gray with their own name as label.
               For c As Integer = 1 To Sections.GetUpperBound(0)
                  Dim idx As Integer
                  Dim Section As SectionInfo
                  Select Case Sections(c).ToLower()
                     Case "pŪɤͧ" : FieldColor = Color.White : ValueColor = Color.Green : SectionText3D = Text3DDirection.UpperLeft : DisplayName = "PŪɤͧ"
                     Case "aŻɫͧ" : FieldColor = Color.Black : ValueColor = Color.Yellow : SectionText3D = Text3DDirection.LowerRight : DisplayName = "AŻɫͧ"
                     Case "xmlns_xml" : FieldColor = Color.Black : ValueColor = Color.Yellow : SectionText3D = Text3DDirection.LowerRight : DisplayName = ""
                     Case "xmlns_rdf" : FieldColor = Color.White : ValueColor = Color.DeepSkyBlue : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "xmlns_exif" : FieldColor = Color.White : ValueColor = Color.DeepSkyBlue : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "tůɷͲ" : FieldColor = Color.White : ValueColor = Color.DeepSkyBlue : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "fŢ" : FieldColor = Color.White : ValueColor = Color.DarkGreen : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "{ţɱ", "{ůɱ" : FieldColor = Color.White : ValueColor = Color.DarkCyan : SectionText3D = Text3DDirection.UpperLeft : DisplayName = "[ŏɑ"
                     Case "}ťɳͯѬ", "}ũɳͯѬ" : FieldColor = Color.White : ValueColor = Color.DarkCyan : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "adobe_photoshop", "" : FieldColor = Color.White : ValueColor = Color.DarkCyan : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "rdf_description" : FieldColor = Color.White : ValueColor = Color.DarkRed : SectionText3D = Text3DDirection.UpperLeft : DisplayName = ""
                     Case "sŦɧ" : FieldColor = Color.White : ValueColor = Color.Maroon : SectionText3D = Text3DDirection.UpperLeft : DisplayName = "Sņɇ"
                     Case "xmp_diff" : FieldColor = Color.White : ValueColor = Color.Maroon : SectionText3D = Text3DDirection.UpperLeft : DisplayName = "XŃɀ̪хԣً݅"
                     Case "dŹ" : FieldColor = Color.Black : ValueColor = Color.Goldenrod : SectionText3D = Text3DDirection.LowerRight : DisplayName = ""
                     Case "adobe_gps" : FieldColor = Color.Black : ValueColor = Color.Cyan : SectionText3D = Text3DDirection.LowerRight : DisplayName = Sections(c)
                     Case Else : FieldColor = Color.Black : ValueColor = Color.LightGray : SectionText3D = Text3DDirection.LowerRight : DisplayName = Sections(c)
                  End Select
                  ' An existing SectionInfo is reused, found without regard to case, so its
                  ' IsVisible flag carries over to the new document. A new one starts collapsed
                  ' because IsVisible defaults to False.
                  SectionSearch.Name = Sections(c)
                  idx = _Sections.FindIndex(AddressOf SectionSearch.Found)
                  If idx = -1 Then
                     Section = New SectionInfo
                     With Section
                        .RawName = Sections(c)
                        .Name = .RawName.ToLower()
                        .Text3D = SectionText3D
                        .IsExisting = True
                     End With
                     _Sections.Add(Section)
                     idx = _Sections.Count - 1
                  End If
                  ' The header row is appended at the end, in document order, and becomes the
                  ' section's anchor for AddItems, HideItems and ShowItems.
                  With _Sections(idx)
                     .IsExisting = True
                     .Header = Rows(AddItem(DisplayName, FieldColor, ValueColor, _Sections(idx)))
                  End With
               Next c
            End If
            ' Sections that were expanded before the rebuild get their entries loaded again under
            ' the new header. Absent sections, collapsed ones and those already loaded are
            ' skipped.
            For Each Section As SectionInfo In _Sections
               If Not Section.IsExisting OrElse Not Section.IsVisible OrElse Section.IsLoaded Then
                  Continue For
               End If
               AddItems(Section)
            Next Section
            ' Reapplies an active filter text to the rebuilt rows.
            Filter()
         Finally
            ResumeLayout()
         End Try

         ' Restores the saved positions, clamped to the last row. Example: a saved row 40 in a
         ' grid that now has 12 rows becomes row 11. Failures, such as a cell that can no longer
         ' be shown, are swallowed.
         If RowCount > 0 Then
            Try
               If _FirstCellPosition.Y >= RowCount Then
                  _FirstCellPosition.Y = RowCount - 1
               End If
               FirstDisplayedCell = Rows(_FirstCellPosition.Y).Cells(_FirstCellPosition.X)
            Catch
            End Try
            Try
               If _FocusedCellPosition.Y >= RowCount Then
                  _FocusedCellPosition.Y = RowCount - 1
               End If
               CurrentCell = Rows(_FocusedCellPosition.Y).Cells(_FocusedCellPosition.X)
            Catch
            End Try
         End If

      End Set
   End Property

   ''' <summary>
   ''' Maximale Datenlänge die angezeigt wird.
   ''' </summary>
   <Category("Behavior")>
   <Description("Maximale Datenlänge die angezeigt wird.")>
   <DefaultValue(GetType(Integer), "-1")>
   Public Property MaxDataLength As Integer
      Get
         Return _MaxDataLength
      End Get
      Set(ByVal value As Integer)
         _MaxDataLength = value
      End Set
   End Property


#Region "Dirty"

   ''' <summary>
   ''' Zeigt an, ob eine der Daten geändert wurde.
   ''' </summary>
   <Browsable(False)>
   Public Property Dirty As Boolean
      Get
         Return _Dirty
      End Get
      Set(ByVal value As Boolean)
         ' Only a real change has any effect. Clearing resets the style of every entry row to
         ' DefaultCellStyle and leaves header rows, recognised by their SectionInfo tag,
         ' untouched. Setting it to True gives each entry cell its own bold copy of the default
         ' style and raises DataChanged.
         Dim bOn As Boolean = True
         If _Dirty = value Then
            Return
         End If
         _Dirty = value
         If Not value Then
            For Each x As DataGridViewRow In Rows
               Dim y As SectionInfo = TryCast(x.Cells(0).Tag, SectionInfo)
               If Not y Is Nothing Then
                  Continue For
               End If
               For Each c As DataGridViewCell In x.Cells
                  c.Style = DefaultCellStyle
               Next
            Next
         ElseIf value = bOn Then
            Dim xe = DefaultCellStyle.Clone()
            xe.Font = New System.Drawing.Font(xe.Font, FontStyle.Bold)
            For Each x As DataGridViewRow In Rows
               Dim y As SectionInfo = TryCast(x.Cells(0).Tag, SectionInfo)
               If Not y Is Nothing Then
                  Continue For
               End If
               For Each c As DataGridViewCell In x.Cells
                  c.Style = xe.Clone()
               Next
            Next
            RaiseEvent DataChanged()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Marks the data as edited and notifies listeners without restyling any rows.
   ''' OnCellValueChanged calls it after a cell value has been written into the document.
   ''' </summary>
   Private Sub SetDirty()
      _Dirty = True
      RaiseEvent DataChanged()
   End Sub

#End Region

   ''' <summary>
   ''' Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten.
   ''' </summary>
   <Category("Behavior")>
   <Description("Legt fest, ob eine beliebige Stelle zum Anklicken genügt, um die Sichtbarkeit des Bereichs umzuschalten.")>
   <DefaultValue(GetType(Boolean), "False")>
   Public Overridable Property ToggleFullRowClick() As Boolean
      Get
         Return _ToggleFullRowClick
      End Get
      Set(ByVal value As Boolean)
         _ToggleFullRowClick = value
      End Set
   End Property

   ''' <summary>
   ''' Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird.
   ''' </summary>
   <Description("Zeigt an, ob Knoten ein Feedback geben, wenn die Maus über sie bewegt wird.")>
   <DefaultValue(GetType(Boolean), "True")>
   <Category("Behavior")>
   Public Overridable Property HotTracking() As Boolean
      Get
         Return _HotTracking
      End Get
      Set(ByVal value As Boolean)
         _HotTracking = value
      End Set
   End Property

#End Region

#Region "Methods"

#Region "Static functions"

   ''' <summary>
   ''' Appends a header row. Column 0 carries the label and the SectionInfo in its Tag, which is the
   ''' marker every other method checks to tell headers from entries. Both cells use the section's
   ''' colors also when selected, so selection does not recolor a header, and both are read-only.
   ''' Returns the new row index, which XMPData turns into SectionInfo.Header.
   ''' </summary>
   Private Function AddItem(ByVal h_Field As String, ByVal h_FieldColor As System.Drawing.Color, _
                            ByVal h_ValueColor As System.Drawing.Color, h_Section As SectionInfo) As Integer

      Dim Row As New DataGridViewRow
      Dim Cell As DataGridViewTextBoxCell

      Cell = New DataGridViewTextBoxCell
      With Cell
         .ToolTipText = h_Field
         .Value = h_Field
         .Style.Alignment = DataGridViewContentAlignment.MiddleLeft
         .Tag = h_Section
         .Style.WrapMode = DataGridViewTriState.[False]
      End With
      Row.Cells.Add(Cell)
      Row.Cells.Add(New DataGridViewTextBoxCell)

      For i = 0 To Row.Cells.Count - 1
         With Row.Cells(i)
            With .Style
               .BackColor = h_ValueColor
               .ForeColor = h_FieldColor
               .SelectionBackColor = h_ValueColor
               .SelectionForeColor = h_FieldColor
            End With
            .ReadOnly = True
         End With
      Next

      Return Rows.Add(Row)

   End Function

   ''' <summary>
   ''' Inserts one entry row at h_Index and returns it, or returns Nothing when h_Value is Nothing
   ''' or building the row throws. Column 0 shows the field name with ";" appended and keeps the
   ''' value itself in its Tag. Column 1 gets a cell type chosen from the value's type and the Tag
   ''' argument in its own Tag; OnCellBeginEdit requires that Tag, and OnCellValueChanged writes
   ''' through it when it is an XmlNode.
   ''' </summary>
   Private Function AddItem(ByVal h_Field As String, ByVal h_Value As Object, ByVal h_Index As Integer, ByVal h_Tooltip As String, ByVal Tag As Object) As DataGridViewRow

      If h_Value Is Nothing Then
         Return Nothing
      End If

      Try
         Dim Row As New DataGridViewRow
         Dim Cell As DataGridViewCell
         Cell = New DataGridViewTextBoxCell
         If Not String.IsNullOrEmpty(h_Field) Then
            Cell.Value = h_Field + ";"
         End If
         Cell.ToolTipText = h_Tooltip
         Cell.Tag = h_Value
         Row.Cells.Add(Cell)
         ' Select Case True takes the first matching type. Geo coordinates get a GeoFieldCell for
         ' latitude or longitude, Bruch values a RationalFieldCell, Booleans a check box, and any
         ' other value a text cell.
         Select Case True
            Case TypeOf h_Value Is GeoCoordinate
               Select Case True
                  Case TypeOf h_Value Is Latitude
                     Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Latitude)
                     Cell.Value = h_Value
                  Case TypeOf h_Value Is Longitude
                     Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Longitude)
                     Cell.Value = h_Value
                  Case TypeOf h_Value Is String
                     Dim h As String = CStr(h_Value)
                     Dim g As GeoCoordinate = Nothing
                     If GeoCoordinate.TryParse(h, g) Then
                        Select Case True
                           Case TypeOf g Is Latitude : Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Latitude)
                           Case TypeOf g Is Longitude : Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Longitude)
                        End Select
                        Cell.Value = g
                     Else
                        Cell = New DataGridViewTextBoxCell
                        Cell.Value = h_Value
                     End If
               End Select
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case TypeOf h_Value Is Bruch
               Cell = New RationalFieldCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case TypeOf h_Value Is Boolean
               Cell = New DataGridViewCheckBoxCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case Else
               Cell = New DataGridViewTextBoxCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
         End Select
         ' Only column 0 is forced read-only. The value cell stays editable unless OnCellBeginEdit
         ' cancels the edit.
         Rows.Insert(h_Index, Row)
         With Rows(h_Index)
            .Cells(0).ReadOnly = True
         End With
         Return Row
      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Same layout as AddItem, but column 1 is always a WPDateTimePickerCell of the given picker
   ''' type, holding the raw string value.
   ''' </summary>
   Private Function AddDateItem(ByVal h_Field As String, ByVal h_Value As String, _
                                ByVal h_PickerType As TimeBasics.DateTimeType, _
                                ByVal h_Index As Integer, _
                                ByVal h_Tooltip As String, ByVal Tag As Object) As DataGridViewRow

      If h_Value Is Nothing Then
         Return Nothing
      End If

      Try
         Dim Row As New DataGridViewRow
         Dim cell As DataGridViewCell
         cell = New DataGridViewTextBoxCell
         If Not String.IsNullOrEmpty(h_Field) Then
            cell.Value = h_Field + ";"
         End If
         cell.ToolTipText = h_Tooltip
         cell.Tag = h_Value
         Row.Cells.Add(cell)
         cell = New WPDateTimePickerCell(h_PickerType)
         cell.Value = h_Value
         cell.Tag = Tag
         Row.Cells.Add(cell)
         Rows.Insert(h_Index, Row)
         With Rows(h_Index)
            .Cells(0).ReadOnly = True
         End With
         Return Row
      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Same cell choice as AddItem without the geo string parsing, but both columns are read-only
   ''' and drawn light gray with a dark gray selection, so the entry is shown but cannot be edited.
   ''' </summary>
   Private Function AddElement(ByVal h_Field As String, ByVal h_Value As Object, ByVal h_Index As Integer, ByVal h_Tooltip As String, ByVal Tag As Object) As DataGridViewRow

      If h_Value Is Nothing Then
         Return Nothing
      End If

      Try
         Dim Row As New DataGridViewRow
         Dim Cell As DataGridViewCell
         Cell = New DataGridViewTextBoxCell
         If Not String.IsNullOrEmpty(h_Field) Then
            Cell.Value = h_Field + ";"
         End If
         Cell.ToolTipText = h_Tooltip
         Cell.Tag = h_Value
         Row.Cells.Add(Cell)
         Select Case True
            Case TypeOf h_Value Is Latitude
               Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Latitude)
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case TypeOf h_Value Is Longitude
               Cell = New GeoFieldCell(GeoCoordinate.ViewFormat.German, New Longitude)
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case TypeOf h_Value Is Bruch
               Cell = New RationalFieldCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case TypeOf h_Value Is Boolean
               Cell = New DataGridViewCheckBoxCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
            Case Else
               Cell = New DataGridViewTextBoxCell
               Cell.Value = h_Value
               Cell.Tag = Tag
               Row.Cells.Add(Cell)
         End Select
         Rows.Insert(h_Index, Row)
         With Rows(h_Index)
            .Cells(0).ReadOnly = True
            .Cells(1).ReadOnly = True
            With .Cells(0).Style
               .BackColor = System.Drawing.Color.LightGray
               .SelectionBackColor = System.Drawing.Color.DarkGray
               .SelectionForeColor = System.Drawing.Color.White
            End With
            With .Cells(1).Style
               .BackColor = System.Drawing.Color.LightGray
               .SelectionBackColor = System.Drawing.Color.DarkGray
               .SelectionForeColor = System.Drawing.Color.White
            End With
         End With
         Return Row
      Catch ex As Exception
         Return Nothing
      End Try

   End Function

   ''' <summary>
   ''' Editing is allowed only in the value column of a data row whose value cell has a Tag. Header
   ''' rows never qualify because their second cell has no Tag. The base handler runs in every case
   ''' through Finally, so CellBeginEdit subscribers still see the event, with Cancel already set.
   ''' </summary>
   Protected Overrides Sub OnCellBeginEdit(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
      Try
         If e.RowIndex = -1 OrElse e.ColumnIndex <= 0 Then
            e.Cancel = True
            Return
         End If
         With Rows(e.RowIndex).Cells(1)
            If .Tag Is Nothing Then
               e.Cancel = True
               Return
            End If
         End With
      Finally
         MyBase.OnCellBeginEdit(e)
      End Try
   End Sub

   ''' <summary>
   ''' Writes an edited value back into the XmlNode held by the value cell, formatted by the cell's
   ''' value type: geo coordinates in XMP notation, Bruch and Boolean values via ToString, and a
   ''' cleared cell as an empty string. _bInternValue is raised around the write so that
   ''' OnXMPNodeChanged, triggered by the node change, does not write the value back into the grid.
   ''' Afterwards the cell turns bold and SetDirty raises DataChanged.
   ''' </summary>
   Protected Overrides Sub OnCellValueChanged(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
      Try
         If e.RowIndex = -1 OrElse e.ColumnIndex <= 0 Then
            Return
         End If
         If _bInternValue Then
            Return
         End If
         With Rows(e.RowIndex).Cells(1)
            Dim xm = .Tag
            If Not xm Is Nothing AndAlso TypeOf .Tag Is Xml.XmlNode Then
               _bInternValue = True
               Select Case True
                  Case .Value Is Nothing : CType(.Tag, Xml.XmlNode).Value = ""
                  Case .ValueType Is GetType(GeoCoordinate) : CType(.Tag, Xml.XmlNode).Value = DirectCast(.Value, GeoCoordinate).ToString(GeoCoordinate.ViewFormat.XMP)
                  Case .ValueType Is GetType(Bruch) : CType(.Tag, Xml.XmlNode).Value = DirectCast(.Value, Bruch).ToString()
                  Case .ValueType Is GetType(String) : CType(.Tag, Xml.XmlNode).Value = CStr(.Value)
                  Case .ValueType Is GetType(Boolean) : CType(.Tag, Xml.XmlNode).Value = CBool(.Value).ToString()
                  Case .ValueType Is GetType(System.Object) : CType(.Tag, Xml.XmlNode).Value = .Value.ToString()
               End Select
               _bInternValue = False
               .Style.Font = New System.Drawing.Font(Font, FontStyle.Bold)
               SetDirty()
            End If
         End With
      Finally
         MyBase.OnCellValueChanged(e)
      End Try
   End Sub

   ''' <summary>
   ''' Toggles a header row when the click lands in its toggle area. That area is the leftmost
   ''' square of the row, as wide as the row is high, or the whole row when ToggleFullRowClick is
   ''' set. Example: a 22-pixel-high row reacts to clicks within 22 pixels of its left edge. The
   ''' test uses the current mouse position, converted to client coordinates. Clicks on entry rows
   ''' only reach the base handler.
   ''' </summary>
   Protected Overrides Sub OnCellClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
      Try
         If e.RowIndex = -1 Then
            Return
         End If
         If e.ColumnIndex = -1 Then
            Return
         End If
         If TypeOf Rows(e.RowIndex).Cells(0).Tag Is SectionInfo Then
            Dim h_DataGroup As SectionInfo = DirectCast(Rows(e.RowIndex).Cells(0).Tag, SectionInfo)
            Dim p = PointToClient(MousePosition)
            Dim w_Rect = GetRowDisplayRectangle(e.RowIndex, True)
            Dim w = w_Rect.Width
            If Not _ToggleFullRowClick Then
               w_Rect.Width = w_Rect.Height
            End If
            If w_Rect.Contains(p) Then
               SuspendLayout()
               Try
                  ' Collapse and Expand are called without an index, so they act on _CurrentRow.
                  If h_DataGroup.IsVisible Then
                     Collapse()
                  Else
                     Expand()
                  End If
                  InvalidateRow(e.RowIndex)
               Finally
                  ResumeLayout()
               End Try
            End If
            h_DataGroup = Nothing
         End If
      Finally
         MyBase.OnCellClick(e)
      End Try
   End Sub

   ''' <summary>
   ''' Double-clicks on header rows go through the same toggle logic as a click. Double-clicks on
   ''' the column header row are dropped without calling the base handler.
   ''' </summary>
   Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
      Select Case e.RowIndex
         Case -1
         Case Else
            If TypeOf Rows(e.RowIndex).Cells(0).Tag Is SectionInfo Then
               OnCellClick(e)
            End If
            MyBase.OnCellDoubleClick(e)
      End Select
   End Sub

   ''' <summary>
   ''' Simpler header painter with the signature of a CellPainting handler. Column 0 of a header row
   ''' paints only its border, or nothing when selected, records its bounds and invalidates column
   ''' 1. Column 1 then draws a glass bar, the fold glyph and the label across both columns. All
   ''' other cells paint normally.
   ''' </summary>
   <DebuggerStepThrough()>
   Private Sub DefaultOnCellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
      Dim w_Format As StringFormat
      Dim w_Brush As SolidBrush
      Dim w_Rect As Rectangle
      Dim ms As Integer
      Dim Grid As System.Windows.Forms.DataGridView = CType(sender, System.Windows.Forms.DataGridView)
      If e.RowIndex = -1 Then
         e.Paint(e.ClipBounds, e.PaintParts)
         Return
      End If
      If TypeOf Grid.Rows(e.RowIndex).Cells(0).Tag Is SectionInfo Then
         Dim w_r As DataGridViewRow = Grid.Rows(e.RowIndex)
         Select Case e.ColumnIndex
            Case 0
               If (e.State And DataGridViewElementStates.Selected) = 0 Then
                  e.Paint(e.CellBounds, DataGridViewPaintParts.Border)
               End If
               _LastBounds = e.CellBounds
               InvalidateCell(w_r.Cells(1))
               e.Handled = True
               Return
         End Select
         w_Brush = New SolidBrush(e.CellStyle.ForeColor)
         Try
            w_Format = New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
            w_Format.Alignment = StringAlignment.Near
            w_Format.LineAlignment = StringAlignment.Center
            w_Format.Trimming = StringTrimming.None
            ' Centers the 9-pixel glyph vertically: a 22-pixel cell gives (22 - 9) >> 1 = 6. The
            ' bar is widened back over column 0: with column 0 at X = 0 and column 1 at X = 100
            ' and 200 pixels wide, the bar starts at X = 1 and is 200 + 100 - 0 - 2 = 298 pixels
            ' wide.
            ms = (e.CellBounds.Height - 9) >> 1
            w_Rect = e.CellBounds
            w_Rect.Width += w_Rect.X - _LastBounds.X - 2
            w_Rect.X = _LastBounds.X + 1
            e.Paint(e.CellBounds, DataGridViewPaintParts.Border)
            Graphics.DrawGlassBar(w_Rect, e.CellStyle.BackColor, e.Graphics)
            Select Case DirectCast(w_r.Cells(0).Tag, SectionInfo).IsVisible
               Case False : e.Graphics.DrawImage(_ListPlus, ms + w_Rect.X, ms + w_Rect.Y, 9, 9)
               Case True : e.Graphics.DrawImage(_ListMinus, ms + w_Rect.X, ms + w_Rect.Y, 9, 9)
            End Select
            w_Rect.X += w_Rect.Height
            w_Rect.Width -= w_Rect.Height
            e.Graphics.DrawString(w_r.Cells(0).FormattedValue.ToString(), e.CellStyle.Font, w_Brush, w_Rect, w_Format)
         Finally
            w_Brush.Dispose()
            w_Format = Nothing
         End Try
         w_r = Nothing
         e.Handled = True
      Else
         e.Paint(e.CellBounds, e.PaintParts)
         e.Handled = True
      End If
      Grid = Nothing
   End Sub

#End Region

   ''' <summary>
   ''' Keeps the full row bounds for OnCellPainting, which draws header bars across the whole row
   ''' while painting column 1.
   ''' </summary>
   <DebuggerStepThrough()>
   Protected Overrides Sub OnRowPrePaint(e As DataGridViewRowPrePaintEventArgs)
      _RowBounds = e.RowBounds
      MyBase.OnRowPrePaint(e)
   End Sub

   ''' <summary>
   ''' Owner-draws the cells. A header row is drawn entirely while painting column 1, across the
   ''' row: a pressed or hover bar under the mouse, a gold or silver glass bar for the focused
   ''' current row, or otherwise a plain bar with a translucent highlight when selected. Then come
   ''' the fold glyph and the label with an optional 3D shadow. Entry rows get a glass bar as the
   ''' focused current row and a hover bar under the mouse; other cells paint normally. The base
   ''' method still runs afterwards, so CellPainting subscribers are called too.
   ''' </summary>
   <DebuggerStepThrough()>
   Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)
      Dim w_grpFont, w_SpaceChar, w_EmptyChar As System.Drawing.Color
      Try
         Select Case e.RowIndex
            Case -1 : e.Paint(e.ClipBounds, e.PaintParts)
            Case Else
               Dim w_CurrentRow As Integer = _CurrentRow
               Dim r_cellAddress As Point = CurrentCellAddress
               Dim w_CurrentCellColumn As Integer = r_cellAddress.X

               'Dim working variables
               Dim w_rowFontBrush As SolidBrush = Nothing
               Dim w_strFormat As StringFormat = Nothing
               Dim w_DataGroup As SectionInfo

               If TypeOf Rows(e.RowIndex).Cells(0).Tag Is SectionInfo Then
                  Dim w_SectionRow As DataGridViewRow = Rows(e.RowIndex)
                  w_DataGroup = DirectCast(w_SectionRow.Cells(0).Tag, SectionInfo)
                  Select Case e.ColumnIndex
                     Case 0
                        If (e.State And DataGridViewElementStates.Selected) = 0 Then
                           e.Paint(e.CellBounds, DataGridViewPaintParts.Border)
                        End If
                        _LastBounds = e.CellBounds
                        ' Column 0 leaves the header to column 1. When the clip misses column 1,
                        ' that cell is invalidated so the label spanning both columns is
                        ' repainted.
                        If Not e.ClipBounds.IntersectsWith(GetCellDisplayRectangle(1, e.RowIndex, False)) Then w_SectionRow.DataGridView.InvalidateCell(w_SectionRow.Cells(1))
                        e.Handled = True
                        Return
                  End Select
                  w_rowFontBrush = Nothing
                  Try
                     Dim w_Format As New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
                     w_Format.Alignment = StringAlignment.Near
                     w_Format.LineAlignment = StringAlignment.Center
                     w_Format.Trimming = StringTrimming.None
                     w_strFormat = w_Format
                     Dim w_RowBounds = e.CellBounds
                     ' Offset that centers the 9-pixel glyph vertically and insets it from the
                     ' bar's left edge by the same amount; a 22-pixel row gives 6.
                     Dim w_Cross As Integer = (w_RowBounds.Height - 9) >> 1
                     Dim w_isSelectedRow As Boolean = False
                     Dim r As Rectangle = _RowBounds
                     r.X += 1
                     r.Width -= 1
                     e.Paint(e.CellBounds, DataGridViewPaintParts.Border)

                     ' The hover bar is drawn one pixel lower and one pixel shorter, and the
                     ' rectangle is restored afterwards for the glyph and text.
                     If _MouseRow = e.RowIndex Then
                        r.Y += 1
                        r.Height -= 1
                        w_isSelectedRow = True
                        Select Case Skin.Skin.SkinStyle
                           Case Skin.Skin.SkinStyleMember.Windows8
                              If (System.Windows.Forms.Control.MouseButtons And MouseButtons.Left) <> 0 Then
                                 Graphics.DrawWin8Bar(r, e.Graphics, BarType.Pressed, Nothing)
                              Else
                                 Graphics.DrawWin8Bar(r, e.Graphics, BarType.Hover, Nothing)
                              End If
                           Case Else
                              If (System.Windows.Forms.Control.MouseButtons And MouseButtons.Left) <> 0 Then
                                 Graphics.DrawVistaBar(r, e.Graphics, BarType.Pressed, Nothing)
                              Else
                                 Graphics.DrawVistaBar(r, e.Graphics, BarType.Hover, Nothing)
                              End If
                        End Select
                        w_rowFontBrush = New SolidBrush(System.Drawing.Color.Black)
                        r.Y -= 1
                        r.Height += 1
                     ElseIf e.RowIndex = w_CurrentRow AndAlso _FocusControl AndAlso _FocusForm Then
                        w_isSelectedRow = True
                        If w_SectionRow.Selected Then
                           Graphics.DrawGlassBarLight(r, System.Drawing.Color.Gold, e.Graphics)
                        Else
                           Graphics.DrawGlassBarLight(r, System.Drawing.Color.Silver, e.Graphics)
                        End If
                        w_rowFontBrush = New SolidBrush(System.Drawing.Color.Black)
                     Else
                        Graphics.DrawBarOS(r, e.CellStyle.BackColor, e.Graphics)
                        If w_SectionRow.Selected Then
                           Dim w_Fill = System.Drawing.Color.FromArgb(128, System.Drawing.SystemColors.Highlight)
                           Using w_Selection As New SolidBrush(w_Fill)
                              e.Graphics.FillRectangle(w_Selection, r)
                           End Using
                        End If
                        w_rowFontBrush = New SolidBrush(e.CellStyle.ForeColor)
                     End If
                     ' The glyph is drawn only while the section is unloaded or is followed by an
                     ' entry row. A loaded section without entries, or a loaded last header,
                     ' therefore shows no glyph. MyOnMouseMove uses the same test for the hand
                     ' cursor.
                     If Not w_DataGroup.IsLoaded OrElse _
                        (e.RowIndex < (RowCount - 1) AndAlso Not TypeOf Rows(e.RowIndex + 1).Cells(0).Tag Is SectionInfo) Then
                        Select Case w_DataGroup.IsVisible
                           Case False : e.Graphics.DrawImage(_ListPlus, w_Cross + r.X, w_Cross + r.Y, 9, 9)
                           Case True : e.Graphics.DrawImage(_ListMinus, w_Cross + r.X, w_Cross + r.Y, 9, 9)
                        End Select
                     End If
                     ' The text starts one row height to the right, past the glyph square.
                     r.X += r.Height
                     r.Width -= r.Height
                     Dim w_valueString As String = w_SectionRow.Cells(0).FormattedValue.ToString()
                     ' On a highlighted bar, every section with a 3D direction gets a white shadow
                     ' offset down-right. Otherwise LowerRight draws a white shadow down-right,
                     ' UpperLeft a black shadow up-left, and None no shadow, before the label
                     ' itself is drawn.
                     If w_isSelectedRow AndAlso w_DataGroup.Text3D <> Text3DDirection.None Then
                        r.Offset(1, 1)
                        e.Graphics.DrawString(w_valueString, e.CellStyle.Font, BrushWhiteTransparent, r, w_strFormat)
                        r.Offset(-1, -1)
                     Else
                        Select Case w_DataGroup.Text3D
                           Case Text3DDirection.LowerRight
                              r.Offset(1, 1)
                              e.Graphics.DrawString(w_valueString, e.CellStyle.Font, BrushWhiteTransparent, r, w_strFormat)
                              r.Offset(-1, -1)
                           Case Text3DDirection.UpperLeft
                              r.Offset(-1, -1)
                              e.Graphics.DrawString(w_valueString, e.CellStyle.Font, BrushBlackTransparent, r, w_strFormat)
                              r.Offset(1, 1)
                        End Select
                     End If
                     e.Graphics.DrawString(w_valueString, e.CellStyle.Font, w_rowFontBrush, r, w_strFormat)
                  Finally
                     If Not w_rowFontBrush Is Nothing Then
                        w_rowFontBrush.Dispose()
                     End If
                     w_strFormat = Nothing
                  End Try
                  w_SectionRow = Nothing
                  e.Handled = True
               Else
                  Dim w_SectionRow = Rows(e.RowIndex)
                  Dim w_Rect = e.CellBounds
                  w_Rect.Width -= 1
                  w_Rect.Height -= 1
                  ' Focused current entry row: a read-only grid highlights the whole row, gold
                  ' when selected and silver otherwise; an editable grid makes only the current
                  ' cell gold and the others silver. The selection text color is set to black for
                  ' this paint call and restored afterwards, so the change stays limited to this
                  ' paint.
                  If e.RowIndex = w_CurrentRow AndAlso _FocusControl AndAlso _FocusForm Then
                     If [ReadOnly] Then
                        If w_SectionRow.Selected Then
                           Graphics.DrawGlassBarLight(w_Rect, System.Drawing.Color.Gold, e.Graphics)
                        Else
                           Graphics.DrawGlassBarLight(w_Rect, System.Drawing.Color.Silver, e.Graphics)
                        End If
                     Else
                        If e.ColumnIndex = w_CurrentCellColumn Then
                           Graphics.DrawGlassBarLight(w_Rect, System.Drawing.Color.Gold, e.Graphics)
                        Else
                           Graphics.DrawGlassBarLight(w_Rect, System.Drawing.Color.Silver, e.Graphics)
                        End If
                     End If
                     w_SpaceChar = e.CellStyle.SelectionForeColor
                     e.CellStyle.SelectionForeColor = System.Drawing.Color.Black
                     e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground)
                     e.CellStyle.SelectionForeColor = w_SpaceChar
                  ElseIf _MouseRow = e.RowIndex Then
                     w_Rect.Y += 1
                     w_Rect.Height -= 1
                     w_grpFont = System.Drawing.Color.Black
                     Select Case Skin.Skin.SkinStyle
                        Case Skin.Skin.SkinStyleMember.Windows8
                           If Not CurrentCell Is Nothing AndAlso _
                              _CurrentRow = e.RowIndex AndAlso _
                              e.ColumnIndex = CurrentCell.ColumnIndex Then
                              Graphics.DrawWin8Bar(w_Rect, e.Graphics, BarType.UserDefined, SystemColors.Highlight)
                              w_grpFont = SystemColors.HighlightText
                           Else
                              Graphics.DrawWin8Bar(w_Rect, e.Graphics, BarType.Hover, Nothing)
                           End If
                        Case Else
                           If Not CurrentCell Is Nothing AndAlso _
                              _CurrentRow = e.RowIndex AndAlso _
                              e.ColumnIndex = CurrentCell.ColumnIndex Then
                              Graphics.DrawVistaBar(w_Rect, e.Graphics, BarType.UserDefined, SystemColors.Highlight)
                              w_grpFont = SystemColors.HighlightText
                           Else
                              Graphics.DrawVistaBar(w_Rect, e.Graphics, BarType.Hover, Nothing)
                           End If
                     End Select
                     w_SpaceChar = e.CellStyle.SelectionForeColor
                     w_EmptyChar = e.CellStyle.ForeColor
                     e.CellStyle.SelectionForeColor = w_grpFont
                     e.CellStyle.ForeColor = w_grpFont
                     e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or DataGridViewPaintParts.ContentForeground)
                     e.CellStyle.SelectionForeColor = w_SpaceChar
                     e.CellStyle.ForeColor = w_EmptyChar
                  Else
                     e.Paint(e.CellBounds, e.PaintParts)
                  End If
                  w_SectionRow = Nothing
                  e.Handled = True
               End If
         End Select
      Finally
         MyBase.OnCellPainting(e)
      End Try
   End Sub

#Region "Focus Change"

   ''' <summary>
   ''' Losing focus removes the focus highlight, so the current row is repainted if it still exists.
   ''' </summary>
   Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
      MyBase.OnLeave(e)
      _FocusControl = False
      If _CurrentRow > -1 Then
         If _CurrentRow < RowCount Then
            InvalidateRow(_CurrentRow)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Gaining focus turns the focus highlight on again for the current row.
   ''' </summary>
   Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
      MyBase.OnEnter(e)
      _FocusControl = True
      If _CurrentRow > -1 Then
         If _CurrentRow < RowCount Then
            InvalidateRow(_CurrentRow)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Form activation restores the focus highlight. Update repaints at once instead of waiting for
   ''' the next paint cycle.
   ''' </summary>
   Private Sub OnActivateForm(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _Form.Enter, _Form.Activated
      _FocusForm = True
      If _CurrentRow > -1 Then
         If _CurrentRow < RowCount Then
            InvalidateRow(_CurrentRow)
            Update()
         End If
      End If
   End Sub

   Private Sub OnDeactivateForm(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _Form.Deactivate, _Form.Leave
      _FocusForm = False
      If _CurrentRow > -1 Then
         If _CurrentRow < RowCount Then
            InvalidateRow(_CurrentRow)
            Update()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Keeps _Form in step with the parent chain. Assigning the WithEvents field moves the
   ''' activation handlers to the new form.
   ''' </summary>
   Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
      _Form = FindForm()
      MyBase.OnParentChanged(e)
   End Sub

#End Region

#Region "MouseMove"

   Protected Overrides Sub OnRowEnter(ByVal e As DataGridViewCellEventArgs)
      ' store the index of the row
      _CurrentRow = e.RowIndex
      ' Invalidate the selected row.
      Select Case e.RowIndex
         Case Is < 0
         Case Else : InvalidateRow(e.RowIndex)
      End Select
      MyBase.OnRowEnter(e)
   End Sub

   Protected Overrides Sub OnRowLeave(ByVal e As DataGridViewCellEventArgs)
      ' Invalidate the row being left.
      Select Case e.RowIndex
         Case Is < 0
         Case Else : InvalidateRow(e.RowIndex)
      End Select
      MyBase.OnRowLeave(e)
   End Sub

   Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      Call MyOnMouseMove(e.Location)
      MyBase.OnMouseMove(e)
   End Sub

   ''' <summary>
   ''' Single tick: the timer is stopped and disposed first so it fires only once. Hover tracking
   ''' then re-runs at the current mouse position, because the rows have scrolled under a mouse that
   ''' did not move.
   ''' </summary>
   Private Sub OnMouseTimer(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _MouseTimer.Tick
      _MouseTimer.Stop()
      _MouseTimer.Dispose()
      _MouseTimer = Nothing
      Call MyOnMouseMove(PointToClient(MousePosition))
   End Sub

   ''' <summary>
   ''' Updates hot tracking and the cursor for a client point. When the hovered row changes, the
   ''' nearest visible row above the old one, the old row and the new row are invalidated and
   ''' painted at once. _MouseRow is first clamped to the last row, in case rows were removed since
   ''' it was set.
   ''' </summary>
   Private Sub MyOnMouseMove(ByVal p As Point)
      Dim w_HitRow As Integer = HitTest(p)
      If _HotTracking Then
         If w_HitRow <> _MouseRow Then
            If _MouseRow >= RowCount Then
               _MouseRow = RowCount - 1
            End If
            For fm_row = _MouseRow - 1 To 0 Step -1
               If Rows(fm_row).Visible Then
                  InvalidateRow(fm_row)
                  Exit For
               End If
            Next fm_row
            If _MouseRow > -1 AndAlso _MouseRow < RowCount Then
               InvalidateRow(_MouseRow)
            End If
            _MouseRow = w_HitRow
            If _MouseRow > -1 AndAlso _MouseRow < RowCount Then
               InvalidateRow(_MouseRow)
            End If
            Update()
         End If
      End If

      ' The hand cursor appears only over the toggle area of a header that shows a fold glyph,
      ' using the same rules as OnCellPainting and OnCellClick. Everywhere else the default cursor
      ' is restored.
      If w_HitRow > -1 AndAlso TypeOf Rows(w_HitRow).Cells(0).Tag Is SectionInfo Then
         Dim w_Rect = GetRowDisplayRectangle(w_HitRow, True)
         Dim w_pointWidth = w_Rect.Width
         Dim w_SectionHeader As SectionInfo = DirectCast(Rows(w_HitRow).Cells(0).Tag, SectionInfo)

         If Not w_SectionHeader.IsLoaded OrElse _
            (w_HitRow < (RowCount - 1) AndAlso Not TypeOf Rows(w_HitRow + 1).Cells(0).Tag Is SectionInfo) Then
            If Not ToggleFullRowClick Then
               w_Rect.Width = w_Rect.Height
            End If

            If w_Rect.Contains(p) Then
               If Cursor IsNot Cursors.Hand Then
                  Cursor = Cursors.Hand
               End If
               Return
            End If
         End If
      End If

      If Cursor IsNot Cursors.Default Then
         Cursor = Cursors.Default
      End If

   End Sub

   ''' <summary>
   ''' Each wheel step creates or restarts the 10 ms timer, so a burst of wheel events triggers a
   ''' single hover update after the last step.
   ''' </summary>
   Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
      MyBase.OnMouseWheel(e)
      If _MouseTimer Is Nothing Then
         _MouseTimer = New Timer With {.Interval = 10}
      Else
         _MouseTimer.Stop()
      End If
      _MouseTimer.Start()
   End Sub

   ''' <summary>
   ''' Clears the hover state and repaints the row that had it.
   ''' </summary>
   Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      If _MouseRow > -1 AndAlso _MouseRow < RowCount Then
         InvalidateRow(_MouseRow)
      End If
      _MouseRow = -1
      If Cursor IsNot Cursors.Default Then
         Cursor = Cursors.Default
      End If
      MyBase.OnMouseLeave(e)
   End Sub

   ''' <summary>
   ''' Pressing and releasing repaint the row under the mouse, so a header's pressed bar, which
   ''' depends on the left button state, appears and disappears.
   ''' </summary>
   Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim hit As Integer = HitTest(e.Location)
      If hit > -1 AndAlso hit < RowCount Then
         InvalidateRow(hit)
      End If
      MyBase.OnMouseDown(e)
   End Sub

   Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
      Dim hit As Integer = HitTest(e.Location)
      If hit > -1 AndAlso hit < RowCount Then
         InvalidateRow(hit)
      End If
      MyBase.OnMouseUp(e)
   End Sub

   ''' <summary>
   ''' Returns the index of the row whose display rectangle contains p, or -1. The scan starts at
   ''' the first displayed scrolling row and stops once it has counted more visible rows than are
   ''' displayed, so rows scrolled out of view are not tested.
   ''' </summary>
   Protected Overloads Function HitTest(p As Point) As Integer
      Dim w_dispCnt As Integer = DisplayedRowCount(True)
      Dim w_num As Integer = 0
      Dim w_idx As Integer
      For w_idx = FirstDisplayedScrollingRowIndex To (RowCount - 1)
         Dim w_Rect As Rectangle
         If (w_idx <> -1) Then
            w_Rect = GetRowDisplayRectangle(w_idx, True)
         End If
         If w_Rect.Contains(p) Then
            Return w_idx
         End If

         If Rows(w_idx).Visible Then
            w_num += 1
         End If
         If (w_num > w_dispCnt) Then
            Return -1
         End If
      Next w_idx
      Return -1
   End Function

   ''' <summary>
   ''' Selects and focuses row p_idx for the type-ahead search; without p_Shift the old selection is
   ''' cleared first. A hidden row returns False, so the search moves on to the next candidate. A
   ''' row above the view becomes the first displayed row, and a row beyond the view scrolls the
   ''' view down to it; an InvalidOperationException from that scroll is ignored. ResumeLayout runs
   ''' on every return path through Finally.
   ''' </summary>
   Private Function SetSelectedRow(ByVal p_idx As Integer, Optional ByVal p_Shift As Boolean = False) As Boolean
      If RowCount = 0 Then
         Return False
      End If
      Try
         SuspendLayout()
         If Not p_Shift Then
            ClearSelection()
         End If
         With Rows(p_idx)
            If .Visible Then
               .Selected = True
               .Cells(1).Selected = True
               .Cells(0).Selected = True
            Else
               Return False
            End If
         End With
         If p_idx < FirstDisplayedScrollingRowIndex Then
            FirstDisplayedScrollingRowIndex = p_idx
         ElseIf p_idx > (FirstDisplayedScrollingRowIndex + DisplayedRowCount(False)) Then
            Try
               FirstDisplayedScrollingRowIndex = (p_idx - DisplayedRowCount(False))
            Catch ex As InvalidOperationException
            End Try
         End If
         CurrentCell = Rows(p_idx).Cells(0)
         Return True
      Finally
         ResumeLayout()
      End Try
   End Function

#End Region

#Region "Verstecken/offenlegen"

   ''' <summary>
   ''' Lädt die Einträge einer Section aus den XMP-Daten und fügt sie unter ihrer Kopfzeile ein.
   ''' </summary>
   Private Sub AddItems(ByVal h_Section As SectionInfo)
      ' Needs a document and a header row. A section name the document does not know leaves the
      ' section unloaded.
      If _XMP Is Nothing OrElse h_Section.Header Is Nothing Then
         Return
      End If
      Dim w_Section As INI.Section = _XMP.XMPItems.Item(h_Section.RawName, False)
      If w_Section Is Nothing Then
         Return
      End If
      SuspendLayout()
      Try
         ' Entries are inserted directly below the header in key order, and the position advances
         ' only for rows that were actually added. Example: with the header at row 4 and three
         ' keys, the rows are 5, 6 and 7; if the second key has no value, the third lands on row
         ' 6.
         Dim w_Position As Integer = h_Section.Header.Index + 1
         Dim w_Keys() As INI.Key = w_Section.Keys
         For i As Integer = 0 To w_Keys.GetUpperBound(0)
            ' AddItem fügt die Zeile selbst an der übergebenen Position ein
            Dim w_Row As DataGridViewRow = AddItem(w_Keys(i).Name, w_Keys(i).Value, w_Position, w_Keys(i).Name, w_Keys(i).Tag)
            If w_Row Is Nothing Then
               Continue For
            End If
            w_Position += 1
         Next
         ' The section is marked loaded even when no row was added, so later expansions only show
         ' existing rows.
         h_Section.IsLoaded = True
      Finally
         ResumeLayout()
      End Try
   End Sub

   ''' <summary>
   ''' Hides the entry rows from h_FirstRow up to the next header row or the end of the grid. A
   ''' value of -1 does nothing.
   ''' </summary>
   Private Sub HideItems(ByVal h_FirstRow As Integer)

      Select Case h_FirstRow
         Case -1 : Return
      End Select

      SuspendLayout()
      Try

         For i = h_FirstRow To RowCount - 1
            With Rows(i)
               If TypeOf .Cells(0).Tag Is SectionInfo Then
                  Return
               End If
               .Visible = False
            End With
         Next

      Finally
         ResumeLayout()
      End Try

   End Sub

   ''' <summary>
   ''' Counts the sections present in the current document. Sections remembered from earlier
   ''' documents but absent now are not counted.
   ''' </summary>
   Public Function SectionCount() As Integer
      Dim w_Count As Integer = 0
      For i = 0 To _Sections.Count - 1
         If _Sections(i).IsExisting Then
            w_Count += 1
         End If
      Next
      Return w_Count
   End Function

   ''' <summary>
   ''' Folds in a header row, by default the current one. Nothing happens if the row is not a header
   ''' or is already collapsed. Its entries stay loaded and are only hidden.
   ''' </summary>
   Public Sub Collapse(Optional ByVal h_rowIndex As Integer = -1)
      Dim Rec As SectionInfo
      If RowCount = 0 Then
         Return
      End If
      If h_rowIndex < 0 Then
         h_rowIndex = _CurrentRow
      End If
      If h_rowIndex >= 0 AndAlso h_rowIndex <= RowCount - 1 Then
         If TypeOf Rows(_CurrentRow).Cells(0).Tag Is SectionInfo Then
            Dim Row As DataGridViewRow = Rows(_CurrentRow)
            Rec = DirectCast(Row.Cells(0).Tag, SectionInfo)
            If Rec.IsVisible Then
               Rec.IsVisible = False
            Else
               Return
            End If
            HideItems(h_rowIndex + 1)
            InvalidateRow(h_rowIndex)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Unfolds a header row, by default the current one. Loaded entries are shown again, and an
   ''' unloaded section gets its rows inserted by AddItems. An active filter is then reapplied to
   ''' the rows just shown.
   ''' </summary>
   Public Sub Expand(Optional ByVal h_rowIndex As Integer = -1)
      Dim Rec As SectionInfo
      If RowCount = 0 Then
         Return
      End If
      If h_rowIndex < 0 Then
         h_rowIndex = _CurrentRow
      End If
      If h_rowIndex >= 0 AndAlso h_rowIndex <= RowCount - 1 Then
         If TypeOf Rows(_CurrentRow).Cells(0).Tag Is SectionInfo Then
            Dim Row As DataGridViewRow = Rows(_CurrentRow)
            Rec = DirectCast(Row.Cells(0).Tag, SectionInfo)
            If Not Rec.IsVisible Then
               Rec.IsVisible = True
            Else
               Return
            End If
            If Rec.IsLoaded Then
               ShowItems(h_rowIndex + 1)
            Else
               AddItems(Rec)
            End If
            InvalidateRow(h_rowIndex)
            Filter()
         End If
      End If
   End Sub

   ''' <summary>
   ''' Marks every header collapsed and hides every entry row. Loaded state is kept, so a later
   ''' Expand only shows the rows again.
   ''' </summary>
   Public Sub CollapseAll()
      Dim w_DataGroup As SectionInfo
      If _XMP Is Nothing Then
         Return
      End If
      Try
         SuspendLayout()
         For Each Row As DataGridViewRow In Rows
            If TypeOf Row.Cells(0).Tag Is SectionInfo Then
               w_DataGroup = DirectCast(Row.Cells(0).Tag, SectionInfo)
               w_DataGroup.IsVisible = False
            Else
               Row.Visible = False
            End If
         Next Row
      Finally
         ResumeLayout()
      End Try
   End Sub

   ''' <summary>
   ''' Works through the section list rather than the rows. Loaded sections present in the document
   ''' are marked visible and their rows shown, unloaded ones get their rows inserted, and the
   ''' filter is reapplied at the end.
   ''' </summary>
   Public Sub ExpandAll()
      If _XMP Is Nothing Then
         Return
      End If
      Try
         SuspendLayout()
         For i = 0 To _Sections.Count - 1
            With _Sections(i)
               If .IsExisting Then
                  If .IsLoaded Then
                     .IsVisible = True
                     ShowItems(.Header.Index + 1)
                  Else
                     AddItems(_Sections(i))
                  End If
               End If
            End With
         Next
         Filter()
      Finally
         ResumeLayout()
      End Try
   End Sub

   ''' <summary>
   ''' Counterpart of HideItems: shows the entry rows from h_FirstRow up to the next header row.
   ''' </summary>
   Private Sub ShowItems(ByVal h_FirstRow As Integer)

      If h_FirstRow = -1 Then
         Return
      End If

      SuspendLayout()
      Try

         For i = h_FirstRow To RowCount - 1
            With Rows(i)
               If TypeOf .Cells(0).Tag Is SectionInfo Then
                  Return
               End If
               .Visible = True
            End With
         Next

      Finally
         ResumeLayout()
      End Try

   End Sub

#End Region

#Region "Keyboard Control"

   ''' <summary>
   ''' Type-ahead search on the labels in column 0. A key within 500 ms of the previous one extends
   ''' the search text, a repeated key restarts with that key and moves to the next match, and after
   ''' a pause a new one-key search starts below the current row. Matching trims leading dots and
   ''' spaces, compares the prefix without case, searches down to the end and then wraps from the
   ''' top. Keys outside the accepted set clear the search text, and Static locals keep the state
   ''' between key presses.
   ''' </summary>
   Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
      Static s_Text As String = ""
      Static s_CharLast As Char = Nothing
      Static s_Time As Date = Now
      Static s_DBCheck As Boolean = False
      Dim w_index As Integer
      Dim w_compareText As String
      Dim w_DBCheckSecond As Integer = 0

      Try
         Dim w_Start As Date = Now
         Select Case e.KeyChar.ToString().ToLower()
            ' String ranges: "`" To "{" takes the lower-case letters a to z, plus the listed
            ' digits and characters; the key is lower-cased before the comparison.
            Case "`" To "{", "1" To "8", "å", "÷", "ý", "Å", "×", "Ý", "Þ"
            Case Else
               s_Text = ""
               Return
         End Select
         Try

            ' s_DBCheck is True only while a key is being processed, and s_Time lies 500 ms after
            ' the last key. Example: "e" then "x" within 500 ms searches "ex" starting at the
            ' selected row, so the row just found for "e" can match again; "e" then "e" searches
            ' "e" starting at the row after it.
            If s_DBCheck OrElse w_Start < s_Time Then
               Select Case True
                  Case s_CharLast = e.KeyChar
                     s_Text = e.KeyChar
                     w_DBCheckSecond = 1
                  Case Else
                     s_Text &= e.KeyChar
                     w_DBCheckSecond = 0
               End Select
            Else
               s_Text = e.KeyChar
               w_DBCheckSecond = 1
            End If

            w_compareText = s_Text.ToLower()
            s_DBCheck = True
            Select Case RowCount
               Case 0 : Exit Sub
            End Select

            Dim w_CurrentRow As Integer = 0
            Select Case SelectedRows.Count
               Case 0
               Case Else : w_CurrentRow = SelectedRows(0).Index
            End Select

            For w_index = w_CurrentRow + w_DBCheckSecond To (RowCount - 1)
               Select Case String.IsNullOrEmpty(CStr(Rows(w_index).Cells(0).Value))
                  Case True : Continue For
               End Select
               Select Case Strings.Left(CStr(Rows(w_index).Cells(0).Value).TrimStart("."c, " "c), w_compareText.Length).ToLower() <> w_compareText
                  Case True : Continue For
               End Select
               If SetSelectedRow(w_index, False) Then
                  Exit Sub
               End If
            Next w_index

            For w_index = 0 To w_CurrentRow
               Select Case String.IsNullOrEmpty(CStr(Rows(w_index).Cells(0).Value))
                  Case True : Continue For
               End Select
               Select Case Strings.Left(CStr(Rows(w_index).Cells(0).Value).TrimStart("."c, " "c), w_compareText.Length).ToLower() <> w_compareText
                  Case True : Continue For
               End Select
               If SetSelectedRow(w_index, False) Then
                  Exit Sub
               End If
            Next w_index
         Finally
            ' Runs on every exit, including the one for an empty grid, so the timing and repeat
            ' detection always see this key.
            s_Time = Now.AddMilliseconds(500)
            s_CharLast = e.KeyChar
            s_DBCheck = False
         End Try

      Finally
         MyBase.OnKeyPress(e)
      End Try

   End Sub

   ''' <summary>
   ''' Rebuilds the grid after the document reports new data. Clearing and then reassigning the same
   ''' document resets every section and reloads the expanded ones under fresh header rows.
   ''' </summary>
   Private Sub OnXMPRefreshData(ByVal sender As Object, e As Document.XMPRefreshEventArgs) Handles _XMP.DataRefresh
      Dim h_XMP As Document = _XMP
      XMPData = Nothing
      XMPData = h_XMP
   End Sub

   ''' <summary>
   ''' Mirrors a change made in the document into the grid. A text node inside an attribute is
   ''' replaced by that attribute before the comparison. The first row whose value cell holds the
   ''' node gets the converted value, and date, geo and fraction values are also stored in column
   ''' 0's Tag. _bInternValue keeps OnCellValueChanged from writing the value back, and changes the
   ''' grid made itself are ignored here for the same reason.
   ''' </summary>
   Private Sub OnXMPNodeChanged(sender As Object, e As Xml.XmlNodeChangedEventArgs) Handles _XMP.NodeChanged
      Dim Node As System.Xml.XmlNode = e.Node
      Dim xNode As Object
      If _bInternValue Then
         Return
      End If

      If Node.NodeType = Xml.XmlNodeType.Text AndAlso
         Node.ParentNode.NodeType = Xml.XmlNodeType.Attribute Then
         Node = Node.ParentNode
      End If

      For Each x As DataGridViewRow In Rows
         If x.Cells(1).Tag Is Node Then
            _bInternValue = True
            Dim FieldType As Object = Nothing
            Try
               xNode = Document.GenerateCheckedValue(Node.Value, FieldType)
               Select Case True
                  Case TypeOf FieldType Is TimeBasics.DateTimeType
                     x.Cells(0).Tag = xNode
                     x.Cells(1).Value = Node.Value
                  Case TypeOf xNode Is GeoCoordinate
                     x.Cells(0).Tag = xNode
                     x.Cells(1).Value = xNode.ToString()
                  Case TypeOf xNode Is Bruch
                     x.Cells(0).Tag = xNode
                     x.Cells(1).Value = xNode.ToString()
                  Case Else : x.Cells(1).Value = xNode.ToString()
               End Select
            Finally
               _bInternValue = False
            End Try
            Exit For
         End If
      Next

   End Sub

   ''' <summary>
   ''' Every path, including the early Exit Sub ones, ends in the base handler through Finally. Keys
   ''' handled here only set SuppressKeyPress.
   ''' </summary>
   Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
      Try
         Select Case e.KeyData
            ' Apps opens the delete menu below the current cell, first scrolling until the cell
            ' has a display rectangle. The address is recorded so the menu click knows a cell was
            ' chosen. The menu is not shown while the cell is being edited.
            Case Keys.Apps
               Dim iCoord As Point = CurrentCellAddress
               If iCoord.Equals(_PointEmpty) Then Return
               Dim cellRect As System.Drawing.Rectangle
               Do
                  cellRect = GetCellDisplayRectangle(iCoord.X, iCoord.Y, False)
                  If cellRect.IsEmpty Then _
                      FirstDisplayedCell = CurrentCell Else Exit Do
               Loop
               Dim topLeft As System.Drawing.Point = cellRect.Location
               topLeft.Offset(0, cellRect.Height)
               _GridCellOfContextMenu = CurrentCellAddress
               If CurrentCell.IsInEditMode = False Then _
                   _ContextMenu.Show(PointToScreen(topLeft), ToolStripDropDownDirection.Default)
            ' Alt+Down jumps to the next header row in the same column, or to the last row when no
            ' header follows; without a current cell it goes straight to the last row. Alt+Up
            ' mirrors this upward.
            Case Keys.Down Or Keys.Alt
               e.SuppressKeyPress = True
               If RowCount = 0 Then
                  Exit Select
               End If
               Dim w_cell As Point = CurrentCellAddress
               If w_cell.X = -1 Then
                  w_cell.X = 0
               End If
               If w_cell.Y = -1 Then
                  CurrentCell = Rows(RowCount - 1).Cells(w_cell.X)
                  Exit Select
               End If
               For iii = w_cell.Y + 1 To RowCount - 1
                  If TypeOf Rows(iii).Cells(0).Tag Is SectionInfo Then
                     CurrentCell = Rows(iii).Cells(w_cell.X)
                     Exit Sub
                  End If
               Next iii
               CurrentCell = Rows(RowCount - 1).Cells(w_cell.X)
            Case Keys.Up Or Keys.Alt
               e.SuppressKeyPress = True
               If RowCount = 0 Then
                  Exit Select
               End If
               Dim w_cell As Point = CurrentCellAddress
               If w_cell.X = -1 Then
                  w_cell.X = 0
               End If
               If w_cell.Y = -1 Then
                  CurrentCell = Rows(0).Cells(w_cell.X)
                  Exit Select
               End If
               For iii = w_cell.Y - 1 To 0 Step -1
                  If TypeOf Rows(iii).Cells(0).Tag Is SectionInfo Then
                     CurrentCell = Rows(iii).Cells(w_cell.X)
                     Exit Sub
                  End If
               Next iii
               CurrentCell = Rows(0).Cells(w_cell.X)
            ' Plus and minus expand or collapse only on header rows. On entry rows the key goes on
            ' to the base handler without being suppressed.
            Case Keys.Add, Keys.Oemplus
               If TypeOf Rows(_CurrentRow).Cells(0).Tag Is SectionInfo Then
                  Expand()
                  e.SuppressKeyPress = True
                  Exit Sub
               End If
            Case Keys.Subtract, Keys.OemMinus
               If TypeOf Rows(_CurrentRow).Cells(0).Tag Is SectionInfo Then
                  Collapse()
                  e.SuppressKeyPress = True
                  Exit Sub
               End If
            ' F3, Ctrl+F and Ctrl+F3 show or hide the filter box.
            Case Keys.F3, Keys.F Or Keys.Control, Keys.F3 Or Keys.Control
               e.SuppressKeyPress = True
               ToggleFilterTextBox()
               Exit Sub
         End Select
      Finally
         MyBase.OnKeyDown(e)
      End Try
   End Sub

   ''' <summary>
   ''' Deletes the selection once the menu was opened for a recorded cell. Header rows contribute
   ''' their section's raw name, and entry rows their field name from the tooltip, cut before "("
   ''' when the tooltip contains ")"; for example "Name (x)" gives "Name ". Nodes are removed before
   ''' sections, each list from its end, with document events suspended. Then the document and the
   ''' grid are refreshed.
   ''' </summary>
   Private Sub OnContextMenuItemClicked(ByVal h_Sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles _ContextMenu.ItemClicked

      ' The menu is closed first so it does not stay open while the document is changed.
      _ContextMenu.Close()

      Try

         Select Case e.ClickedItem.Name
            Case "mnuDelete"

               If _GridCellOfContextMenu.Equals(_PointEmpty) Then
                  Return
               End If

               Dim fields As New List(Of String)
               Dim descriptions As New List(Of String)
               Dim Row As DataGridViewRow
               Dim cell As DataGridViewCell

               For Each Row In SelectedRows
                  cell = Row.Cells(0)
                  Select Case True
                     Case TypeOf cell.Tag Is SectionInfo
                        Dim ds = DirectCast(cell.Tag, SectionInfo)
                        descriptions.Add(ds.RawName)
                     Case cell.ToolTipText.Contains(")")
                        fields.Add(cell.ToolTipText.Split("("c)(0))
                     Case Else
                        fields.Add(cell.ToolTipText)
                  End Select
                  cell = Nothing
               Next Row

               _XMP.SuspendEvents()

               For i = fields.Count - 1 To 0 Step -1
                  _XMP.RemoveXMPNode(fields(i))
               Next i

               For i = descriptions.Count - 1 To 0 Step -1
                  _XMP.RemoveSection(descriptions(i))
               Next i

               _XMP.ResumeEvents()
               _XMP.Refresh()
               Refresh()

         End Select

      Finally
         ' Always clears the recorded cell, so the next delete needs the menu to be opened again
         ' with the Apps key.
         _GridCellOfContextMenu = _PointEmpty
      End Try

   End Sub

#End Region

   ''' <summary>
   ''' Captures the current behaviour settings as defaults. Call it before LoadProperties or
   ''' ResetProperties, which otherwise fall back to False.
   ''' </summary>
   Public Sub InitDefaults() Implements Initialization.Initable.InitDefaults
      _InitHotTracking = _HotTracking
      _InitToggleFullRowClick = _ToggleFullRowClick
   End Sub

   ''' <summary>
   ''' Reads both settings from keys prefixed with the control's name, for example
   ''' "XMPGrid1HotTracking" for a control named XMPGrid1. KeyExt receives the captured default
   ''' together with each key.
   ''' </summary>
   Public Sub LoadProperties(section As INI.Section) Implements Initialization.Initable.LoadProperties
      _ToggleFullRowClick = section.KeyExt(MyBase.Name + "ToggleFullRowClick", _InitToggleFullRowClick)
      _HotTracking = section.KeyExt(MyBase.Name + "HotTracking", _InitHotTracking)
   End Sub

   ''' <summary>
   ''' Read-only view of the control name used as key prefix; it hides the settable Name from
   ''' callers that use the XMPGrid type.
   ''' </summary>
   Public Shadows ReadOnly Property Name As String
      Get
         Return MyBase.Name
      End Get
   End Property

   Public Sub ResetProperties() Implements Initialization.Initable.ResetProperties
      _HotTracking = _InitHotTracking
      _ToggleFullRowClick = _InitToggleFullRowClick
   End Sub

   ''' <summary>
   ''' Writes the same keys that LoadProperties reads.
   ''' </summary>
   Public Sub SaveProperties(section As INI.Section) Implements Initialization.Initable.SaveProperties
      section.Key(MyBase.Name & "ToggleFullRowClick") = _ToggleFullRowClick
      section.Key(MyBase.Name & "HotTracking") = _HotTracking
   End Sub

   Public ReadOnly Property SourceType As Type Implements Initialization.Initable.SourceType
      Get
         Return Me.GetType()
      End Get
   End Property

   Public Property DoInit As Boolean Implements Initialization.Initable.DoInit
      Get
         Return _DoInit
      End Get
      Set(value As Boolean)
         _DoInit = value
      End Set
   End Property

#Region "Textbox"

#Region "Toggle Filter Textbox"

   ''' <summary>
   ''' Shows or hides the filter box, which lies as a panel over the column header row.
   ''' </summary>
   Public Sub ToggleFilterTextBox()
      If _FilterTextBoxVisible Then
         _FilterTextBoxVisible = False
         ' Releasing the scroll bar field first detaches its VisibleChanged handler.
         _VerticalSrollBar = Nothing
         If _Panel IsNot Nothing Then
            If _FilterDelButton IsNot Nothing Then
               _Panel.Controls.Remove(_FilterDelButton)
               _FilterDelButton.Dispose()
            End If
            If _FilterTextBox IsNot Nothing Then
               _Panel.Controls.Remove(_FilterTextBox)
               _FilterTextBox.Dispose()
            End If
            Controls.Remove(_Panel)
            _Panel.Dispose()
         End If
         _FilterTextBox = Nothing
         _Panel = Nothing
         _FilterDelButton = Nothing
         ' Hiding: the saved header settings come back, and row visibility is rebuilt from the
         ' sections. Every entry under an expanded header is shown and every other entry hidden,
         ' which removes the filter's effect. The form's cancel button is restored when it was
         ' taken.
         Try
            SuspendLayout()
            ' Alte Darstellungsoptionen wieder einblenden
            ColumnHeadersVisible = _ColumnHeadersVisible
            ColumnHeadersHeight = _ColumnHeadersHeight
            ColumnHeadersHeightSizeMode = _HeaderSizing
            ' Aktuelle Cell spiechern für wiederherstellung
            Dim w_CurrentCell As DataGridViewCell = CurrentCell
            ' Aktuellen Status der Zeile setzen
            Dim w_bVisible As Boolean = True
            ' Alle Zeilen durchlaufen und sichtbar oder unsichtbar machen
            For iRow As Integer = 0 To RowCount - 1
               Dim aktRow As DataGridViewRow = Rows(iRow)
               If TypeOf aktRow.Cells(0).Tag Is SectionInfo Then
                  With DirectCast(aktRow.Cells(0).Tag, SectionInfo)
                     ' Zeilen mit Überschrift => Status neu setzen und speichern
                     w_bVisible = .IsVisible
                  End With
               Else
                  ' Zeile verstecken/anzeigen
                  aktRow.Visible = w_bVisible
               End If
            Next
            ' Den Fokus wieder in deine Zelle setzen
            Try : CurrentCell = w_CurrentCell : Catch ex As Exception : End Try
            If _FormChangeCancel Then
               _FormChangeCancel = False
               FindForm.CancelButton = _CancelControl
            End If
         Finally
            ResumeLayout()
         End Try
      Else
         ' Anzeigeparameter initialisieren
         _ColumnHeadersHeight = ColumnHeadersHeight
         ' Showing: the header settings are saved, and the header row is forced visible and 23
         ' pixels high, so the 21-pixel panel placed at (1, 1) covers it.
         _ColumnHeadersVisible = ColumnHeadersVisible
         _HeaderSizing = ColumnHeadersHeightSizeMode
         ' Standart-Anzeigeparameter setzen
         ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
         ColumnHeadersHeight = 23
         ColumnHeadersVisible = True
         ' Panel erzeugen
         _Panel = New Panel()
         _FilterTextBox = New System.Windows.Forms.TextBox()
         _FilterDelButton = New Button()
         ' und aufbereiten
         With _Panel
            .Location = New Point(1, 1)
            .Size = New Size(DisplayRectangle.Width - 2, _cPanelHeight)
            .BorderStyle = BorderStyle.None
            .Controls.Add(_FilterTextBox)
            .Controls.Add(_FilterDelButton)
            .BackColor = _FilterTextBox.BackColor
         End With
         Controls.Add(_Panel)
         ' Textbox aufbereiten
         With _FilterTextBox
            ' Den Rahmen entfernen
            .BorderStyle = BorderStyle.None
            Dim MeasureSize = TextRenderer.MeasureText("!", .Font)
            ' Texthöhe global und intern zuweisen
            Dim TextBoxHeight = MeasureSize.Height
            ' The text box is centered vertically in the panel and sized to leave room for the
            ' 17-pixel button and its gaps. Example: a 300-pixel panel and a 13-pixel text height
            ' give 300 - 3 - 13 - 3 - 4 - 3 = 274 pixels.
            .Location = New Point(3 - _Panel.DisplayRectangle.X, _Panel.DisplayRectangle.Height - TextBoxHeight >> 1)
            .Width = _Panel.Width - 3 - TextBoxHeight - 3 - 4 - 3
            ' Die Textbox anzeigen
            .Show()
            ' Das Panel anzeigen
            _Panel.Show()
            ' Den Fokus ordentlich zuweisen (zu viel des gutes, jetzt geht es)
            .Select()
            ' Send-Keys-Ereignis signalisieren
            _SendKeys = True
            ' Sends a fixed keystroke sequence to the text box just selected. _SendKeys makes
            ' OnTextboxChange swallow the first empty-text change that follows.
            SendKeys.Send("%ſɁ͑Ѽ")
         End With
         With _FilterDelButton
            .Size = New Size(17, 17)
            .Location = New Point(_FilterTextBox.Left + _FilterTextBox.Width + 3, _Panel.DisplayRectangle.Height - .Height >> 1)
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
            .Show()
            .Invalidate()
         End With
         ' The form's cancel button is taken away while the box is open, so that Escape reaches
         ' the text box, whose KeyDown handler closes the box.
         With FindForm()
            If .CancelButton IsNot Nothing Then
               _FormChangeCancel = True
               _CancelControl = .CancelButton
               .CancelButton = Nothing
            End If
            _FormChangeCancel = True
         End With
         ' The grid's own vertical scroll bar is kept so the panel width can follow its
         ' visibility.
         For Each Sticker As System.Windows.Forms.Control In Controls
            If TypeOf Sticker Is VScrollBar Then
               _VerticalSrollBar = CType(Sticker, VScrollBar)
               Exit For
            End If
         Next Sticker
         _FilterTextBoxVisible = True
      End If
   End Sub

   ''' <summary>
   ''' Resizes the panel to the display width when the scroll bar appears or disappears.
   ''' </summary>
   Private Sub OnVscrollbarVisibleChanged(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _VerticalSrollBar.VisibleChanged
      If _Panel IsNot Nothing Then
         _Panel.Width = DisplayRectangle.Width - 2
         _Panel.Invalidate()
      End If
   End Sub

#End Region

#Region "Dialog-Events"

   ''' <summary>
   ''' Same resize as OnVscrollbarVisibleChanged, in the form of a plain event handler.
   ''' </summary>
   Private Sub OnDataPropertyChanged(ByVal h_Sender As Object, ByVal e As EventArgs)
      If _Panel IsNot Nothing Then
         _Panel.Width = DisplayRectangle.Width - 2
         _Panel.Invalidate()
      End If
   End Sub

   ''' <summary>
   ''' Reapplies the stored filter text. Nothing happens while the box is hidden or the text is
   ''' empty, so rows keep the visibility set by expanding and collapsing.
   ''' </summary>
   Public Sub Filter()

      If Not _FilterTextBoxVisible Then
         Return
      End If

      If String.IsNullOrEmpty(_Filtertext) Then
         Return
      End If

      Filter(_Filtertext)

   End Sub

   ''' <summary>
   ''' Filters entry rows by a substring of any cell's formatted text, without regard to case.
   ''' Header rows stay visible, and entries under collapsed headers are skipped, so they stay
   ''' hidden. Example: "iso" keeps a row labelled "ISOSpeed;" and hides a row whose cells contain
   ''' no "iso". The text is stored first so Expand and XMPData can reapply it.
   ''' </summary>
   Public Sub Filter(ByVal h_Filter As String)

      _Filtertext = h_Filter

      Dim w_Type As Type = GetType(String)
      h_Filter = h_Filter.ToLower()

      Dim vis As Boolean = False
      Try

         SuspendLayout()

         For i = 0 To RowCount - 1
            Dim r As DataGridViewRow = Rows(i)
            ' Header-Cell bestimmen
            If TypeOf r.Cells(0).Tag Is XMPGrid.SectionInfo Then
               Dim ds As XMPGrid.SectionInfo = DirectCast(r.Cells(0).Tag, XMPGrid.SectionInfo)
               vis = ds.IsVisible
               ds = Nothing
            Else
               If Not vis Then
                  Continue For
               End If
               With r
                  For j = 0 To .Cells.Count - 1
                     With .Cells(j)
                        If .FormattedValue.ToString().ToLower().Contains(h_Filter) Then
                           r.Visible = True
                           Exit For
                        Else
                           r.Visible = False
                        End If
                     End With
                  Next
               End With
            End If
         Next i

      Finally
         ResumeLayout()
      End Try

   End Sub

#Region "Clear-Button"

   ''' <summary>
   ''' The clear button closes the filter box, which also restores the unfiltered rows.
   ''' </summary>
   Private Sub OnClearFilterButtonClick(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterDelButton.Click
      ToggleFilterTextBox()
   End Sub

   ''' <summary>
   ''' The enter, hover, move, down, up and leave handlers only track _FilterDelButtonState for the
   ''' custom paint of the clear button.
   ''' </summary>
   Private Sub OnClearFilterButtonMouseHover(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterDelButton.MouseHover
      Select Case MouseButtons
         Case System.Windows.Forms.MouseButtons.Left
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed
         Case Else
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot
      End Select
   End Sub

   ''' <summary>
   ''' Draws the clear button as a red cross with a thin maroon center line, shifted one pixel when
   ''' pressed. The button frame appears when the button is focused or in a hot or pressed state;
   ''' otherwise only the parent background shows.
   ''' </summary>
   Private Sub OnClearFilterButtonPaint(ByVal h_Sender As Object, ByVal e As PaintEventArgs) Handles _FilterDelButton.Paint
      Dim w_Rect = System.Drawing.Rectangle.Inflate(_FilterDelButton.ClientRectangle, -4, -4)
      Select Case _FilterDelButtonState
         Case Windows.Forms.VisualStyles.PushButtonState.Pressed
            w_Rect.X += 1
            w_Rect.Y += 1
      End Select
      e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
      Select Case True
         Case _FilterDelButton.Focused
            ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)
         Case _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
            ButtonRenderer.DrawParentBackground(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButton)
         Case Else
            ButtonRenderer.DrawButton(e.Graphics, _FilterDelButton.ClientRectangle, _FilterDelButtonState)
      End Select
      Using GradiantPen As New System.Drawing.Pen(System.Drawing.Color.Red, 2.0F)
         e.Graphics.DrawLine(GradiantPen, w_Rect.X, w_Rect.Y, w_Rect.Right - 1, w_Rect.Bottom - 1)
         e.Graphics.DrawLine(System.Drawing.Pens.Maroon, w_Rect.X, w_Rect.Y, w_Rect.Right - 1, w_Rect.Bottom - 1)
         e.Graphics.DrawLine(GradiantPen, w_Rect.X, w_Rect.Bottom - 1, w_Rect.Right - 1, w_Rect.Y)
         e.Graphics.DrawLine(System.Drawing.Pens.Maroon, w_Rect.X, w_Rect.Bottom - 1, w_Rect.Right - 1, w_Rect.Y)
      End Using
   End Sub

   Private Sub OnClearFilterButtonMouseLeave(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterDelButton.MouseLeave
      _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
   End Sub

   Private Sub OnClearFilterButtonMouseDown(ByVal h_Sender As Object, ByVal e As MouseEventArgs) Handles _FilterDelButton.MouseDown
      _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed
   End Sub

   ''' <summary>
   ''' Inside the button a held left button means pressed and no button means hot; moving outside
   ''' returns to normal.
   ''' </summary>
   Private Sub OnClearFilterButtonMouseMove(ByVal h_Sender As Object, ByVal e As MouseEventArgs) Handles _FilterDelButton.MouseMove
      Select Case _FilterDelButton.DisplayRectangle.Contains(e.Location)
         Case True
            Select Case e.Button
               Case System.Windows.Forms.MouseButtons.Left
                  _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed
               Case Else
                  _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot
            End Select
         Case Else
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
      End Select
   End Sub

   Private Sub OnClearFilterButtonMouseEnter(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterDelButton.MouseEnter
      Select Case MouseButtons
         Case System.Windows.Forms.MouseButtons.Left
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Pressed
         Case Else
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot
      End Select
   End Sub

   Private Sub OnClearFilterButtonMouseUp(ByVal h_Sender As Object, ByVal e As MouseEventArgs) Handles _FilterDelButton.MouseUp
      Select Case _FilterDelButton.DisplayRectangle.Contains(e.Location)
         Case True
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Hot
         Case Else
            _FilterDelButtonState = Windows.Forms.VisualStyles.PushButtonState.Normal
      End Select
   End Sub

   ''' <summary>
   ''' Paints a text box frame over the panel in the tracked state, so the borderless text box looks
   ''' like a framed one.
   ''' </summary>
   Private Sub OnPanelPaint(ByVal h_Sender As Object, ByVal e As PaintEventArgs) Handles _Panel.Paint
      TextBoxRenderer.DrawTextBox(e.Graphics, _Panel.ClientRectangle, _TextboxState)
   End Sub

   ''' <summary>
   ''' Same width formula as when the box is created, but with the text box's own height as the
   ''' allowance for the button.
   ''' </summary>
   Private Sub OnPanelResize(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _Panel.Resize
      ' Textbox neu platzieren
      _FilterTextBox.Width = _Panel.Width - 3 - _FilterTextBox.Height - 3 - 4 - 3
      ' Button neu platzieren
      _FilterDelButton.Left = _FilterTextBox.Left + _FilterTextBox.Width + 3
      ' panel neu anzeigen
      _Panel.Invalidate()
      _FilterDelButton.Invalidate()
   End Sub

   Private Sub OnPanelGotFocus(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.GotFocus
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected
      _Panel.Invalidate()
   End Sub

   Private Sub OnPanelEnter(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.Enter
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected
      _Panel.Invalidate()
   End Sub

   ''' <summary>
   ''' F3 and Escape in the text box close the filter box and keep the key from reaching the text
   ''' box.
   ''' </summary>
   Private Sub OnPanelKeyDown(ByVal h_Sender As Object, ByVal e As KeyEventArgs) Handles _FilterTextBox.KeyDown
      Select Case e.KeyData
         Case Keys.F3
            e.SuppressKeyPress = True
            ToggleFilterTextBox()
         Case Keys.Escape
            e.SuppressKeyPress = True
            ToggleFilterTextBox()
      End Select
   End Sub

   Private Sub OnPanelLostFocus(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.LostFocus
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal
      _Panel.Invalidate()
   End Sub

   Private Sub OnPanelLeave(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.Leave
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal
      _Panel.Invalidate()
   End Sub

   ''' <summary>
   ''' Hover and enter show the hot frame; leaving returns to the selected frame while the text box
   ''' has focus, and to normal otherwise.
   ''' </summary>
   Private Sub OnPanelMouseHover(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.MouseHover, _Panel.MouseHover
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Hot
      _Panel.Invalidate()
   End Sub

   Private Sub OnPanelMouseEnter(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.MouseEnter, _Panel.MouseEnter
      _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Hot
      _Panel.Invalidate()
   End Sub

   Private Sub OnPanelMouseLeave(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.MouseLeave, _Panel.MouseLeave
      With _FilterTextBox
         If .Focused Then
            _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Selected
         Else
            _TextboxState = Windows.Forms.VisualStyles.TextBoxState.Normal
         End If
      End With
      _Panel.Invalidate()
   End Sub

   ''' <summary>
   ''' Applies the filter as the user types. _FilterIntern skips changes made here, and the first
   ''' empty change after the box opened is swallowed once through _SendKeys. The text "!" alone is
   ''' ignored, and one other fixed text is cleared. Any other text filters the rows, and deleting
   ''' the text down to empty closes the box.
   ''' </summary>
   Private Sub OnTextboxChange(ByVal h_Sender As Object, ByVal e As EventArgs) Handles _FilterTextBox.TextChanged
      Select Case _FilterIntern
         Case True
         Case False
            Select Case _FilterTextBoxVisible
               Case True
                  If _SendKeys Then
                     ' Beim Ändern von Text zeigt eine Null-Länge an, dass die Textbox erst aktiviert wird.
                     Select Case _FilterTextBox.TextLength
                        Case 0
                           _SendKeys = False
                           Return
                     End Select
                  End If
                  Select Case _FilterTextBox.Text
                     Case "!"
                     Case """ž"
                        _FilterIntern = True
                        _FilterTextBox.Text = ""
                        _FilterIntern = False
                     Case Else
                        Select Case _FilterTextBox.TextLength
                           Case 0 : ToggleFilterTextBox()
                           Case Else : Filter(_FilterTextBox.Text)
                        End Select
                  End Select
               Case False
            End Select
      End Select
   End Sub

#End Region

#End Region

#End Region

#End Region

End Class
End Namespace
