' Provides a Windows Forms editor for one tag of a TIFF, Exif or GPS directory. It shows the tag
' number, a matching tag-name list, the value type and the tag's values with one list entry per
' value, and writes the edited result back into the IFDTag. SetTiffTag fills the controls while
' _ProgWork is raised, so the event handlers ignore those changes; after that, user edits mark the
' control dirty and enable the work buttons. Changing the value type re-encodes the list through a
' Binary buffer: GetBinary writes it with the old type and the Binary overload of SetValues reads
' it back with the new type. Accept uses GetValues to turn the list into the tag's Value.
' Localized texts sit in a shared array indexed by ResourceIndex, loaded on first use of the class
' and replaceable through the ILocalizationResource members.
Imports System.ComponentModel
Imports RenraRia.Localization
Imports RenraRia.Picture
Imports RenraRia.Types

Partial Public Class EditTiffTags

  Implements ILocalizationResource

  ''' <summary>
  ''' Inner TextBox of the tag-number control, held WithEvents so its TextChanged can be handled; it
  ''' stays Nothing if the control has no TextBox child.
  ''' </summary>
  Protected WithEvents __txtExifTag As System.Windows.Forms.TextBox

  Public Sub New()
    InitializeComponent()
    ' The first TextBox found among the tag-number control's own child controls is taken; nested
    ' children are not searched.
    For Each ctrl As Control In Me.txtExifTag.Controls
      If TypeOf ctrl Is TextBox Then
        __txtExifTag = CType(ctrl, TextBox)
        Exit For
      End If
    Next
  End Sub

#Region "ILocalizationResource-Interface"

  Private Shared WithEvents _LocalizationBase As LanguageResourceBase
  Private Shared _CurrentCultureName As String
  ''' <summary>
  ''' Shared initializers run in textual order, so this name must be set before the next line calls
  ''' LoadResources, which reads it.
  ''' </summary>
  Private Shared ReadOnly _ResourceClassName As String = My.Resources.EditTiffTags.ResourceClassName
  ''' <summary>
  ''' Filled once, when the class is first used; SetCultureData and SetCurrentCultureName replace
  ''' the whole array later.
  ''' </summary>
  Private Shared _Resources() As String = LoadResources()

  ''' <summary>
  ''' The member order is the index into _Resources and into both built-in arrays of
  ''' GetLocalResources, so a new member needs a string at the same position in both arrays.
  ''' </summary>
  Public Enum ResourceIndex As Integer
    ToolTipExifEditValue
    ToolTipExifTag
    ToolTipExifTagNames
    ToolTipUndefValueType
    ToolTipValueType
    ToolTipValues
    ToolTipExifValueAdd
    ToolTipExifValueDelete
    ToolTipExifWorkAccept
    ToolTipExifWorkOk
    ToolTipExifWorkCancel
    [Error]
    MessageTypeProblemNoAction
    MessageEntryExists
    MessageAbortProcess
    MessageOverride
    MessageNoValues
    MessageEntryDelete
  End Enum

  ''' <summary>
  ''' Tries the resource section for the application culture first. Only when the language resource
  ''' and that section both exist is the culture name recorded; otherwise the built-in strings are
  ''' used.
  ''' </summary>
  Private Shared Function LoadResources() As String()
    _LocalizationBase = LocalizationBase.LanguageResource
    Dim Resources As INI.Section
    Dim FoundCultureName As String = My.Application.Culture.Name
    If (_LocalizationBase IsNot Nothing) Then
      Resources = _LocalizationBase.LoadResourceDataSection(FoundCultureName, _ResourceClassName)
      If (Resources IsNot Nothing) Then
        _CurrentCultureName = FoundCultureName
        ' The member names give the keys to look up, and the built-in array of the same culture is
        ' passed alongside them; Nothing as the ByRef argument just discards the name it would
        ' return.
        Return LanguageResourceBase.LoadLocalizationFromSection(Resources, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(FoundCultureName, Nothing))
      End If
    End If
    ' _CurrentCultureName is passed ByRef here, so it receives "de" or "" according to which
    ' built-in array was chosen.
    Return GetLocalResources(FoundCultureName, _CurrentCultureName)
  End Function

  ''' <summary>
  ''' Chooses the built-in array by the first two letters of the culture and reports the chosen
  ''' local culture through Name. For example, "de-AT" returns the German strings with Name "de",
  ''' while "en-US", or a culture name shorter than two characters such as the empty invariant name,
  ''' returns the English strings with Name "". The Length check keeps Substring from throwing on
  ''' such short names.
  ''' </summary>
  Public Shared Function GetLocalResources(ByVal Culture As String, ByRef Name As String) As String()
    ' This array must have the same values as enumeration 'ResourceIndex'
    If (Culture.Length >= 2 AndAlso Culture.Substring(0, 2) = "de") Then
      Name = "de"
      Return {"Der gewählte Wert wird gespeichert.",
              "Eingabe des Tag wie er in der Spalte „Tag-Werte" & ChrW(&H201C) & " des Exiftool angezeigt wird.",
              "Anzeige der Tag-Bezeichnung, entsprechend der unter „Tag" & ChrW(&H201C) & " eingegebenen Nummer.",
              "Der undefinierte Tag kann als reiner Text, UNICODE oder als Binärwert eingegeben werden.",
              "Typumwandlung des Tags, die vom Programm vorgegebene Auswahl ist zu überprüfen.",
              "Hier werden Status- und Fehlermeldungen und alle Tagwerte angezeigt.",
              "Tagwert an die nachfolgende Position in die Werteliste übertragen.",
              "Markierter Tagwert wird aus der Werteliste entfernt.",
              "Tagwerte in den Exiftool-Zwischenspeicher übertragen.",
              "Tagwerte im Speicher werden durch die Daten im Exiftool-Zwischenspeicher ersetzt.",
              "Änderungen rückgängig machen.",
              "Fehler:",
              "Typ-Umwandlung nicht möglich, wähle einen anderen Wertetyp.",
              "Tag '{0}' existiert nicht. Trotzdem fortfahren?",
              "Soll der Vorgang abgebrochen werden?",
              "Soll der vorhandene Tagwert überschrieben werden?",
              "Keine Werte vorhanden. Trotzdem fortfahren?",
              "Sollen die ausgewählten Werte gelöscht werden?"}
    End If
    ' Every culture that is not German gets the English array and an empty local culture name.
    Name = ""
    ' This array must have the same values as enumeration 'ResourceIndex'
    Return {"The selected value will be used and stored.",
            "Tag entry in column 'Tag-Values' of Exiftool window.",
            "Shows tag name, which is associated to its number.",
            "The undefined tag can insert as pure text, UNICODE or binary values.",
            "Change tag type, selection will be chosen with a best guess.",
            "Shows status and error messages and tag values.",
            "Send value to next position of values-list.",
            "Remove selected value from values-list.",
            "Save tag values to exiftool cache storage.",
            "Replace tag values in memory with the tag values in the cache storage.",
            "Cancel changes.",
            "Error:",
            "Type conversion impossible. Choose an other value type.",
            "Tag '{0}' not exists. Further?",
            "Abort this process?",
            "Override tag value?",
            "No values. Further?",
            "Delete these selected values?"}
  End Function

  ''' <summary>
  ''' Returns the keys in the same order as the values of the resource arrays.
  ''' </summary>
  Public Shared Function ResourceNames() As String()
    Return [Enum].GetNames(GetType(ResourceIndex))
  End Function

  Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
    Return _ResourceClassName
  End Function

  ''' <summary>
  ''' Lists the cultures that have built-in arrays; "" stands for the English default, matching the
  ''' Name values of GetLocalResources.
  ''' </summary>
  Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
    Return {"de", ""}
  End Function

  Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
    ' Returns the culture name of the local resource, otherwise it returns an empty string.
    If (_CurrentCultureName IsNot Nothing) Then
      Return _CurrentCultureName
    ElseIf My.Application.Culture.Name.StartsWith("de") Then
      Return "de"
    Else
      Return ""
    End If
  End Function

  Private Function GetCultureData(ByVal Culture As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
    ' Returns the resources for the specific culture name.
    Names = [Enum].GetNames(GetType(ResourceIndex))
    ' Before the shared array is filled, the built-in strings of the current local culture are
    ' returned instead.
    If (_Resources Is Nothing) Then
      Values = GetLocalResources(GetCurrentCultureName(), Nothing)
    Else
      ' Returns a copy, so a caller changing entries of Values does not change the texts this
      ' class shows.
      Values = CType(_Resources.Clone(), String())
    End If
    Return True
  End Function

  ''' <summary>
  ''' Starts from the built-in array of the given culture and overwrites only the entries whose name
  ''' matches a ResourceIndex member. For example, Names {"Error"} with Values {"Fehler!"} replaces
  ''' entry 11 and keeps the other 17 built-in strings. Values must have at least as many elements
  ''' as Names.
  ''' </summary>
  Private Function SetCultureData(ByVal Culture As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
    ' Sets the resources for the specific culture name.
    Dim FoundNames() As String = [Enum].GetNames(GetType(ResourceIndex))
    Dim Resources As ResourceIndex
    Dim NewValue() As String = GetLocalResources(Culture, Nothing)
    Dim i As Integer

    For i = 0 To Names.GetUpperBound(0)
      ' Names that do not parse as a member are skipped, so unknown keys leave the built-in value
      ' in place.
      If ([Enum].TryParse(Names(i), Resources)) Then
        NewValue(Resources) = Values(i)
      End If
    Next
    ' Tooltips already assigned keep their old texts until the Tooltip property is set again.
    _CurrentCultureName = Culture
    _Resources = NewValue
    Return True
  End Function

  Private Sub SetCurrentCultureName(ByVal Culture As String) Implements ILocalizationResource.SetCurrentCultureName
    Dim Resources As INI.Section
    ' Load the resources for the specific culture name.
    If (_LocalizationBase IsNot Nothing) Then
      ' Loads the section for the requested culture, with the English built-in strings passed
      ' alongside the keys.
      Resources = _LocalizationBase.LoadResourceDataSection(Culture, GetResourceClassName())
      If (Resources IsNot Nothing) Then
        _Resources = LanguageResourceBase.LoadLocalizationFromSection(Resources, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
        If (_Resources IsNot Nothing) Then
          ' The culture is recorded only after the section was found and produced an array.
          _CurrentCultureName = Culture
          Exit Sub
        End If
      End If
    End If
    ' Fallback: the built-in array for the culture, and _CurrentCultureName becomes "de" or ""
    ' through the ByRef argument.
    _Resources = GetLocalResources(Culture, _CurrentCultureName)
  End Sub
#End Region ' Localization

#Region "ToolTip"
  Protected _ToolTip As ToolTip
  ''' <summary>
  ''' Assigning a ToolTip writes the current localized texts onto the eleven input controls and
  ''' buttons; the texts are read at assignment time, so a later culture change needs a new
  ''' assignment.
  ''' </summary>
  Public Property Tooltip As ToolTip
    Get
      Return _ToolTip
    End Get
    Set(ByVal Value As ToolTip)
      ' After disposal the assignment is ignored and the old ToolTip stays.
      If (_IsDisposed) Then Return
      ' The previous ToolTip loses its texts for these controls before it is replaced, so it no
      ' longer shows them.
      ClearToolTip()
      _ToolTip = Value
      If (_ToolTip IsNot Nothing) Then
        _ToolTip.SetToolTip(Me.txtExifEditValue, _Resources(ResourceIndex.ToolTipExifEditValue))
        _ToolTip.SetToolTip(Me.txtExifTag, _Resources(ResourceIndex.ToolTipExifTag))
        _ToolTip.SetToolTip(Me.cmbExifTagNames, _Resources(ResourceIndex.ToolTipExifTagNames))
        _ToolTip.SetToolTip(Me.cmbUndefValueType, _Resources(ResourceIndex.ToolTipUndefValueType))
        _ToolTip.SetToolTip(Me.cmbValueType, _Resources(ResourceIndex.ToolTipValueType))
        _ToolTip.SetToolTip(Me.lstValues, _Resources(ResourceIndex.ToolTipValues))
        _ToolTip.SetToolTip(Me.cmdExifValueAdd, _Resources(ResourceIndex.ToolTipExifValueAdd))
        _ToolTip.SetToolTip(Me.cmdExifValueDelete, _Resources(ResourceIndex.ToolTipExifValueDelete))
        _ToolTip.SetToolTip(Me.cmdExifWorkAccept, _Resources(ResourceIndex.ToolTipExifWorkAccept))
        _ToolTip.SetToolTip(Me.cmdExifWorkOk, _Resources(ResourceIndex.ToolTipExifWorkOk))
        _ToolTip.SetToolTip(Me.cmdExifWorkCancel, _Resources(ResourceIndex.ToolTipExifWorkCancel))
      End If
    End Set
  End Property
  ''' <summary>
  ''' Removes this control's texts from the current ToolTip; it does nothing when none is set.
  ''' </summary>
  Private Sub ClearToolTip()
    If (_ToolTip IsNot Nothing) Then
      _ToolTip.SetToolTip(Me.txtExifEditValue, Nothing)
      _ToolTip.SetToolTip(Me.txtExifTag, Nothing)
      _ToolTip.SetToolTip(Me.cmbExifTagNames, Nothing)
      _ToolTip.SetToolTip(Me.cmbUndefValueType, Nothing)
      _ToolTip.SetToolTip(Me.cmbValueType, Nothing)
      _ToolTip.SetToolTip(Me.lstValues, Nothing)
      _ToolTip.SetToolTip(Me.cmdExifValueAdd, Nothing)
      _ToolTip.SetToolTip(Me.cmdExifValueDelete, Nothing)
      _ToolTip.SetToolTip(Me.cmdExifWorkAccept, Nothing)
      _ToolTip.SetToolTip(Me.cmdExifWorkOk, Nothing)
      _ToolTip.SetToolTip(Me.cmdExifWorkCancel, Nothing)
    End If
  End Sub
#End Region

#Region "HelpProvider"
  Private _HelpProvider As HelpProvider
  Private _HelpKeyword As String
  ''' <summary>
  ''' Setting the keyword stores it even without a HelpProvider; the HelpProvider setter applies it
  ''' later.
  ''' </summary>
  <Localizable(True)>
  Public Property HelpKeyword As String
    Get
      Return _HelpKeyword
    End Get
    Set(ByVal value As String)
      _HelpKeyword = value
      ' With no provider, only the field changes.
      If (_HelpProvider IsNot Nothing) Then
        _HelpProvider.SetHelpKeyword(Me.txtExifEditValue, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.txtExifTag, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmbExifTagNames, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmbUndefValueType, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmbValueType, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.lstValues, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.txtExifTag, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmdExifValueAdd, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmdExifValueDelete, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmdExifWorkAccept, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmdExifWorkOk, _HelpKeyword)
        _HelpProvider.SetHelpKeyword(Me.cmdExifWorkCancel, _HelpKeyword)
      End If
    End Set
  End Property
  ''' <summary>
  ''' Replacing the provider clears the keywords from the old one and reapplies the stored keyword
  ''' to the new one through the HelpKeyword setter.
  ''' </summary>
  Public Property HelpProvider As HelpProvider
    Get
      Return _HelpProvider
    End Get
    Set(ByVal Value As HelpProvider)
      ' After disposal the assignment is ignored.
      If (_IsDisposed) Then Return
      ClearHelpKeyword()
      _HelpProvider = Value
      If (_HelpProvider IsNot Nothing) Then
        ' A Nothing keyword is also reapplied, which removes the keyword from the controls on the
        ' new provider.
        Me.HelpKeyword = _HelpKeyword
      End If
    End Set
  End Property
  Private Sub ClearHelpKeyword()
    If (_HelpProvider IsNot Nothing) Then
      _HelpProvider.SetHelpKeyword(Me.txtExifEditValue, Nothing)
      _HelpProvider.SetHelpKeyword(Me.txtExifTag, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmbExifTagNames, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmbUndefValueType, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmbValueType, Nothing)
      _HelpProvider.SetHelpKeyword(Me.lstValues, Nothing)
      _HelpProvider.SetHelpKeyword(Me.txtExifTag, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmdExifValueAdd, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmdExifValueDelete, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmdExifWorkAccept, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmdExifWorkOk, Nothing)
      _HelpProvider.SetHelpKeyword(Me.cmdExifWorkCancel, Nothing)
    End If
  End Sub
#End Region

  ' To detect redundant calls to IDisposable.
  Protected _IsDisposed As Boolean
  ' In this function all allocated resources should be released/disposed/freed.
  Protected Sub DisposeInternal(ByVal disposing As Boolean)
    ' A second call after a disposing call does nothing.
    If (_IsDisposed) Then Return

    ' Call ToolTip and HelpProvider object release function.
    Try
      If (_ToolTip IsNot Nothing) Then
        ClearToolTip()
      End If
    Catch
    End Try

    Try
      If (_HelpProvider IsNot Nothing) Then
        ClearHelpKeyword()
      End If
    Catch
    End Try

    ' Only a disposing call marks the object as disposed, so a call with False can run again
    ' later.
    If (disposing) Then
      _IsDisposed = True
    End If
  End Sub

#Region "Component mode"
  ''' <summary>
  ''' A component without a Site, the normal case at run time, counts as not in design mode.
  ''' </summary>
  Protected Shared Function IsComponentInDesignMode(ByVal c As IComponent) As Boolean
    If (c.Site IsNot Nothing AndAlso c.Site.DesignMode) Then
      Return True
    Else
      Return False
    End If
  End Function
