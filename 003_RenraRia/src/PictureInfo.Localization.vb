Imports RenraRia.Localization

Partial Public Class PictureInfo
    Inherits System.Windows.Forms.UserControl
    Implements ILocalizationResource
#Region "Dim"
#End Region

    ''' <summary>
    ''' Picks a built-in string table from the first two letters of the culture name: any "de…"
    ''' culture (for example "de-AT" → "de") gets the German table and reports "de-DE" through
    ''' cultCurrentName, and every other value, "" included, gets the English table and "en-EN".
    ''' Entries are positional: the position of each string must match the position of the same name
    ''' in ResourceIndex, because callers pair these arrays with Enum.GetNames and index them with
    ''' CInt(ResourceIndex). Both tables hold 24 entries.
    ''' </summary>
    Public Shared Function GetLocalResources(ByVal cultName As String, ByRef cultCurrentName As String) As String()
        Select Case Microsoft.VisualBasic.Strings.Left(cultName, 2)
            Case "de"
                cultCurrentName = "de-DE"
                Return New String() {
"Über",
"&Schließen",
"Bild-Informationen",
"Pfad des Bildes:",
"Copyright-Status:",
"Copyright-Hinweis:",
"(unverändert)",
"&Wiederherstellen",
"Bildgröße:",
"Bildeigenschaften",
"X-Auflösung:",
"Y-Auflösung:",
"Breite:",
"Höhe:",
"Multiplikator:",
"Größe (100%):",
"Größe (zoom: ",
"Größe (%0): ",
"Tiefe:",
"px",
"Farbtiefe:",
"{0} Bit",
"Bits pro Kanal:",
"Anzahl der Kanäle:"}
            Case Else
                cultCurrentName = "en-EN"
                Return New String() {
"About",
"&Close",
"_ImageInfo",
"_Path:",
"Copyright S&tatus:",
"Copyright &Notice:",
"(unchanged)",
"&Revert",
"_Size:",
"Image properties",
"X resolution:",
"Y resolution:",
"Width:",
"Height:",
"Scale:",
"Image size (100%):",
"Image size (zoom: ",
"Image size (%0): ",
"Depth:",
"px",
"Bit depth:",
"{0} Bit",
"Bits pro Kanal:",
"Anzahl der Kanäle:"}
        End Select
    End Function
    ''' <summary>
    ''' Returns the ResourceIndex names in declaration order, which is the key order for every
    ''' resource array used here.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Sets the shared _LocalizationBase and tries to load an external section for the current UI
    ''' culture. If a section is found, its values are merged over the built-in table for that
    ''' culture, and the full culture name is recorded. Otherwise the built-in table is returned.
    ''' </summary>
    Private Shared Function LocResource() As String()
        'Die Resourcen des Standortes laden
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim Section As INI.Section = Nothing
        Dim cultName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(cultName, _ResourceClassName)
            If Section IsNot Nothing Then
                'Die Ressource der Standortkultur
                _CurrentCultureName = cultName
                ' The literal Nothing passed ByRef discards the normalized name, because
                ' _CurrentCultureName already holds the exact culture name.
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cultName, Nothing))
            End If
        End If

        ' Here the ByRef argument writes the normalized "de-DE" or "en-EN" into
        ' _CurrentCultureName.
        Return GetLocalResources(cultName, _CurrentCultureName)
    End Function
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames

        Return {"en-EN", "de-DE"}
    End Function

    ''' <summary>
    ''' Before any culture has been recorded, falls back to "de" or "". GetLocalResources maps those
    ''' to the German and English tables respectively.
    ''' </summary>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        Else
            If My.Application.Culture.Name.StartsWith("de") Then
                Return "de"
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Ignores cultName and always returns True. Values is a copy of the active table when one has
    ''' been set, so edits by the caller do not change _Resources. If no table is set, Values is the
    ''' built-in table for the current culture.
    ''' </summary>
    Private Function GetCultureData(cultName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = _Resources.Clone
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table of cultName and overwrites only the entries whose name parses
    ''' as a ResourceIndex member. Unknown names are skipped, and omitted names keep the built-in
    ''' text. Values must be at least as long as Names.
    ''' </summary>
    Private Function SetCultureData(cultName As String, Names() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim LNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim index As ResourceIndex
        Dim nres() As String = GetLocalResources(cultName, Nothing)

        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(Names(i), index) Then
                nres(CInt(index)) = Values(i)
            End If
        Next
        ' The culture name and the table are replaced only after the merge is complete.
        _CurrentCultureName = cultName
        _Resources = nres

        Return True
    End Function

    Private Sub SetCurrentCultureName(cultName As String) Implements ILocalizationResource.SetCurrentCultureName

        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section = Nothing
            Section = _LocalizationBase.LoadResourceDataSection(cultName, GetResourceClassName)
            If Section IsNot Nothing Then
                ' Section values are merged over the English defaults, not over the defaults of
                ' cultName. Any key missing from the section therefore shows English text.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("en-EN", vbNullString))
                If _Resources Is Nothing Then
                    'Wenn kein Resources geladen wurde, Standardresource laden
                    _Resources = GetLocalResources(cultName, _CurrentCultureName)
                Else
                    _CurrentCultureName = cultName
                End If
            Else
                'Wenn keine Resources geladen wurden, Standardresource laden
                _Resources = GetLocalResources(cultName, _CurrentCultureName)
            End If
        Else
            'Wenn keine Resources geladen wurden, Standardresource laden
            _Resources = GetLocalResources(cultName, _CurrentCultureName)
        End If

    End Sub

#Region "Eigenschaften"
    ''' <summary>
    ''' Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.
    ''' </summary>
    ''' <value>
    ''' <c>True</c> Es genügt, beim Scrollen irgendwo über dem Parent-Control zu sein.
    ''' <br/><c>False</c> Wird nur Gescrollt, wenn sich der Mauszeiger direkt über dem Child-Control befindet.
    ''' </value>
    ''' <returns>
    ''' <c>True</c> Beim Scrollen muss sich der Mauszeiger über dem Parent-Control befinden.
    ''' <br/><c>False</c> Mauszeiger muss sich nebn dem Child-Coctrol auch nur über dem Parent-Control befinden.
    ''' </returns>
    <System.ComponentModel.Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False")>
    Public Property AttachMouseWheelRedirector As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            ' The early exit keeps a grid from being attached or detached twice when the same
            ' value is assigned again.
            If value = _AttachMouseWheelRedirector Then Exit Property
            _AttachMouseWheelRedirector = value
            If value Then
                'Hinzufügen der Weiterleitung
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(grdLeft)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(grdRight)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(grdExif)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(grdIPTC)
            Else
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(grdLeft)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(grdRight)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(grdExif)
                RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(grdIPTC)
            End If
        End Set
    End Property
#End Region
End Class
