#Region "Imports"
Imports System.ComponentModel

#End Region

''' <summary>
''' Suchmaske
''' </summary>
''' <remarks></remarks>
Public Class SearchMask
    Implements RenraRia.Localization.ILocalizationResource

#Region "ILocalizationResource"
    ''' <summary>
    ''' Name der Sprachdatei
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = ""

    ''' <summary>
    ''' Array der Sprachressourcen in der aktuellen Sprache des Programms
    ''' </summary>
    Private Shared _Resources As String() = GetCurrentResourceStrings()

    ''' <summary>
    ''' Aufzählung der Sprachdateieinträge
    ''' </summary>
    Public Enum ResourceIndex As Integer
        [ToolTip_cmbSearchFilter]
        [ToolTip_cmdSearchFilterAdd]
        [ToolTip_cmdSearchFilterDel]
        [ToolTip_txtSearchLocation]
        [ToolTip_cmdSearchLocationAdd]
        [ToolTip_lstSearchLocation]
        [ToolTip_cmdSearchLocationUp]
        [ToolTip_cmdSearchLocationDown]
        [ToolTip_cmdSearchLocationDel]
        [ToolTip_txtSearchNoPath]
        [ToolTip_lstSearchVariable]
        [ToolTip_radSearchFind]
        [ToolTip_radSearchNotFind]
        [ToolTip_radEmpty]
        [ToolTip_radAND]
        [ToolTip_radOR]
        [ToolTip_radBinarySearch]
        [ToolTip_radTextSearch]
        [ToolTip_cmdSearchAdd]
        [ToolTip_cmdSearchEdit]
        [HelpKeyWordFilter]
        [HelpKeyWordSearchCriteria]
    End Enum

    ''' <summary>
    ''' Im Programm eingebettete Sprachressourcen zur übergebenen Sprache abfragen
    ''' </summary>
    ''' <param name="Culture">Name der Sprache, deren Ressourcen abgefragt werden.</param>
    ''' <param name="CultureName">Rückgabe des Namens der eingebetteten Sprache.</param>
    ''' <returns>Liste der eingebetteten Sprachressourcen</returns>
    Public Shared Function GetLocalResources(Culture As String, ByRef CultureName As String) As String()
        Dim Result As String()
        If Strings.Left(Culture, 2) = "" Then
            Result = New String() {"", "", "", "", "", "", "", "", "", "", "",
                                   "", "", "", "", "", "", "", "", "", "", ""}
            CultureName = ""
        Else
            Result = New String() {"", "", "", "", "", "", "", "", "", "", "",
                                   "", "", "", "", "", "", "", "", "", "", ""}
            CultureName = ""
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Verfügbare Sprachressourcennamen in diesem Control abfragen
    ''' </summary>
    ''' <returns>Liste der Sprachressourcennamen.</returns>
    ''' <remarks>Für jeden Eintrag der Enumeration ResourceIndex sollte ein Namenseintrag vorhanden sein.</remarks>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    ''' <summary>
    ''' Eigentümer des zuletzt aus der Sprachdatei geladenen Sprache oder Nothing, falls in der
    ''' aktuellen Spracheinstellung nicht aus einer Resourcendatei geladen wurde.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' Aktuelle Sprachressourcen in der eingestellten Sprache aus der Sprachdatei laden und zurückgeben
    ''' </summary>
    ''' <returns>Liste der Sprachressourcen in der aktuellen Sprachdatei</returns>
    Private Shared Function GetCurrentResourceStrings() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim Sprache As String = My.Application.Culture.Name
        If Not _LocalizationBase Is Nothing Then
            ' Sprachdatei auslesen
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(Sprache, _ResourceClassName)
            If Not section Is Nothing Then
                ' Sprachdatei wurde aufgefunden
                _CurrentCultureName = Sprache
                ' Sprachressourcen übertragen
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)),
                                                                                           GetLocalResources(Sprache, Nothing))
            End If
        End If

        ' Resources option enthält eingetragene Sprachressourcen
        ' oder
        ' kein weiterer Eintrag in der Sprachdatei vorhanden, daher die Anwendungsdefaultwerte wiederherstellen
        Return GetLocalResources(Sprache, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' Festlegen der in diesem Control eingesetzten Resourcendatei
    ''' </summary>
    ''' <returns>Name der verwendeten Sprachressourcendatei</returns>
    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Rückgabe der im Programm eingebetteten Sprachdefinitionen.
    ''' </summary>
    ''' <returns>Array der eingebetteten Sprachen</returns>
    ''' <remarks></remarks>
    Private Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"", "de"}
    End Function

    ''' <summary>
    ''' Strings der aktuellen Sprache übergeben
    ''' </summary>
    ''' <returns>Zeichenkette mit der eingestellten Sprache.</returns>
    ''' <remarks></remarks>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If Not _CurrentCultureName Is Nothing Then
            Return _CurrentCultureName
        ElseIf My.Application.Culture.Name.StartsWith("de") Then
            Return "de"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Sprachressourcen als Namen-Wert-Paar in der als Culture übergebenen Sprache aufnehmen.
    ''' </summary>
    ''' <param name="Culture">Kultur der übergebenen Werte. Leerstring für die Anwendungseigenen Ressourcen.</param>
    ''' <param name="Names">Liste der Ressource-Namen in diesem Control. Nur zur Unterscheidung, es wird nichts festgelegt.</param>
    ''' <param name="Values">Wert jeder einzelnen Sprachressource, die in diesem Control eingestellt werden soll.</param>
    ''' <returns>Bei True wurde die angeforderte Spracheinstellung erfolgreich konfiguriert,
    ''' muss immer True zurückgeben</returns>
    Private Function GetCultureData(Culture As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            ' Es wurden keine Ressourcen in der aktuellen Sprache verwendet, dieKlasse verwendet
            ' die Standardeinbettung aus dem Programm
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            ' Es ist eine eigene Einstellung bei vorhanden, diese wird hier gesetzt und zurückgegeben
            Values = _Resources.Clone
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sprachressource umstellen, Werte von Resources, die übergeben wurden übernehmen. Dieses
    ''' Objekt wird bis zu einer erneuten Umstellung oder bis zum Neustart des Programms beibehalten.
    ''' </summary>
    ''' <param name="Culture">Kultur der übergebenen Werte. Leerstring für die Anwendungseigenen Ressourcen.</param>
    ''' <param name="Names">Name der Sprachressource so wie die Werte übergeben werden.</param>
    ''' <param name="Values">Werte der in diesem Control enthaltenen Infostringeinstellungen.</param>
    ''' <returns></returns>
    Private Function SetCultureData(Culture As String, Names() As String, Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        ' Liste der Sektionsnamen übertragen -> Namensliste
        Dim StandardSprache As String() = [Enum].GetNames(GetType(ResourceIndex))
#If DEBUG Then
        RenraRia.Localization.LocalizationBase.DoTestTranslation(GetLocalResources(Culture, Nothing), StandardSprache)
#End If
        ' Standardwerte beschaffen
        Dim lStandardSprache As String() = GetLocalResources(Culture, Nothing)
        Dim Ri As ResourceIndex
        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(i), Ri) Then
                ' Sprachressource umstellen
                lStandardSprache(Ri) = Values(i)
            End If
        Next
        ' Sprachdatei und Sprache global sichern
        _CurrentCultureName = Culture
        ' Sprache umstellen
        _Resources = lStandardSprache
        Return True
    End Function

    ''' <summary>
    ''' Sprachressourcen der angegebenen Kultur aus der Sprachdatei laden, sonst die eingebauten Werte
    ''' </summary>
    Private Sub SetCurrentCultureName(Culture As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If Not _LocalizationBase Is Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(Culture, _ResourceClassName)
            If Not section Is Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                _CurrentCultureName = Culture
                Return
            End If
        End If
        _Resources = GetLocalResources(Culture, _CurrentCultureName)
    End Sub
#End Region

#Region "Öffentliche Eigenschaften"
    ''' <summary>
    ''' Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.
    ''' </summary>
    ''' <returns>Für eine Mausradnachricht unter dem Mauszeiger true.</returns>
    ''' <remarks></remarks>
    <DefaultValue(GetType(Boolean), "False"),
    Description("Legt fest, ob beim Scrollen der Mauszeiger über den Control sein muss.")>
    Public Property AttachMouseWheelRedirector As Boolean
        Get
            Return _AttachMouseWheelRedirector
        End Get
        Set(value As Boolean)
            If Not value = _AttachMouseWheelRedirector Then
                _AttachMouseWheelRedirector = value
                If value Then
                    With Me
                        RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(.lstSearchLocation)
                        RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(.lstSearchMetaType)
                        RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Attach(.lstSearchVariable)
                    End With
                Else
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Me.lstSearchLocation)
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Me.lstSearchMetaType)
                    RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Detach(Me.lstSearchVariable)
                End If
            End If
        End Set
    End Property
    Protected _AttachMouseWheelRedirector As Boolean = False

    ''' <summary>
    ''' Tooltipcontrol, daß die Elemente dieses Controls verwenden sollen.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ToolTip As ToolTip
        Set(value As ToolTip)
            If Not _IsDisposed Then
                SetToolTipsUntranslated()
                _ToolTip = value
                ' Auswertung des Pointers, man könnte auch die _ToolTip-Eigenschaft bei jeder Übersetzung 
                ' addressieren, welches bei Programmen mit vielen Controls die Ausführungszeit messbar verändert.
                Dim ToolT As ToolTip = _ToolTip
                If Not ToolT Is Nothing Then
                    ToolT.SetToolTip(Me.cmbSearchFilter, _Resources(ResourceIndex.ToolTip_cmbSearchFilter).Replace("&", ""))
                    ToolT.SetToolTip(Me.cmdSearchFilterAdd, _Resources(ResourceIndex.ToolTip_cmdSearchFilterAdd))
                    ToolT.SetToolTip(Me.cmdSearchFilterDel, _Resources(ResourceIndex.ToolTip_cmdSearchFilterDel))
                    ToolT.SetToolTip(Me.txtSearchLocation, _Resources(ResourceIndex.ToolTip_txtSearchLocation))
                    ToolT.SetToolTip(Me.cmdSearchLocationAdd, _Resources(ResourceIndex.ToolTip_cmdSearchLocationAdd))
                    ToolT.SetToolTip(Me.lstSearchLocation, _Resources(ResourceIndex.ToolTip_lstSearchLocation))
                    ToolT.SetToolTip(Me.cmdSearchLocationUp, _Resources(ResourceIndex.ToolTip_cmdSearchLocationUp))
                    ToolT.SetToolTip(Me.cmdSearchLocationDown, _Resources(ResourceIndex.ToolTip_cmdSearchLocationDown))
                    ToolT.SetToolTip(Me.cmdSearchLocationDel, _Resources(ResourceIndex.ToolTip_cmdSearchLocationDel))
                    ToolT.SetToolTip(Me.txtSearchNoPath, _Resources(ResourceIndex.ToolTip_txtSearchNoPath).Replace("&", ""))
                    ToolT.SetToolTip(Me.lstSearchVariable, _Resources(ResourceIndex.ToolTip_lstSearchVariable))
                    ToolT.SetToolTip(Me.radSearchFind, _Resources(ResourceIndex.ToolTip_radSearchFind))
                    ToolT.SetToolTip(Me.radSearchNotFind, _Resources(ResourceIndex.ToolTip_radSearchNotFind))
                    ToolT.SetToolTip(Me.radEmpty, _Resources(ResourceIndex.ToolTip_radEmpty))
                    ToolT.SetToolTip(Me.radAND, _Resources(ResourceIndex.ToolTip_radAND))
                    ToolT.SetToolTip(Me.radOR, _Resources(ResourceIndex.ToolTip_radOR))
                    ToolT.SetToolTip(Me.radBinarySearch, _Resources(ResourceIndex.ToolTip_radBinarySearch))
                    ToolT.SetToolTip(Me.radTextSearch, _Resources(ResourceIndex.ToolTip_radTextSearch))
                    ToolT.SetToolTip(Me.cmdSearchAdd, _Resources(ResourceIndex.ToolTip_cmdSearchAdd))
                    ToolT.SetToolTip(Me.cmdSearchEdit, _Resources(ResourceIndex.ToolTip_cmdSearchEdit))
                End If
            End If
        End Set
        Get
            Return _ToolTip
        End Get
    End Property
    ''' <summary>
    ''' Tooltip-Einstellungen löschen
    ''' </summary>
    ''' <remarks>Bei der Freigabe dieses Controls ist nich gewährleistet, dass
    ''' die Eigenschaften in einer richtigen Reihenfolge freigegeben werden. Daher
    ''' deaktiviert diese Routine das Tooltip Control im Control, das im Control
    ''' selbst auch nach der Freigabe nochmals verwendet werden könnte.</remarks>
    Private Sub SetToolTipsUntranslated()
        Dim ToolT As ToolTip = _ToolTip
        ' Auswertung des Pointers, man könnte auch die _ToolTip-Eigenschaft bei jeder Übersetzung 
        ' addressieren, welches bei Programmen mit vielen Controls die Ausführungszeit messbar verändert.
        If Not ToolT Is Nothing Then
            For Each oControl As Control In Me.TableLayoutSuchenFilter.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSuchenParameter.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSuchenTextParameter.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchBoolean.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchFound.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchValue.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchTime.Controls
                ToolT.SetToolTip(oControl, Nothing)
            Next
        End If
    End Sub
    Protected _ToolTip As ToolTip

    ''' <summary>
    ''' Helpprovide setzen, der zum Abfragen der Helptexte verwendet wird.
    ''' </summary>
    ''' <value>
    ''' Übernahme des Pointers einen Helpproviders, entweder für die Hauptform oder für
    ''' den Hauptcontrol, der diesen Control beinhaltet.
    ''' </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HelpProvider As HelpProvider
        Get
            Return _HelpProvider
        End Get

        Set(value As HelpProvider)
            If Not _IsDisposed Then
                SetHelpProviderUntranslated()
                _HelpProvider = value
                ' Eigenschaften zurücksetzen
                Dim hp = _HelpProvider
                If hp IsNot Nothing Then
                    hp.SetHelpKeyword(Me.cmbSearchFilter, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchFilterAdd, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchFilterDel, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.txtSearchLocation, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchLocationAdd, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.chkRekursiv, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.lstSearchLocation, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchLocationUp, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchLocationDown, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.cmdSearchLocationDel, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.chkSearchNoPath, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.txtSearchNoPath, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.chkTimeBounds, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.dtSearchStartTime, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.dtSearchEndTime, _Resources(ResourceIndex.HelpKeyWordFilter))
                    hp.SetHelpKeyword(Me.lstSearchMetaType, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.lstSearchVariable, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radSearchFind, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radSearchNotFind, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radEmpty, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radAND, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radOR, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radBinarySearch, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.radTextSearch, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.cmdSearchAdd, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.txtSearchValue, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                    hp.SetHelpKeyword(Me.cmdSearchEdit, _Resources(ResourceIndex.HelpKeyWordSearchCriteria))
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' HelpProvider-Einstellungen löschen
    ''' </summary>
    ''' <remarks>Bei der Freigabe dieses Controls ist nich gewährleistet, dass
    ''' die Eigenschaften in einer richtigen Reihenfolge freigegeben werden. Daher
    ''' deaktiviert diese Routine das HelpProvider Control im Control, das im 
    ''' Control selbst auch nach der Freigabe nochmals verwendet werden könnte.</remarks>
    Private Sub SetHelpProviderUntranslated()
        Dim hp = _HelpProvider
        If hp IsNot Nothing Then
            For Each oControl As Control In Me.TableLayoutSuchenFilter.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSuchenParameter.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSuchenTextParameter.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchBoolean.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchFound.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchValue.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
            For Each oControl As Control In Me.TableLayoutSearchTime.Controls
                hp.SetHelpKeyword(oControl, Nothing)
            Next
        End If
    End Sub
    Private _HelpProvider As HelpProvider
#End Region

#Region "Öffentliche Routinen"
    ''' <summary>
    ''' Schnittstelle zum Freigeben der nicht verwalteten Bereiche - Dispose Pattern
    ''' </summary>
    ''' <param name="disposing">Wird das Control durch <see cref="Dispose"/> freigegeben, ist dieser Parameter true.</param>
    ''' <remarks>Wird aus <see cref="Dispose"/> aufgerufen.</remarks>
    Protected Sub DisposeControl(ByVal disposing As Boolean)
        ' Verhindern, dass diese Routine mehr als einmal ausgeführt wird.
        If Not _IsDisposed Then
            ' Methodenaufruf in try/catch Blöcken kapseln
            ' um bestmögliche Freigabe von nicht verwalteten Resourcen
            ' sicherzustellen die sonst während des Finalizers freigegeben
            ' werden würden, was mit weiterer Garbagecollection
            ' verbunden wäre.
            Try
                If Me._AttachMouseWheelRedirector Then
                    ' Unterdrückung der Mausradwirkung bei
                    ' inaktivem Control im Dispose hat noch nicht stattgefunden,
                    ' daher wird hier Rücksicht genommen
                    AttachMouseWheelRedirector = False
                End If
                If Not _ToolTip Is Nothing Then
                    ' Tooltip-Einstellungen freigeben
                    SetToolTipsUntranslated()
                End If
            Catch
            End Try
            Try
                If Not _HelpProvider Is Nothing Then
                    ' HelpProvider-Einstellungen freigeben
                    SetHelpProviderUntranslated()
                End If
            Catch
            End Try

            If disposing Then
                ' Verdeutlichen, dass Instanz bereits mindestens einmal freigegeben wurde.
                _IsDisposed = True
            End If
        End If
    End Sub
    Protected _IsDisposed As Boolean

    ''' <summary>
    ''' Neues <see cref="SearchMask"/>-Objekt.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub
#End Region

End Class