#End Region

#Region "Default data"

  Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
    ' A Static local in an instance method belongs to each instance, so every editor fills its
    ' combo boxes once, on its first parent change.
    Static Initialized As Boolean = False

    If Not (Initialized) Then
      Initialized = True
      ' In the designer the lists stay empty.
      If Not (IsComponentInDesignMode(Me)) Then
        With Me.cmbValueType
          ' Items already present, for example from the designer, are kept and no defaults are
          ' added.
          If (.Items.Count = 0) Then
            Try
              .SuspendLayout()
              ' one entry a type, under the name ToString gives it (the enum knows some types under more names);
              ' no entry for Unknown (nothing to edit) and SUBIFD
              For Each TypeValue As TIFF_IFDType In [Enum].GetValues(GetType(TIFF_IFDType))
                If TypeValue = TIFF_IFDType.Unknown OrElse TypeValue = TIFF_IFDType.SUBIFD Then Continue For
                If Not .Items.Contains(TypeValue.ToString()) Then .Items.Add(TypeValue.ToString())
              Next
            Finally
              .ResumeLayout()
            End Try
          End If
        End With

        ' The order ASCII, UNICODE, BYTE must match BinaryType 0, 1 and 2, because SelectedIndex
        ' is cast to BinaryType throughout the class.
        With Me.cmbUndefValueType
          If (.Items.Count = 0) Then
            Try
              .SuspendLayout()
              .Items.Add("ASCII")
              .Items.Add("UNICODE")
              .Items.Add("BYTE")
            Finally
              .ResumeLayout()
            End Try
          End If
        End With
      End If
    End If
    MyBase.OnParentChanged(e)
  End Sub

#End Region


#Region "Changed-Event"

  ''' <summary>
  ''' DataChanging is raised on every reported change, while DataChanged is raised only when the
  ''' editor turns from clean to dirty.
  ''' </summary>
  Public Event DataChanging As EventHandler
  Public Event DataChanged As EventHandler

  Protected Sub OnDataChanged()
    Try
      ' Exit Sub inside the Try still runs the Finally, so an editor that is already dirty raises
      ' DataChanging but not DataChanged.
      If (_Dirty) Then Exit Sub
      _Dirty = True
    Finally
      RaiseEvent DataChanging(Me, EventArgs.Empty)
    End Try
    RaiseEvent DataChanged(Me, EventArgs.Empty)
  End Sub

#Region "Dirty property"
  Protected _Dirty As Boolean
  ''' <summary>
  ''' Setting True on a clean editor raises DataChanged; setting False raises nothing, and setting
  ''' the current value changes nothing.
  ''' </summary>
  <DefaultValue(GetType(Boolean), "False"), Browsable(False), Category("Data")>
  Public Property Dirty As Boolean
    Get
      Return _Dirty
    End Get
    Set(ByVal Value As Boolean)
      If (_Dirty = Value) Then Exit Property
      _Dirty = Value
      If (Value) Then
        RaiseEvent DataChanged(Me, EventArgs.Empty)
      End If
    End Set
  End Property
#End Region

#End Region

