' Supplies the batch module's localized strings as one shared array indexed by ResourceIndex. On
' first use ResourcesGet builds that array from the language resource's INI section for the
' application culture together with a built-in table, or from the built-in table alone when no
' section exists. The ILocalizationResource members read, replace or switch the table. Each of
' them updates the shared _Resources and _CurrentCultureName, which ResourceString reads.
Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Localization
Imports RenraRia.Picture

Namespace Batch
Public Class ResourceHelper : Implements ILocalizationResource

 Private Shared WithEvents _LocalizationBase As LanguageResourceBase

 Private Shared _CurrentCultureName As String
 ''' <summary>
 ''' Declared before _Resources because shared initializers run in declaration order, and
 ''' ResourcesGet reads this value while it builds the first table.
 ''' </summary>
 Private Shared ReadOnly _ResourceClassName As String = "ResourceClass"

 
 ''' <summary>
 ''' Values run from 0 to 27 without gaps, so each integer is an array index and GetNames lists the
 ''' names in index order; every built-in table must follow this order and length.
 ''' </summary>
 Public Enum ResourceIndex
Search = 0
ReplaceWith = 1
toExport = 2
toImport = 3
toDelete = 4
NoAction = 5
BatchImportXMPFragmentTitle = 6
BatchImportXMPFragmentError = 7
FileNotExists = 8
ErrorTolerance = 9
GPSTolerance = 10
TimeTolerance = 11
[Error] = 12
MsgFolderContainsInvalidChars = 13
TitleInvalidChars = 14
HelpGuiltyFolderName = 15
AskForFolderCreate = 16
InvalidValue = 17
ValueIsEmpty = 18
ProtocolFileTitle = 19
SectionNameTitle = 20
ImageList = 21
TextList = 22
ImportSeparatedFileTitle = 23
ImportdBASEFileTitle = 24
DBaseFileAnyFilter = 25
ProtocolFileName = 26
BatchProtocolCaption = 27
 End Enum
 
 ''' <summary>
 ''' There is no bounds check, so the shared array must hold an entry for every ResourceIndex value.
 ''' </summary>
 Public Shared Function ResourceString(ByVal id As ResourceIndex) As String
  Return _Resources(CInt(id))
 End Function

 ''' <summary>
 ''' Picks a built-in table by the first two characters of the culture name, so all regions of a
 ''' language share one table, and returns the chosen key through sLoadedCultureName.
 ''' </summary>
 Public Shared Function GetLocalResources(ByVal sCultureName As String, ByRef sLoadedCultureName As String) As String()

  Select Case Left(sCultureName, 2)

   Case "fŤ"
    sLoadedCultureName = "fŤ"
    Return New String() {
"VűɠͪѤ", _
"Ersetzen mit", _
"Exportiere", _
"Importiere", _
"Lösche", _
"GŮɣͧѭԧهݮࡰ४੭୯", _
"Information über XMP-Fragment", _
"Die Datei enthält kein gültiges XMP-Fragment", _
"Die Datei enthält kein gültiges XMP-Fragment", _
"Eine GPS-Toleranz wird bei der geografischen Breitengrad und die Höhe nur definiert. Leider kann kein gültiger Wert ermittelt werden.", _
"Eine GPS-Toleranz wird bei der geografischen Länge und GPS-Richtung definiert. Leider kann kein gültiger Wert ermittelt werden.", _
"Eine Zeit-Toleranz-Wert wird nur für den Ort topologie definiert. Leider kann kein gültiger Wert ermittelt werden.", _
"Fehler", _
"Der Ordner darf keines der Zeichen folgendes enthalten:" & ControlChars.NewLine & "  :*?<>|""/\" & ControlChars.NewLine & ControlChars.NewLine & "Überschreiben?", _
"Der Pfad enthält Zeichen, die nicht unterstützt werden", _
"Der Name des Zielordner. Mehrere Zieleinträge werden unterstützt und durch Semikolons getrennt.", _
"Soll der Ordner erstellt werden?", _
"enthält einen nicht akzeptablen Inhalt.", _
"Wert einer Exif-Eigenschaft muss ausgewählt werden oder neu hinzugefügt werden.", _
"Exportieren Protokolldatei benannt.xml", _
"Exif", _
"Bildliste:", _
"Textliste:", _
"CSV-Datei importieren", _
"dBASE-Datei importieren", _
"*.dbf", _
"Protokoll.ini", _
"Batch-Protokoll" _
}

  Case Else
   sLoadedCultureName = ""
   Return New String() {
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"@Ŷɱͭѳ", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"", _
"CŤɩ͠ѣԥوݪࡱॵ", _
"", _
"Import CSV file", _
"Import dBASE file", _
"*.dbf", _
"Protocol.ini", _
"Batch protocol" _
}
  End Select
 End Function

 Private Shared _Resources() As String = ResourcesGet()

 Private Shared Function ResourcesGet() As String()

  _LocalizationBase = LocalizationBase.LanguageResource

  Dim sCulture As String = My.Application.Culture.Name
  ' Both Do While loops run at most once: the inner one returns and the outer one exits, so
  ' together they act as nested If blocks.
  Do While _LocalizationBase IsNot Nothing
   Dim ClassSection As INI.Section = _LocalizationBase.LoadResourceDataSection(sCulture, _ResourceClassName)
   Do While ClassSection IsNot Nothing
    _CurrentCultureName = sCulture
    Return LanguageResourceBase.LoadLocalizationFromSection(ClassSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(sCulture, Nothing))
   Loop
   Exit Do
  Loop

  ' Passing _CurrentCultureName ByRef stores the key of the built-in table that was actually
  ' chosen.
  Return GetLocalResources(sCulture, _CurrentCultureName)
 End Function

 Public Shared Function ResourceNames() As String()
  Return [Enum].GetNames(GetType(ResourceIndex))
 End Function

 Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
  Return _ResourceClassName
 End Function

 Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
  Return New String() {"fŤ", ""}
 End Function

 Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
  If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName

  ' Reached only while no table has stored a name; it falls back on the application culture's
  ' prefix, as GetLocalResources does.
  If My.Application.Culture.Name.StartsWith("fŤ") Then Return "fŤ"
  Return ""
 End Function

 ''' <summary>
 ''' Ignores sCultureName and returns the live table; the clone keeps the caller's edits to Values
 ''' out of _Resources.
 ''' </summary>
 Private Function GetCultureData(ByVal sCultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData

  Names = [Enum].GetNames(GetType(ResourceIndex))
  If _Resources Is Nothing Then
   Values = GetLocalResources(GetCurrentCultureName(), Nothing)
  Else
   Values = CType(_Resources.Clone(), String())
  End If

  Return True
 End Function
 ''' <summary>
 ''' Starts from the built-in table for sCultureName, so entries that are not named keep their
 ''' built-in text. It then overwrites each index whose name parses as a ResourceIndex and skips
 ''' other names. Values must be at least as long as Names.
 ''' </summary>
 Private Function SetCultureData(ByVal sCultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
  Dim NamesAll(), Names2() As String
  NamesAll = [Enum].GetNames(GetType(ResourceIndex))
  Names2 = GetLocalResources(sCultureName, Nothing)

  Dim i As Integer
  For i = 0 To Names.GetUpperBound(0)
   Dim ei As ResourceIndex
   If [Enum].TryParse(Names(i), ei) Then
    Names2(CInt(ei)) = Values(i)
   End If
  Next

  _CurrentCultureName = sCultureName
  _Resources = Names2
  Return True
 End Function

 Private Sub SetCurrentCultureName(ByVal val As String) Implements ILocalizationResource.SetCurrentCultureName

  ' Works like ResourcesGet, but pairs the section with the table for an empty culture name. If
  ' loading yields Nothing, the built-in table for val is used and its key is stored through the
  ' ByRef argument.
  Do While _LocalizationBase IsNot Nothing
   Dim ClassSection As INI.Section = _LocalizationBase.LoadResourceDataSection(val, GetResourceClassName())
   Do While ClassSection IsNot Nothing
    _Resources = LanguageResourceBase.LoadLocalizationFromSection(ClassSection, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
    If _Resources Is Nothing Then Exit Do
    _CurrentCultureName = val
    Return
   Loop
   Exit Do
  Loop
  _Resources = GetLocalResources(val, _CurrentCultureName)
 End Sub


End Class
End Namespace