#Region "Public"
  ''' <summary>
  ''' The tag being edited; Nothing before SetTiffTag, after Cancel, or after Accept deleted an
  ''' empty tag.
  ''' </summary>
  Protected _TiffTag As IFDTag = Nothing
  Protected _TreeNode As TreeNode = Nothing
  ''' <summary>
  ''' True while the edited tag is new, which makes Cancel remove it from its IFD and Accept check
  ''' its number for duplicates and re-sort it.
  ''' </summary>
  Protected _Create As Boolean = False
  Protected _ModifyStrg As Boolean = False
  ''' <summary>
  ''' Raised while code changes the controls, so their change handlers return at once and
  ''' EnableWorkButtons does nothing.
  ''' </summary>
  Protected _ProgWork As Boolean = False
  ''' <summary>
  ''' Exif shares the value of Tiff, so the two cannot be told apart: GPS is 0, Tiff and Exif are 1,
  ''' and Unknown is 2.
  ''' </summary>
  Protected Enum IFDKind
    GPS
    Tiff
    Exif = Tiff
    Unknown
  End Enum
  ''' <summary>
  ''' Set by SetExifTags from the parent IFD's name; it decides which enum ToExifTag and
  ''' ToExifTagName use.
  ''' </summary>
  Protected _IFDType As IFDKind = IFDKind.Tiff
  ''' <summary>
  ''' Name of the value type in which the list was last decoded; it is the source type when the type
  ''' is changed and the fallback when no type is selected.
  ''' </summary>
  Protected _TypeValue As String
  ''' <summary>
  ''' Undefined is -1 so that an unselected undef-type combo box (SelectedIndex -1) casts to it; 0
  ''' to 2 match the combo box items.
  ''' </summary>
  Public Enum BinaryType
    Undefined = -1
    [ASCII]
    [UNICODE]
    [BYTE]
  End Enum
  ''' <summary>
  ''' Sub-type of an UNDEFINED value that the list was last decoded with; it is the source for
  ''' re-encoding.
  ''' </summary>
  Protected _BinTypeValue As BinaryType = BinaryType.Undefined

  ''' <summary>
  ''' Ignored during programmatic updates, so loading a tag never enables the buttons.
  ''' </summary>
  Private Sub EnableWorkButtons(ByVal State As Boolean)
    If (_ProgWork) Then Exit Sub
    Me.cmdExifWorkOk.Enabled = State
    Me.cmdExifWorkAccept.Enabled = State
  End Sub

  ''' <summary>
  ''' Fills the tag-name list by the first three letters of the parent IFD's name. For example,
  ''' "IFD0" or "SubIFD" gives the ExifTag names, "GPS" the GPSTag names, a "mak" or "pri" name of
  ''' up to six characters the ExifTag names, and a longer one an empty list with Unknown.
  ''' </summary>
  Private Sub SetExifTags()
    Dim TagGroup As String
    With Me.cmbExifTagNames
      Try
        .SuspendLayout()
        .Items.Clear()

        ' Exit Sub runs the Finally, so ResumeLayout is still called; the list stays empty and
        ' _IFDType keeps its previous value.
        If (_TiffTag Is Nothing) Then Exit Sub
        Try
          TagGroup = CType(_TiffTag.Parent, IFD).Name
          If Not (String.IsNullOrEmpty(TagGroup)) Then
            ' A name shorter than three characters makes Substring throw, which the general Catch
            ' below turns into Unknown.
            Select Case TagGroup.Substring(0, 3).ToLower()
              Case "ifd", "sub"
                _IFDType = IFDKind.Tiff
                .Items.AddRange([Enum].GetNames(GetType(ExifTag)))

              Case "mak", "pri"
                If TagGroup.Length <= 6 Then
                  _IFDType = IFDKind.Tiff
                  .Items.AddRange([Enum].GetNames(GetType(ExifTag)))
                Else
                  _IFDType = IFDKind.Unknown
                End If

              Case "gps"
                _IFDType = IFDKind.GPS
                .Items.AddRange([Enum].GetNames(GetType(GPSTag)))

              Case Else
                _IFDType = IFDKind.Unknown
            End Select
          Else
            _IFDType = IFDKind.Unknown
          End If
        Catch ex As NullReferenceException
          _IFDType = IFDKind.Unknown
        Catch ex As ArgumentNullException
          _IFDType = IFDKind.Unknown
        Catch
          _IFDType = IFDKind.Unknown
        End Try

      Finally
        .ResumeLayout()
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Maps a name from the tag-name list back to its number; GPS names are parsed as GPSTag and then
  ''' converted by number into ExifTag.
  ''' </summary>
  Private Function ToExifTag(ByVal Name As String) As ExifTag
    Try
      Select Case _IFDType
        Case IFDKind.Tiff
          Return CType([Enum].Parse(GetType(ExifTag), Name), ExifTag)
        Case IFDKind.GPS
          Return CType([Enum].Parse(GetType(GPSTag), Name), ExifTag)
      End Select
      ' An unknown directory kind, or a name that does not parse, yields ExifTag.VersionID.
      Return ExifTag.VersionID
    Catch
      Return ExifTag.VersionID
    End Try
  End Function

  ''' <summary>
  ''' Enum ToString does not throw on an undefined value; it returns the number. For example, 39321
  ''' gives "39321", which FindStringExact then does not find in the name list, so no name is
  ''' selected.
  ''' </summary>
  Private Function ToExifTagName(ByVal Value As UShort) As String
    Select Case _IFDType
      Case IFDKind.Tiff
        Try
          Return CType(Value, ExifTag).ToString()
        Catch ex As Exception
          Return CStr(Value)
        End Try
      Case IFDKind.GPS
        Try
          Return CType(Value, GPSTag).ToString()
        Catch ex As Exception
          Return CStr(Value)
        End Try
    End Select
    ' Unknown directories always show the plain decimal number.
    Return CStr(Value)
  End Function

  ''' <summary>
  ''' Shows an already decoded tag value as list entries: every element of a numeric array becomes
  ''' one decimal entry, nested IFDs show their names, MakerNotes its manufacturer, and a Nothing
  ''' value leaves the list empty.
  ''' </summary>
  Private Sub SetValues(ByVal Value As Object)
    Dim i As Integer
    Dim ByteValue() As Byte
    Dim TagValue() As IFD
    Dim Value1 As Bruch_INT
    Dim Value2() As Bruch_INT
    Dim Value3 As Bruch_UINT
    Dim Value4() As Bruch_UINT
    Dim TextValues() As String
    With lstValues
      Try : .SuspendLayout()
        .BeginUpdate()
        .Items.Clear()

        ' Select Case True takes the first matching branch, so Binary and IFD checks are made
        ' before the general Array branch near the end.
        Select Case True
          Case TypeOf Value Is Binary
            ' The arguments -1, -1 read the whole buffer; each byte is listed in decimal.
            ByteValue = CType(Value, Binary).getByteArray(-1, -1)
            For i = 0 To ByteValue.GetUpperBound(0)
              .Items.Add(CStr(ByteValue(i)))
            Next i

          Case TypeOf Value Is IFD
            .Items.Add(CType(Value, IFD).Name)

          Case TypeOf Value Is IFD()
            TagValue = CType(Value, IFD())
            For i = 0 To TagValue.GetUpperBound(0)
              lstValues.Items.Add(CType(TagValue.GetValue(i), IFD).Name)
            Next i
            TagValue = Nothing

          Case TypeOf Value Is MakerNotes
            .Items.Add(CType(Value, MakerNotes).Manufactor())

          Case TypeOf Value Is Bruch_INT
            Value1 = CType(Value, Bruch_INT)
            .Items.Add(Value1.ToString())

          Case TypeOf Value Is Bruch_INT()
            Value2 = CType(Value, Bruch_INT())
            For i = 0 To Value2.GetUpperBound(0)
              Value1 = CType(Value2.GetValue(i), Bruch_INT)
              lstValues.Items.Add(Value1.ToString())
            Next i
            Value2 = Nothing

          Case TypeOf Value Is Bruch_UINT
            Value3 = CType(Value, Bruch_UINT)
            .Items.Add(Value3.ToString())

          Case TypeOf Value Is Bruch_UINT()
            Value4 = CType(Value, Bruch_UINT())
            For i = 0 To Value4.GetUpperBound(0)
              Value3 = CType(Value4.GetValue(i), Bruch_UINT)
              lstValues.Items.Add(Value3.ToString())
            Next i
            Value4 = Nothing

          Case Value Is Nothing
          Case TypeOf Value Is Byte()
            Dim TagValues1 As Byte() = CType(Value, Byte())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          Case TypeOf Value Is UInt16()
            Dim TagValues1 As UInt16() = CType(Value, UInt16())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          Case TypeOf Value Is UInt32()
            Dim TagValues1 As UInt32() = CType(Value, UInt32())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          Case TypeOf Value Is Int16()
            Dim TagValues1 As Int16() = CType(Value, Int16())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          Case TypeOf Value Is Int32()
            Dim TagValues1 As Int32() = CType(Value, Int32())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          Case TypeOf Value Is SByte()
            Dim TagValues1 As SByte() = CType(Value, SByte())
            For i = 0 To TagValues1.GetUpperBound(0)
              lstValues.Items.Add(CStr(TagValues1.GetValue(i)))
            Next i
            TagValues1 = Nothing

          ' An empty string leaves the list empty.
          Case TypeOf Value Is String
            If Not (String.IsNullOrEmpty(DirectCast(Value, String))) Then
              Dim Strg As String = DirectCast(Value, String)
              Dim HasTrenner As Boolean = False
              ' Chr(1) is only tested for here; the split below is on Chr(0).
              If (Strg.IndexOfAny(("" & ChrW(1)).ToCharArray()) > -1) Then
                HasTrenner = True
              End If

              If String.IsNullOrEmpty(Strg) Then
                TextValues = New String() {}
              Else
                ' Each NUL-separated part becomes one entry. For example, "ab" & Chr(0) & "cd"
                ' gives the entries "ab" and "cd".
                TextValues = Strg.Split(Chr(0))
              End If

              If HasTrenner = True Then
                For i = 0 To TextValues.GetUpperBound(0)
                  ' When a Chr(1) was found, each part is turned back into its bytes in the system
                  ' default encoding and those bytes are read again as UTF-8.
                  TextValues(i) = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Default.GetBytes(TextValues(i)))
                Next i
              End If

              .Items.AddRange(TextValues)
            End If

          ' Arrays of any other element type are not listed element by element; a single error
          ' entry names the type.
          Case TypeOf Value Is Array
            .Items.Add(_Resources(ResourceIndex.Error) & ": " & TypeName(Value))

          Case Else
            .Items.Add(CStr(Value))
        End Select

      Finally
        .EndUpdate()
        .ResumeLayout()
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Turns the list entries into the object stored as the tag's Value, choosing the element type
  ''' from ValueType, the selected value type, or _TypeValue in that order. A list with one entry
  ''' gives a scalar and a longer one an array (SBYTE always gives an array); for example, SHORT
  ''' with {"7"} gives UShort 7, and with {"1","2"} a UShort array. For a type that is not handled,
  ''' Value is left as the caller passed it.
  ''' </summary>
  Private Sub GetValues(ByRef Value As Object, Optional ByVal ValueType As String = "")
    Dim TiffVType As TIFF_IFDType
    Dim i As Integer
    Dim Strg As String()
    Dim ByteValue As Byte()
    Dim SByteValue As SByte()
    Dim UShortValue As UShort()
    Dim UIntValue As UInteger()
    Dim ShortValue As Short()
    Dim IntValue As Integer()
    Dim URationalValue As Bruch_UINT()
    Dim RationalValue As Bruch_INT()
    Dim BinaryValue() As Byte
    Dim StrgValue As String
    Dim StrgValue1() As String

    ' Without a tag, Value is not touched.
    If (_TiffTag Is Nothing) Then Exit Sub

    ' The tag number is read from the box text; text that does not convert to UShort throws here.
    Select Case CType(CUShort(Me.txtExifTag.Text), ExifTag)
      ' MakerNote and IPTC values are never rebuilt from the list; Value stays as passed.
      Case ExifTag.MakerNote
        Exit Sub
      Case ExifTag.UserComment
        ' UserComment values carry an 8-byte header naming the character set, followed by the text
        ' of the first entry only.
        If (Me.lstValues.Items.Count = 0) Then Value = ""
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        For i = 0 To Strg.GetUpperBound(0)
          Strg(i) = CStr(Me.lstValues.Items(i))
        Next i
        If (Strg.Length > 0) Then
          Select Case Me.cmbUndefValueType.SelectedIndex
            Case 0 ' "ASCII"
              BinaryValue = New Byte(Strg(0).Length + 8) {}
              System.Text.Encoding.Default.GetBytes("ASCII", 0, 5, BinaryValue, 0)
              System.Text.Encoding.Default.GetBytes(Strg(0), 0, Strg(0).Length, BinaryValue, 8)
              Value = BinaryValue
              Strg = Nothing
              Exit Sub

            Case 1 ' "UNICODE"
              BinaryValue = New Byte(((Strg(0).Length + 1) * 2 + 7)) {}
              System.Text.Encoding.Default.GetBytes("UNICODE", 0, 7, BinaryValue, 0)
              Select Case _TiffTag.Root.ByteOrder
                Case cByteOrder.Intel ' "II"
                  System.Text.Encoding.Unicode.GetBytes(Strg(0), 0, Strg(0).Length, BinaryValue, 8)
                Case cByteOrder.Motorola ' "MM"
                  System.Text.Encoding.BigEndianUnicode.GetBytes(Strg(0), 0, Strg(0).Length, BinaryValue, 8)
              End Select
              Value = BinaryValue
              Strg = Nothing
              Exit Sub

            Case 2 ' "BYTE"
              ' The BYTE sub-type leaves Value as it was.
              Exit Sub
          End Select
        Else
          ' An empty list still produces a header-only value starting with "ASCII".
          BinaryValue = New Byte(8) {}
          System.Text.Encoding.Default.GetBytes("ASCII", 0, 5, BinaryValue, 0)
          Value = BinaryValue
          Strg = Nothing
          Exit Sub
        End If
      Case ExifTag.IPTC
        Exit Sub
    End Select

    ' The caller's type wins; otherwise the selection, then _TypeValue.
    If (ValueType = "") Then
      If (Me.cmbValueType.SelectedIndex > -1) Then ValueType = CStr(Me.cmbValueType.SelectedItem) Else ValueType = _TypeValue
    End If
    ' A name that is not a TIFF_IFDType member makes Enum.Parse throw, and this method does not
    ' catch it.
    TiffVType = CType([Enum].Parse(GetType(TIFF_IFDType), ValueType), TIFF_IFDType)

    Select Case TiffVType
      Case TIFF_IFDType.BYTE
        ByteValue = New Byte(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To ByteValue.GetUpperBound(0)
            ' The string is converted implicitly to Byte. A non-numeric entry throws
            ' InvalidCastException, which is caught and leaves Value unchanged; an out-of-range
            ' entry such as "300" raises OverflowException, which is not caught.
            ByteValue(i) = CStr(Me.lstValues.Items(i))
          Next i
          ' An empty list reaches Case Else and gives an empty array.
          Select Case ByteValue.Length
            Case 1
              Value = ByteValue(0)
            Case Else
              Value = ByteValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.ASCIIZ
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To Strg.GetUpperBound(0)
            Strg(i) = CStr(Me.lstValues.Items(i))
          Next i
          ' With UTF-8 write support, each string is converted to its UTF-8 bytes, and those bytes
          ' are read back as default-encoding characters, one character per byte.
          If (AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8) Then
            For i = 0 To Strg.GetUpperBound(0)
              Strg(i) = System.Text.Encoding.Default.GetString(System.Text.Encoding.UTF8.GetBytes(Strg(i)))
            Next i
          End If
          ' All entries are joined into one string separated by Chr(1).
          Value = String.Join(Chr(1), Strg)
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.UTF8
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To Strg.GetUpperBound(0)
            Strg(i) = CStr(Me.lstValues.Items(i))
          Next i
          Value = String.Join(Chr(1), Strg)
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.SHORT
        UShortValue = New UShort(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To UShortValue.GetUpperBound(0)
            UShortValue(i) = CUShort(CStr(Me.lstValues.Items(i)))
          Next i
          Select Case UShortValue.Length
            Case 1
              Value = UShortValue(0)
            Case Else
              Value = UShortValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.LONG
        UIntValue = New UInteger(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To UIntValue.GetUpperBound(0)
            UIntValue(i) = CUInt(CStr(Me.lstValues.Items(i)))
          Next i
          Select Case UIntValue.Length
            Case 1
              Value = UIntValue(0)
            Case Else
              Value = UIntValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.RATIONAL
        URationalValue = New Bruch_UINT(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To URationalValue.GetUpperBound(0)
            StrgValue = CStr(Me.lstValues.Items(i))
            If (StrgValue.Contains(".")) Then
              StrgValue1 = StrgValue.Split("/"c)
              URationalValue(i) = New Bruch_UINT(CUInt(StrgValue1(0)), CUInt(StrgValue1(1)))
            Else
              URationalValue(i) = New Bruch_UINT(CUInt(StrgValue.ToString()), 1UI)
            End If
            StrgValue = Nothing
          Next i
          Select Case URationalValue.Length
            Case 1
              Value = URationalValue(0)
            Case Else
              Value = URationalValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.SBYTE
        SByteValue = New SByte(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To SByteValue.GetUpperBound(0)
            SByteValue(i) = CStr(Me.lstValues.Items(i))
          Next i
          ' SBYTE has no single-value case; even one entry gives a one-element array.
          Value = SByteValue
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      ' The sub-type comes from the undef-type combo box; with nothing selected, no branch matches
      ' and Value stays unchanged.
      Case TIFF_IFDType.UNDEFINED
        Select Case Me.cmbUndefValueType.SelectedIndex
          Case 0 ' "ASCII"
            Strg = New String(Me.lstValues.Items.Count - 1) {}
            Dim Len As Integer = 0
            For i = 0 To Strg.GetUpperBound(0)
              Strg(i) = CStr(Me.lstValues.Items(i))
              Len += Strg(i).Length
            Next i
            Len += Strg.GetUpperBound(0)
            ' The entries are joined with Chr(1) and encoded as bytes in the system default
            ' encoding.
            Value = System.Text.Encoding.Default.GetBytes(String.Join(Chr(1), Strg))
            Strg = Nothing
            Exit Sub

          Case 1 ' "UNICODE"
            Strg = New String(Me.lstValues.Items.Count - 1) {}
            Dim Len As Integer = 0
            For i = 0 To Strg.GetUpperBound(0)
              Strg(i) = CStr(Me.lstValues.Items(i))
              Len += Strg(i).Length
            Next i
            Len += Strg.GetUpperBound(0)
            ' The file's byte order decides between little-endian and big-endian UTF-16; any other
            ' byte order value leaves Value unchanged.
            Select Case _TiffTag.Root.ByteOrder
              Case cByteOrder.Intel ' "II"
                Value = System.Text.Encoding.Unicode.GetBytes(String.Join(Chr(1), Strg))
              Case cByteOrder.Motorola ' "MM"
                Value = System.Text.Encoding.BigEndianUnicode.GetBytes(String.Join(Chr(1), Strg))
            End Select
            Strg = Nothing
            Exit Sub

          Case 2 ' "BYTE"
            ByteValue = New Byte(Me.lstValues.Items.Count - 1) {}
            Try
              For i = 0 To ByteValue.GetUpperBound(0)
                ByteValue(i) = CStr(Me.lstValues.Items(i))
              Next i
              Select Case ByteValue.Length
                Case 1
                  Value = ByteValue(0)
                Case Else
                  Value = ByteValue
              End Select
            Catch ex As InvalidCastException
            End Try
            Exit Sub
        End Select

      Case TIFF_IFDType.SSHORT
        ShortValue = New Short(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To ShortValue.GetUpperBound(0)
            ShortValue(i) = CShort(CStr(Me.lstValues.Items(i)))
          Next i
          Select Case ShortValue.Length
            Case 1
              Value = ShortValue(0)
            Case Else
              Value = ShortValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.SLONG
        IntValue = New Integer(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To IntValue.GetUpperBound(0)
            IntValue(i) = CInt(CStr(Me.lstValues.Items(i)))
          Next i
          Select Case IntValue.Length
            Case 1
              Value = IntValue(0)
            Case Else
              Value = IntValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      Case TIFF_IFDType.SRATIONAL
        RationalValue = New Bruch_INT(Me.lstValues.Items.Count - 1) {}
        Try
          For i = 0 To RationalValue.GetUpperBound(0)
            StrgValue = CStr(Me.lstValues.Items(i))
            If (StrgValue.Contains(".")) Then
              StrgValue1 = StrgValue.Split("/"c)
              RationalValue(i) = New Bruch_INT(CInt(StrgValue1(0)), CInt(StrgValue1(1)))
            Else
              RationalValue(i) = New Bruch_INT(CInt(StrgValue.ToString()), 1)
            End If
            StrgValue = Nothing
          Next i
          Select Case RationalValue.Length
            Case 1
              Value = RationalValue(0)
            Case Else
              Value = RationalValue
          End Select
        Catch ex As InvalidCastException
        End Try
        Exit Sub

      ' SUBIFD and Unknown leave Value untouched.
      Case TIFF_IFDType.SUBIFD
      Case TIFF_IFDType.Unknown
    End Select
  End Sub

  ''' <summary>
  ''' Decodes the raw bytes in Value into list entries according to ValueType, or else the selected
  ''' type, or else _TypeValue, and reports whether the bytes could be shown in that type. Together
  ''' with GetBinary it converts the list when the value type changes. The buffer itself may be
  ''' padded, because Resize changes the caller's Binary.
  ''' </summary>
  Private Function SetValues(ByVal Value As Binary, Optional ByVal ValueType As String = "") As Boolean
    Dim TiffVType As TIFF_IFDType
    Dim i As Integer
    Dim Strg As String()
    Dim StrgText As String

    ' The tag number must be numeric text, because it is converted below.
    If (_TiffTag Is Nothing) Then Return False
    If Not (IsNumeric(Me.txtExifTag.Text)) Then Return False
    If (Value Is Nothing) Then Return False

    ' Numbers are read in the byte order of the file that owns the tag, starting from the first
    ' byte, with earlier errors cleared.
    Value.ByteOrder = _TiffTag.Root.ByteOrder
    Value.Cursor = 0
    Value.Error.Clear()

    ' The undef-type combo box starts disabled and only the UNDEFINED, UserComment and XP branches
    ' enable or set it; the edit box is cleared because the list is rebuilt.
    Me.cmbUndefValueType.Enabled = False
    Me.txtExifEditValue.Text = ""

    Select Case CType(System.Convert.ToUInt16(txtExifTag.Value), ExifTag)
      Case ExifTag.MakerNote
        Return False

      Case ExifTag.UserComment
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            Value.CharSet = BinaryCharSet.Ascii
            Select Case Me.cmbUndefValueType.SelectedIndex
              Case 0 ' "ASCII"
                Value.CharSet = BinaryCharSet.Default
                ' Bytes 0 to 7 hold the character-set header, so text exists only from byte 8 on;
                ' a buffer of 8 bytes or fewer leaves the list empty.
                If (Value.Count >= 9) Then
                  .Items.Add(Value.getASCIIZ(8, 0))
                End If
                Me.cmbUndefValueType.Enabled = True
                SetValues = True

              Case 1 ' "UNICODE"
                Value.CharSet = BinaryCharSet.Unicode
                If (Value.Count >= 9) Then
                  .Items.Add(Value.getASCIIZ(8, 0))
                End If
                Me.cmbUndefValueType.Enabled = True
                SetValues = True

              ' With the BYTE sub-type, every byte is listed, including the 8 header bytes.
              Case Else ' "BYTE"
                For i = 0 To Value.Count - 1
                  .Items.Add(CStr(Value.getByte(i)))
                Next i
                Me.cmbUndefValueType.Enabled = True
                SetValues = True
            End Select
          Finally
            .EndUpdate()
          End Try
        End With
        Exit Function

      ' XP tags are always shown as one UTF-16 string starting at byte 0, and their sub-type is
      ' fixed to UNICODE.
      Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPKeywords, ExifTag.XPSubject, ExifTag.XPTitle
        Me.cmbUndefValueType.Enabled = False
        Me.cmbUndefValueType.SelectedIndex = 1
        Value.CharSet = BinaryCharSet.Unicode
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            .Items.Add(Value.getASCIIZ(0, 0))
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case ExifTag.IPTC
        Return False
    End Select

    If (String.IsNullOrEmpty(ValueType)) Then
      If (Me.cmbValueType.SelectedIndex > -1) Then ValueType = CStr(Me.cmbValueType.SelectedItem) Else ValueType = _TypeValue
    End If
    ' A type name that does not parse makes this method return False instead of throwing.
    Try
      TiffVType = CType([Enum].Parse(GetType(TIFF_IFDType), ValueType), TIFF_IFDType)
    Catch
      Return False
    End Try

    Select Case TiffVType
      Case TIFF_IFDType.BYTE
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            For i = 0 To Value.Count - 1
              .Items.Add(CStr(Value.getByte(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.ASCIIZ
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              ' Exit Try jumps to the Finally, so EndUpdate still runs, and the Return True after
              ' the block follows.
              SetValues = True : Exit Try
            End If
            Value.CharSet = BinaryCharSet.Default
            StrgText = Value.getString(0, -1)
            ' Trailing NULs are removed before splitting, so a terminating NUL does not produce an
            ' empty last entry; for example, the bytes "ab",0,"cd",0 give the entries "ab" and
            ' "cd".
            Strg = StrgText.TrimEnd(vbNullChar).Split(vbNullChar)
            For i = 0 To Strg.GetUpperBound(0)
              .Items.Add(Strg(i))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.UTF8
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            Value.CharSet = BinaryCharSet.UTF8
            StrgText = Value.getString(0, -1)
            Strg = StrgText.TrimEnd(vbNullChar).Split(vbNullChar)
            For i = 0 To Strg.GetUpperBound(0)
              .Items.Add(Strg(i))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.SHORT
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            ' An odd byte count is padded by one byte so that every entry reads two bytes; for
            ' example, 5 bytes become 6 and give 3 entries.
            If (Value.Count Mod 2 = 1) Then Value.Resize(Value.Count + 1)
            .Items.Clear()
            For i = 0 To Value.Count - 1 Step 2
              .Items.Add(CStr(Value.getUShort(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.LONG
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            If (Value.Count Mod 4 <> 0) Then
              ' Rounds up to a multiple of 4: for 5 bytes, (5+3)>>2 is 2, and 2<<2 is 8, so 2
              ' entries are listed.
              Value.Resize(((Value.Count + 3) >> 2) << 2)
            End If
            For i = 0 To Value.Count - 1 Step 4
              .Items.Add(CStr(Value.getUInteger(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.RATIONAL
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            ' Rounds up to whole 8-byte pairs; for example, 12 bytes become 16 and give 2 entries.
            If (Value.Count Mod 8 = 0) Then
            Else
              Value.Resize(((Value.Count + 7) >> 3) << 3)
            End If
            For i = 0 To Value.Count - 1 Step 8
              ' Each pair is shown as numerator, a dot, and denominator.
              .Items.Add(CStr(Value.getUInteger(i)) + "." + CStr(Value.getUInteger(i + 4)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.SBYTE
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            For i = 0 To Value.Count - 1
              .Items.Add(CStr(Value.getSByte(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.UNDEFINED
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            ' This Return still passes through the Finally, so EndUpdate runs.
            If (Value.Count = 0) Then
              Return True
            End If
            Me.cmbUndefValueType.Enabled = True
            ' With no sub-type chosen, BYTE is selected, so one of the three branches below always
            ' runs.
            If (Me.cmbUndefValueType.SelectedIndex = -1) Then Me.cmbUndefValueType.SelectedIndex = 2
            Select Case Me.cmbUndefValueType.SelectedIndex
              Case 0 ' "ASCII"
                ' The inner With and BeginUpdate act on the same list box; each BeginUpdate is
                ' matched by an EndUpdate, so the list is redrawn once both Finally blocks have
                ' run.
                With Me.lstValues
                  Try
                    .BeginUpdate()
                    .Items.Clear()

                    If (Value.Count = 0) Then
                      SetValues = True : Exit Try
                    End If
                    Value.CharSet = BinaryCharSet.Default
                    StrgText = Value.getString(0, -1)
                    Strg = StrgText.TrimEnd(vbNullChar).Split(vbNullChar)
                    For i = 0 To Strg.GetUpperBound(0)
                      .Items.Add(Strg(i))
                    Next i
                  Finally
                    .EndUpdate()
                  End Try
                End With
                Return True

              Case 1 ' "UNICODE"
                With Me.lstValues
                  Try
                    .BeginUpdate()
                    .Items.Clear()
                    If (Value.Count = 0) Then
                      SetValues = True : Exit Try
                    End If
                    ' UTF-16 needs whole two-byte units, so an odd count is padded by one byte.
                    If (Value.Count Mod 2 = 1) Then Value.Resize(Value.Count + 1)
                    Value.CharSet = BinaryCharSet.Unicode
                    Try
                      StrgText = Value.getString(0, -1)
                      Strg = StrgText.TrimEnd(vbNullChar).Split(vbNullChar)
                      For i = 0 To Strg.GetUpperBound(0)
                        .Items.Add(Strg(i))
                      Next i
                      SetValues = True
                    Catch ex As InvalidCastException
                      SetValues = False
                    End Try
                  Finally
                    .EndUpdate()
                  End Try
                End With
                Exit Function

              Case 2 ' "BYTE"
                With Me.lstValues
                  Try
                    .BeginUpdate()
                    .Items.Clear()
                    For i = 0 To Value.Count - 1
                      .Items.Add(CStr(Value.getByte(i)))
                    Next i
                  Finally
                    .EndUpdate()
                  End Try
                End With
                Return True
            End Select
          Finally
            .EndUpdate()
          End Try
        End With

      Case TIFF_IFDType.SSHORT
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            If (Value.Count Mod 2 = 1) Then Value.Resize(Value.Count + 1)
            For i = 0 To Value.Count - 1 Step 2
              .Items.Add(CStr(Value.getShort(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.SLONG
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            If (Value.Count Mod 4 <> 0) Then
              Value.Resize(((Value.Count + 3) >> 2) << 2)
            End If
            For i = 0 To Value.Count - 1 Step 4
              .Items.Add(CStr(Value.getInteger(i)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      Case TIFF_IFDType.SRATIONAL
        With Me.lstValues
          Try
            .BeginUpdate()
            .Items.Clear()
            If (Value.Count = 0) Then
              SetValues = True : Exit Try
            End If
            If (Value.Count Mod 8 = 0) Then
            Else
              Value.Resize(((Value.Count + 7) >> 3) << 3)
            End If
            For i = 0 To Value.Count - 1 Step 8
              .Items.Add(CStr(Value.getInteger(i)) + "." + CStr(Value.getInteger(i + 4)))
            Next i
          Finally
            .EndUpdate()
          End Try
        End With
        Return True

      ' Sub-IFDs and unknown types cannot be shown as values; the list is emptied and the
      ' conversion fails.
      Case TIFF_IFDType.SUBIFD
        Me.lstValues.Items.Clear()
        Return False

      Case TIFF_IFDType.Unknown
        Me.lstValues.Items.Clear()
        Return False

      Case Else
        Return False
    End Select
    Return False
  End Function

  ''' <summary>
  ''' Encodes the list entries into Value in the given value type, or else the selected type, or
  ''' else _TypeValue; for UNDEFINED, it uses BinType, or else the undef combo box. It returns False
  ''' when an entry does not convert or the Binary reports errors. Value is resized to the exact
  ''' encoded length before writing.
  ''' </summary>
  Private Function GetBinary(ByRef Value As Binary, Optional ByVal ValueType As String = "", Optional ByVal BinType As BinaryType = BinaryType.Undefined) As Boolean
    Dim TiffVType As TIFF_IFDType
    Dim i As Integer
    Dim Strg As String()
    Dim StrgText As String
    Dim StrgValue As String
    Dim StrgValue1() As String
    Dim Length As Integer

    If (_TiffTag Is Nothing) Then Return False
    If Not (IsNumeric(Me.txtExifTag.Text)) Then Return False
    ' A missing buffer is created, so a caller may pass Nothing and receive a new Binary.
    If (Value Is Nothing) Then
      Value = New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
    End If

    Value.ByteOrder = _TiffTag.Root.ByteOrder
    Value.Error.Clear()
    ' Relies on the undef combo box order matching BinaryType, with no selection giving Undefined.
    If (BinType = BinaryType.Undefined) Then
      BinType = CType(Me.cmbUndefValueType.SelectedIndex, BinaryType)
    End If

    Select Case CType(System.Convert.ToUInt16(txtExifTag.Value), ExifTag)
      Case ExifTag.MakerNote
        Return False

      Case ExifTag.UserComment
        ' An empty UserComment list gives an empty buffer rather than a header-only one.
        If (Me.lstValues.Items.Count = 0) Then
          Value.Resize(0)
          Return True
        End If
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        For i = 0 To Strg.GetUpperBound(0)
          Strg(i) = CStr(Me.lstValues.Items(i))
        Next i
        ' Only the first entry is encoded; the other entries are ignored except for the BYTE
        ' sub-type.
        Select Case BinType
          Case BinaryType.ASCII
            Value.CharSet = BinaryCharSet.Default
            ' For "Hi" the size is 2+9 = 11 bytes: "ASCII" in bytes 0 to 4, three zero bytes, "H"
            ' and "i" at bytes 8 and 9, and a zero at byte 10.
            Value.Resize(CUInt(Strg(0).Length + 9))
            Value.setString(0, "ASCII", -1)
            Value.setByteArray(5, New Byte() {0, 0, 0}, -1)
            Value.setString(8, Strg(0), -1)
            Value.setByte(Strg(0).Length + 8, CByte(0))
            Strg = Nothing
            Return True

          Case BinaryType.UNICODE
            Value.CharSet = BinaryCharSet.Default
            ' The header is written in the default charset, and the charset is then switched to
            ' Unicode for the text. For "Hi" the size is (2+1)*2+8 = 14 bytes: the header
            ' "UNICODE", a zero byte, and then "Hi" followed by Chr(1), two bytes per character.
            Value.Resize(CUInt((Strg(0).Length + 1) * 2 + 8))
            Value.setString(0, "UNICODE", -1)
            Value.setByte(7, CByte(0))
            Value.CharSet = BinaryCharSet.Unicode
            Value.setString(8, Strg(0) & Chr(1), -1)
            Strg = Nothing
            Return True

          ' With the BYTE sub-type, every entry is one byte and no header is added.
          Case BinaryType.BYTE
            Value.Resize(CUInt(Strg.Length))
            Try
              For i = 0 To Value.Count - 1
                ' Non-numeric entries are skipped without an error, so their bytes stay as Resize
                ' left them.
                If (IsNumeric(Strg(i))) Then
                  Value.setByte(CByte(Strg(i)))
                End If
              Next i
            Catch ex As InvalidCastException
              Return False
            End Try
            If (Value.Error.Count() > 0) Then Return False
            Return True
        End Select

      Case ExifTag.IPTC
        Return False
    End Select

    If (String.IsNullOrEmpty(ValueType)) Then
      If (Me.cmbValueType.SelectedIndex > -1) Then ValueType = CStr(Me.cmbValueType.SelectedItem) Else ValueType = _TypeValue
    End If
    Try
      ' A type name that does not parse is ignored here, and TiffVType keeps its default value.
      TiffVType = CType([Enum].Parse(GetType(TIFF_IFDType), ValueType), TIFF_IFDType)
    Catch
    End Try

    Select Case TiffVType
      Case TIFF_IFDType.BYTE
        Value.Resize(Me.lstValues.Items.Count)
        Try
          For i = 0 To Value.Count - 1
            Value.setByte(CByte(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.ASCIIZ
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        For i = 0 To Strg.GetUpperBound(0)
          Strg(i) = CStr(Me.lstValues.Items(i))
        Next i
        ' The entries are joined with Chr(1), and one more Chr(1) is added after the last entry.
        StrgText = String.Join(Chr(1), Strg) & Chr(1)
        ' The default charset is used when CanConvertFromDefault reports true for the text;
        ' otherwise UTF-8 is used.
        If (StrgText.CanConvertFromDefault()) Then
          Value.CharSet = BinaryCharSet.Default
        Else
          Value.CharSet = BinaryCharSet.UTF8
        End If
        ' The buffer is sized to the encoded length in the chosen charset before the string is
        ' written.
        Value.Resize(Value.GetCodedStringLen(StrgText))
        Value.setString(StrgText)
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.UTF8
        Strg = New String(Me.lstValues.Items.Count - 1) {}
        For i = 0 To Strg.GetUpperBound(0)
          Strg(i) = CStr(Me.lstValues.Items(i))
        Next i
        StrgText = String.Join(Chr(1), Strg) & Chr(1)
        Value.CharSet = BinaryCharSet.UTF8
        Value.Resize(Value.GetCodedStringLen(StrgText))
        Value.setString(StrgText)
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.SHORT
        ' Two bytes per entry: 3 entries give 6 bytes. LONG and SLONG use four bytes per entry,
        ' and RATIONAL and SRATIONAL use eight.
        Value.Resize(Me.lstValues.Items.Count << 1)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            Value.setUShort(CUShort(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.LONG
        Value.Resize(Me.lstValues.Items.Count << 2)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            Value.setUInteger(CUInt(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.RATIONAL
        Value.Resize(Me.lstValues.Items.Count << 3)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            StrgValue = CStr(Me.lstValues.Items(i))
            ' An empty entry fails the whole conversion. A plain number such as "5" is written as
            ' 5 over 1. An entry that is neither numeric nor contains a dot writes nothing.
            Select Case True
              Case String.IsNullOrEmpty(StrgValue)
                Return False
              Case StrgValue.Contains(".")
                StrgValue1 = StrgValue.Split("/"c)
                Value.setUInteger(CUInt(StrgValue1(0)))
                Value.setUInteger(CUInt(StrgValue1(1)))
              Case IsNumeric(StrgValue)
                Value.setUInteger(CUInt(StrgValue))
                Value.setUInteger(1UI)
            End Select
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.SBYTE
        Value.Resize(Me.lstValues.Items.Count)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            Value.setSByte(CSByte(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.UNDEFINED
        Select Case BinType
          Case BinaryType.BYTE
            Value.Resize(Me.lstValues.Items.Count)
            Try
              For i = 0 To Value.Count - 1
                Value.setByte(CByte(CStr(Me.lstValues.Items(i))))
              Next i
            Catch ex As InvalidCastException
              Return False
            End Try
            If (Value.Error.Count() > 0) Then Return False
            Return True

          Case BinaryType.ASCII
            Strg = New String(Me.lstValues.Items.Count - 1) {}
            Length = 0
            Try
              For i = 0 To Strg.GetUpperBound(0)
                Strg(i) = CStr(Me.lstValues.Items(i))
                Length += Strg(i).Length
              Next i
              ' One extra character per entry for the Chr(1) that follows it: {"ab","c"} needs 3+2
              ' = 5 bytes.
              Value.Resize(Length + Strg.Length)
              Value.CharSet = BinaryCharSet.Default
              Value.setString(String.Join(Chr(1), Strg) & Chr(1))
              Strg = Nothing
              GetBinary = True
            Catch
              GetBinary = False
            End Try
            Exit Function

          Case BinaryType.UNICODE
            Strg = New String(Me.lstValues.Items.Count - 1) {}
            Length = 0
            Try
              For i = 0 To Strg.GetUpperBound(0)
                Strg(i) = CStr(Me.lstValues.Items(i))
                Length += Strg(i).Length
              Next i
              ' The same count doubled for two bytes per character: {"ab","c"} needs 10 bytes.
              Value.Resize((Length + Strg.Length) << 1)
              Value.CharSet = BinaryCharSet.Unicode
              Value.setString(String.Join(Chr(1), Strg) & Chr(1))
              Strg = Nothing
              GetBinary = True
            Catch
              GetBinary = False
            End Try
            ' A BinType of Undefined matches no branch here and falls through to the final Return
            ' False.
            Exit Function
        End Select

      Case TIFF_IFDType.SSHORT
        Value.Resize(Me.lstValues.Items.Count << 1)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            Value.setShort(CShort(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.SLONG
        Value.Resize(Me.lstValues.Items.Count << 2)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            Value.setInteger(CInt(CStr(Me.lstValues.Items(i))))
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.SRATIONAL
        Value.Resize(Me.lstValues.Items.Count << 3)
        Try
          For i = 0 To Me.lstValues.Items.Count - 1
            StrgValue = CStr(Me.lstValues.Items(i))
            Select Case True
              Case String.IsNullOrEmpty(StrgValue)
                Return False
              Case StrgValue.Contains(".")
                StrgValue1 = StrgValue.Split("/"c)
                Value.setInteger(CInt(StrgValue1(0)))
                Value.setInteger(CInt(StrgValue1(1)))
              Case IsNumeric(StrgValue)
                Value.setInteger(CInt(StrgValue))
                Value.setInteger(1)
            End Select
          Next i
        Catch ex As InvalidCastException
          Return False
        End Try
        If (Value.Error.Count() > 0) Then Return False
        Return True

      Case TIFF_IFDType.SUBIFD
        Return False

      Case TIFF_IFDType.Unknown
        Return False

      Case Else
        Return False
    End Select
    Return False
  End Function

  ''' <summary>
  ''' Loads a tag into the editor; this is the entry point before any editing. It resets the editing
  ''' state, fills the name list for the tag's directory, selects the number, name and value type,
  ''' and decodes the value into the list. _TypeValue records the decoded type as the baseline for
  ''' later type changes.
  ''' </summary>
  Public Sub SetTiffTag(ByRef TiffTag As IFDTag, Optional ByVal Node As TreeNode = Nothing, Optional ByVal IsNew As Boolean = False)
    Dim TagName As String
    Dim CharCode As String

    ' The node, the new-tag flag and the dirty flag are reset even when TiffTag is Nothing, so
    ' passing Nothing empties the editor state without touching the controls.
    _TreeNode = Node
    ' Called while _ProgWork is still False, so the buttons really are disabled.
    EnableWorkButtons(False)
    _Create = IsNew
    _Dirty = False
    _TiffTag = TiffTag
    If (TiffTag Is Nothing) Then Exit Sub

    ' Must run before ToExifTagName, because it sets the _IFDType that the name lookup uses.
    SetExifTags()
    ' From here on, the change handlers of the controls set below return at once.
    _ProgWork = True
    Me.txtExifEditValue.Text = ""
    Me.txtExifTag.Value = TiffTag.Tag
    TagName = ToExifTagName(TiffTag.Tag)
    If (Me.cmbExifTagNames.Items.Count > 0) Then
      ' FindStringExact returns -1 for an unknown name, which leaves no name selected.
      Me.cmbExifTagNames.SelectedIndex = Me.cmbExifTagNames.FindStringExact(TagName)
    End If
    ' A type name missing from the list, such as SUBIFD, leaves no type selected.
    Me.cmbValueType.SelectedItem = TiffTag.ValueType.ToString()

    Select Case TiffTag.ValueType
      Case TIFF_IFDType.UNDEFINED
        Me.cmbUndefValueType.Enabled = True
        Select Case TiffTag.Tag
          Case ExifTag.UserComment
            Try
              ' The first 8 bytes hold the character-set code; NUL padding is removed and the code
              ' upper-cased before it is compared.
              CharCode = System.Text.Encoding.ASCII.GetString(CType(TiffTag.Value, Byte()), 0, 8).TrimEnd(Chr(0)).ToUpper()
            Catch ex As InvalidCastException
              ' A value stored as a single Byte is read as one character; a Nothing value gives an
              ' empty code and is shown as bytes.
              CharCode = CStr(Chr(DirectCast(TiffTag.Value, Byte))).TrimEnd(Chr(0)).ToUpper()
            Catch ex As ArgumentNullException
              CharCode = ""
            End Try
            Select Case CharCode
              Case "ASCII"
                Me.cmbUndefValueType.SelectedIndex = 0
                ' The text follows the 8-byte header and is passed as one string, so SetValues
                ' splits it into entries at NULs.
                Me.SetValues(System.Text.Encoding.Default.GetString(CType(TiffTag.Value, Byte()), 8, CInt(TiffTag.Length() - 8UL)).TrimEnd(Chr(0)))
                _BinTypeValue = BinaryType.ASCII

              Case "UNICODE"
                Me.cmbUndefValueType.SelectedIndex = 1
                Select Case TiffTag.Root.ByteOrder
                  Case cByteOrder.Intel ' "II"
                    Me.SetValues(System.Text.Encoding.Unicode.GetString(CType(TiffTag.Value, Byte()), 8, CInt(TiffTag.Length() - 8UL)).TrimEnd(Chr(0)))
                  Case cByteOrder.Motorola ' "MM"
                    Me.SetValues(System.Text.Encoding.BigEndianUnicode.GetString(CType(TiffTag.Value, Byte()), 8, CInt(TiffTag.Length() - 8UL)).TrimEnd(Chr(0)))
                End Select
                _BinTypeValue = BinaryType.UNICODE

              Case Else
                Me.cmbUndefValueType.SelectedIndex = 2
                ' An unrecognized code lists the raw bytes, header included.
                SetValues(TiffTag.Value)
                _BinTypeValue = BinaryType.BYTE
            End Select

          Case ExifTag.MakerNote
            Me.cmbUndefValueType.Enabled = False
            Me.cmbUndefValueType.SelectedIndex = -1
            SetValues(TiffTag.Value)

          Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPKeywords, ExifTag.XPSubject, ExifTag.XPTitle
            Me.cmbUndefValueType.Enabled = False
            Me.cmbUndefValueType.SelectedIndex = 1
            ' XP tags are decoded as little-endian UTF-16 whatever the file's byte order.
            Me.SetValues(System.Text.Encoding.Unicode.GetString(CType(TiffTag.Value, Byte())).TrimEnd(Chr(0)))

          Case Else
            Me.cmbUndefValueType.Enabled = True
            Me.cmbUndefValueType.SelectedIndex = 2
            _BinTypeValue = BinaryType.BYTE
            SetValues(TiffTag.Value)
        End Select

      Case Else
        Me.cmbUndefValueType.Enabled = False
        Me.cmbUndefValueType.SelectedIndex = -1
        SetValues(TiffTag.Value)
    End Select

    ' The shown type becomes the source type for the next type change, or Nothing when no type is
    ' selected.
    _TypeValue = CStr(Me.cmbValueType.SelectedItem)
    _ProgWork = False
  End Sub
#End Region


#Region "Event-Procedures"
  ' Wenn ein Tagswert geändert wird, dann werden die anderen Eingabebereiche angepasst.
  Private Sub cmbExifTagNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles cmbExifTagNames.SelectedIndexChanged
    ' Ignores selections made by code, for example by SetTiffTag or txtExifTag_TextChanged.
    If (_ProgWork) Then Exit Sub

    Dim TagGroup As String
    With CType(sender, ComboBox)
      If (.SelectedIndex > -1) Then
        Try
          _ProgWork = True
          ' Sets the number for the chosen name and then selects the default value type of that
          ' tag for its directory. The value list is not converted, because _ProgWork also
          ' silences cmbValueType's handler.
          Me.txtExifTag.Value = ToExifTag(CStr(.SelectedItem))
          TagGroup = CType(_TiffTag.Parent, IFD).Name
          If Not (String.IsNullOrEmpty(TagGroup)) Then
            Select Case TagGroup.Substring(0, 3).ToLower()
              Case "ifd", "sub", "pri", "mak"
                Me.cmbValueType.SelectedItem = IFDTag.TiffValueType(CType(System.Convert.ToUInt16(txtExifTag.Value), ExifTag)).ToString()
              Case "gps"
                Me.cmbValueType.SelectedItem = IFDTag.GPSValueType(CType(System.Convert.ToUInt16(txtExifTag.Value), GPSTag)).ToString()
            End Select
          End If
          ' UserComment selects the ASCII sub-type, XP tags are fixed to UNICODE, and any other
          ' UNDEFINED tag keeps its current sub-type.
          If (cmbValueType.SelectedIndex > -1) Then
            If (CStr(Me.cmbValueType.SelectedItem) = TIFF_IFDType.UNDEFINED.ToString()) Then
              Select Case CType(System.Convert.ToUInt16(txtExifTag.Value), ExifTag)
                Case ExifTag.UserComment
                  Me.cmbUndefValueType.Enabled = True
                  Me.cmbUndefValueType.SelectedIndex = 0

                Case ExifTag.XPAuthor, ExifTag.XPComment, ExifTag.XPKeywords, ExifTag.XPSubject, ExifTag.XPTitle
                  Me.cmbUndefValueType.SelectedIndex = 1
                  Me.cmbUndefValueType.Enabled = False

                Case Else
                  Me.cmbUndefValueType.Enabled = True
              End Select
            Else
              Me.cmbUndefValueType.Enabled = False
            End If
          End If
        Finally
          _ProgWork = False
        End Try

      End If
    End With
  End Sub

  ' Wenn ein Tag angegeben wird, dann werden die anderen Eingabebereiche angepasst.
  ' Zum Schluß wird die Änderung als geändert angezeigt und die Arbeitsknöpfe aktiviert.
  Private Sub txtExifTag_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
  Handles __txtExifTag.TextChanged
    ' Typing a number selects its name. That selection runs the name-list handler, which sets the
    ' number again and also selects that tag's default value type.
    If _ProgWork Then Exit Sub

    With CType(sender, System.Windows.Forms.TextBox)
      If Not (String.IsNullOrEmpty(.Text)) Then
        ' Non-numeric text is ignored and does not mark the editor dirty.
        If Not (IsNumeric(.Text)) Then Exit Sub
        Dim Tagname As String = ToExifTagName(System.Convert.ToUInt16(txtExifTag.Value))
        ' An unknown number clears the name selection; the name-list handler ignores index -1.
        Me.cmbExifTagNames.SelectedIndex = Me.cmbExifTagNames.FindStringExact(Tagname)
        ' Only user typing reaches this point, because SetTiffTag raises _ProgWork before it
        ' writes the number.
        OnDataChanged()
        EnableWorkButtons(True)
      End If
    End With
  End Sub

#Region "UndefValueType-Kontrolle verarbeiten"
  ' Wenn eine Steuertaste gedrückt wurde, dann wird ein Kennzeichen gesetzt
  Private Sub cmbUndefValueType_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
  Handles cmbUndefValueType.KeyDown
    ' Records whether Ctrl is held while this combo box has focus; cmbValueType's handler reads
    ' the flag.
    _ModifyStrg = e.Control
  End Sub

  ' Wenn die Steuertaste losgelassen wurde, dann wird das Kennzeichen zurückgesetzt
  Private Sub cmbUndefValueType_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
  Handles cmbUndefValueType.KeyUp
    _ModifyStrg = e.Control
  End Sub

  Private Sub cmbUndefValueType_Leave(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmbUndefValueType.Leave
    ' Leaving the combo box resets the flag, so a Ctrl held elsewhere is not taken into account.
    _ModifyStrg = False
  End Sub
#End Region

  ' Zum Schluß wird die Änderung als geändert angezeigt und die Arbeitsknöpfe aktiviert.
  Private Sub cmbValueType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmbValueType.SelectedIndexChanged
    ' No selection means there is no target type, so nothing is converted.
    If (_ProgWork) Then Exit Sub
    If (Me.cmbValueType.SelectedIndex = -1) Then Exit Sub

    Dim Data As Binary
    Try
      _ProgWork = True
      ' With Ctrl held and both the old and the current sub-type ASCII or UNICODE, only the new
      ' sub-type is recorded and the list text is kept as it is.
      If (_ModifyStrg AndAlso (_BinTypeValue = BinaryType.ASCII OrElse _BinTypeValue = BinaryType.UNICODE) AndAlso
          (Me.cmbUndefValueType.SelectedIndex = 0 OrElse Me.cmbUndefValueType.SelectedIndex = 1)) Then
        _BinTypeValue = CType(Me.cmbUndefValueType.SelectedIndex, BinaryType)
        OnDataChanged()
        ' _ProgWork is dropped before EnableWorkButtons, which does nothing while it is set.
        _ProgWork = False
        EnableWorkButtons(True)
        Exit Sub
      End If

      ' The list is encoded with the old type into a fresh buffer and decoded with the new one.
      ' For example, two SHORT entries make 4 bytes, which BYTE shows as four entries.
      Data = New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
      ' On success, the new type and sub-type become the baseline for the next change.
      If (GetBinary(Data, _TypeValue, _BinTypeValue) AndAlso SetValues(Data, CStr(Me.cmbValueType.SelectedItem))) Then
        OnDataChanged()
        _TypeValue = CStr(Me.cmbValueType.SelectedItem)
        _BinTypeValue = CType(Me.cmbUndefValueType.SelectedIndex, BinaryType)
        _ProgWork = False
        EnableWorkButtons(True)
        Exit Sub
      End If

      RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageTypeProblemNoAction),
                                         "",
                                         RenraRia.MessageBox.eIcon.Information,
                                         RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
      ' After a failed conversion, the previous type and sub-type are selected again while
      ' _ProgWork is still set, so this handler does not run again. A sub-type of Undefined clears
      ' the undef selection.
      Me.cmbValueType.SelectedItem = _TypeValue
      Me.cmbUndefValueType.SelectedIndex = _BinTypeValue
      Data = Nothing
    Finally
      _ProgWork = False
    End Try
  End Sub

  Private Sub lstValues_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
  Handles lstValues.SelectedIndexChanged
    If (_ProgWork) Then Exit Sub

    With CType(sender, ListBox)
      Try
        ' Setting the edit box text below would otherwise fire its TextChanged, write the entry
        ' back and mark the editor dirty.
        _ProgWork = True ' EndUpdate löst das SelectedIndexChanged aus.
        If (.SelectedIndex > -1) Then
          ' Copies the selected entry into the edit box for editing.
          Me.txtExifEditValue.Text = CStr(.Items.Item(.SelectedIndex))
        End If
      Finally
        _ProgWork = False
      End Try
    End With
  End Sub

  Private Sub txtExifEditValue_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExifEditValue.KeyPress
    Dim t As TIFF_IFDType
    Try
      ' With no type selected, or an unknown name, t keeps its default value.
      t = CType([Enum].Parse(GetType(TIFF_IFDType), CStr(cmbValueType.SelectedItem)), TIFF_IFDType)
    Catch
    End Try
    Select Case t
      ' For the integer types, only the digits 0 to 9 and Backspace are accepted; other keys are
      ' swallowed by setting Handled.
      Case TIFF_IFDType.BYTE, TIFF_IFDType.SHORT, TIFF_IFDType.LONG, TIFF_IFDType.SBYTE, TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG
        Dim KeyEntry As Char = CType(e.KeyChar, Char)
        Select Case KeyEntry
          Case ChrW(48) To ChrW(57) 'zeichencode
          Case ChrW(8)
          Case Else
            e.Handled = True
        End Select

      ' Rational entries also accept "/".
      Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL
        Dim KeyEntry As Char = CType(e.KeyChar, Char)
        Select Case KeyEntry
          Case ChrW(48) To ChrW(57) 'zeichencode
          Case ChrW(47)
          Case ChrW(8)
          Case Else
            e.Handled = True
        End Select

      ' ASCIIZ has an empty branch, so any key is accepted; UTF8 and other types reach no branch
      ' and are not filtered either.
      Case TIFF_IFDType.ASCIIZ
      Case TIFF_IFDType.UNDEFINED
        ' For UNDEFINED, only the BYTE sub-type restricts keys to digits and Backspace.
        Dim lb As BinaryType = CType(Me.cmbUndefValueType.SelectedIndex, BinaryType)
        Select Case lb
          Case BinaryType.BYTE
            Dim KeyEntry As Char = CType(e.KeyChar, Char)
            Select Case KeyEntry
              Case ChrW(48) To ChrW(57) 'zeichencode
              Case ChrW(8)
              Case Else
                e.Handled = True
            End Select
        End Select
        Exit Sub
    End Select
  End Sub

  Private Sub txtExifEditValue_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
  Handles txtExifEditValue.TextChanged
    If _ProgWork Then Exit Sub

    With lstValues
      ' Typing changes the selected entry at once; with nothing selected, typing changes nothing
      ' and only the Add button uses the text.
      If (.SelectedIndex > -1) Then
        Try
          _ProgWork = True
          ' Replacing the item can fire the list's SelectedIndexChanged, which _ProgWork silences
          ' so the edit box text is not reset.
          .Items.Item(.SelectedIndex) = txtExifEditValue.Text
        Finally
          _ProgWork = False
        End Try
        OnDataChanged()
        EnableWorkButtons(True)
      End If
    End With
  End Sub

  ' Selektierter Wert wird aus der Liste gelöscht
  ' Zum Schluß wird die Änderung als geändert angezeigt und die Arbeitsknöpfe aktiviert.
  Private Sub cmdExifValueDelete_Click(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmdExifValueDelete.Click
    Dim i As Integer = Me.lstValues.SelectedIndex
    If (i > -1) Then
      With Me.lstValues.Items
        .RemoveAt(i)
        ' The next entry moves into the freed place and is selected, or the last one when the
        ' removed entry was last. For example, removing index 2 of three entries selects index 1,
        ' and emptying the list gives -1.
        If (.Count > i) Then
          Me.lstValues.SelectedIndex = i
        Else
          Me.lstValues.SelectedIndex = .Count - 1
        End If
        OnDataChanged()
        EnableWorkButtons(True)
      End With
    End If
  End Sub

  ' Übernehme den Wert in die Liste
  ' Zum Schluß wird die Änderung als geändert angezeigt und die Arbeitsknöpfe aktiviert.
  Private Sub cmdExifValueAdd_Click(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmdExifValueAdd.Click
    ' The edit box text is appended at the end of the list, even when it is empty; the current
    ' selection is kept.
    Me.lstValues.Items.Add(CStr(Me.txtExifEditValue.Text))
    OnDataChanged()
    EnableWorkButtons(True)
  End Sub
#End Region


#Region "Actions"
  ''' <summary>
  ''' Tells Action handlers which work button ended the edit.
  ''' </summary>
  Public Class ActionEventArgs
    Inherits System.EventArgs

    Enum eAction
      CANCEL
      APPLY
      OK
    End Enum

    Sub New(ByVal action As eAction)
      _Action = action
    End Sub

    Protected _Action As eAction
    Public ReadOnly Property Action() As eAction
      Get
        Return Me._Action
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Raised after the button's work is done: Cancel after a new tag was removed, OK after Accept
  ''' has run.
  ''' </summary>
  Public Event Action As EventHandler(Of ActionEventArgs)

  Private Sub cmdExifWorkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmdExifWorkCancel.Click
    ' A tag created for this edit is removed from its IFD by number, so cancelling leaves no empty
    ' new tag behind.
    If _Create Then
      DirectCast(_TiffTag.Parent, IFD).TagDelete(_TiffTag.Tag)
    End If
    RaiseEvent Action(Me, New ActionEventArgs(ActionEventArgs.eAction.CANCEL))

    ' After Cancel the editor holds no tag until SetTiffTag is called again; the controls keep
    ' their contents.
    _TiffTag = Nothing
    _Dirty = False
  End Sub

  Private Sub cmdExifWorkOk_Click(ByVal sender As Object, ByVal e As EventArgs) _
  Handles cmdExifWorkOk.Click
    ' OK is raised even when Accept left early, for example for MakerNotes or IFD values or a
    ' refused duplicate.
    cmdExifWorkAccept_Click(sender, e)
    RaiseEvent Action(Me, New ActionEventArgs(ActionEventArgs.eAction.OK))
  End Sub

  ''' <summary>
  ''' Puts a new tag where its number belongs (it gets its number after it was added to the IFD): the tag is
  ''' taken out by its place and added again; TagAdd keeps the tags sorted and lets it replace a tag under the same number.
  ''' </summary>
  Private Shared Sub SortTag(ByVal ParentIFD As IFD, ByVal NewTag As IFDTag)
    Dim Index As Integer = Array.IndexOf(CType(ParentIFD.Tags(VariantType.Object), IFDTag()), NewTag)
    ' A tag that is not in the list, including a Nothing tag, leaves the IFD unchanged.
    If (Index < 0) Then Exit Sub
    ParentIFD.TagDelete(Index)
    ParentIFD.TagAdd(NewTag)
  End Sub

  Private Sub cmdExifWorkAccept_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles cmdExifWorkAccept.Click
    If _TiffTag IsNot Nothing Then
      Dim IsNewTag As Boolean
      With _TiffTag
        ' MakerNotes and sub-IFD values are not written back, and the dirty state is kept.
        If (TypeOf .Value Is MakerNotes) Then
          Exit Sub

        ElseIf (TypeOf .Value Is IFD) Then
          Exit Sub
        End If

        IsNewTag = False
        ' Only a new tag is checked against numbers already used in its IFD.
        If (_Create) Then
          ' Neuer Tag
          IsNewTag = True
          With DirectCast(.Parent, IFD)
            If .TagExists(System.Convert.ToUInt16(txtExifTag.Value)) Then
              Dim TagExistsInOtherTagGroup As Boolean = False
              Dim TagGroup As String
              Dim TagName As String
              Try
                TagGroup = .Name.Substring(0, 3).ToLower()
                Select Case TagGroup
                  Case "ifd", "sub"
                    TagName = CStr(txtExifTag.Value) & ")" & CType(System.Convert.ToUInt16(txtExifTag.Value), ExifTag).ToString() & "("
                  Case "gps"
                    TagName = CStr(txtExifTag.Value) & ")" & CType(System.Convert.ToUInt16(txtExifTag.Value), GPSTag).ToString() & "("
                  Case Else
                    TagName = CStr(txtExifTag.Value) : TagExistsInOtherTagGroup = True
                End Select
              Catch
                TagName = CStr(txtExifTag.Value)
              End Try
              ' In "ifd", "sub" and "gps" directories, a duplicate number stops the accept with a
              ' message. In other directories, and when the name cannot be read, the user may
              ' choose to override.
              If (TagExistsInOtherTagGroup = False) Then
                RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageEntryExists), TagName) & Environment.NewLine &
                                                   _Resources(ResourceIndex.MessageAbortProcess),
                                                   "",
                                                   RenraRia.MessageBox.eIcon.Exclamation,
                                                   RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                Exit Sub
              Else
                Select Case RenraRia.MessageBox.Message.Show(String.Format(_Resources(ResourceIndex.MessageEntryExists), TagName) & Environment.NewLine &
                                                               _Resources(ResourceIndex.MessageOverride),
                                                               "",
                                                               RenraRia.MessageBox.eIcon.Question,
                                                               RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "")
                  Case RenraRia.MessageBox.eButton.No
                    Exit Sub
                End Select
              End If
            End If
          End With
        End If  ' Neuer Tag

        ' Number, type and value are written in this order; GetValues reads the number box and the
        ' selected type. An unselected or unknown type name makes Enum.Parse throw here.
        .Tag = System.Convert.ToUInt16(txtExifTag.Value)
        .ValueType = CUShort([Enum].Parse(GetType(TIFF_IFDType), CStr(cmbValueType.SelectedItem)))
        Dim val As Object = Nothing
        ' val starts as Nothing, so tags whose value GetValues leaves alone, such as MakerNote,
        ' IPTC or a UserComment with the BYTE sub-type, are given Nothing.
        GetValues(val)
        .Value = val
        ' A value of length zero offers to delete the tag, named by its GPS or TIFF name according
        ' to the parent IFD's name.
        If (.Length() = 0) Then
          Dim ParentIFD As IFD = TryCast(.Parent, IFD)
          Dim StrgName As String
          If (ParentIFD IsNot Nothing) Then
            Select Case ParentIFD.Name.ToLower()
              Case "gps"
                StrgName = .GPSName()
              Case Else
                StrgName = .TiffName()
            End Select
          Else
            StrgName = .TiffName()
          End If
          Select Case RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageNoValues) & Environment.NewLine &
                                                         String.Format(_Resources(ResourceIndex.MessageEntryDelete), StrgName),
                                                         "",
                                                         RenraRia.MessageBox.eIcon.Question,
                                                         RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "")
            ' With deletes the object that was captured when the block began, so the later .Parent
            ' still refers to the deleted tag's IFD even though _TiffTag is now Nothing.
            Case RenraRia.MessageBox.eButton.Yes
              DirectCast(_TiffTag.Parent, IFD).TagDelete(_TiffTag.Tag)
              _TiffTag = Nothing
          End Select
        End If

        ' A new tag is placed at its number's position; after a deletion _TiffTag is Nothing and
        ' SortTag changes nothing.
        If (IsNewTag) Then
          ' Neuer Tag
          SortTag(DirectCast(.Parent, IFD), _TiffTag)
        End If
      End With
      ' _Dirty is still True here, so OnDataChanged raises only DataChanging, not DataChanged.
      If (_Dirty) Then OnDataChanged()
      ' The tree node is coloured red to show that it has been changed.
      If (_TreeNode IsNot Nothing) Then _TreeNode.ForeColor = Color.Red
    End If

    ' The editor counts as clean again and Accept stays disabled until the next user edit enables
    ' the buttons.
    _Dirty = False
    Me.cmdExifWorkAccept.Enabled = False
  End Sub
#End Region

End Class
