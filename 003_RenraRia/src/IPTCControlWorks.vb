' Contract for an IPTC editing control. It loads and saves its settings in an INI section and
' tracks Dirty. It moves values to and from the IPTC data and the dialog, and reports changes and
' keys through registered DirtyAction and KeyAction callbacks.
Imports RenraRia.Data.Address
Imports System.Windows.Forms

Public Interface IPTCControlWorks
#Region "File-Operations"
  Sub Load(s As INI.Section)
  Sub Save(s As INI.Section)
  Property Dirty As Boolean
  Property Appendable As Boolean
#End Region

#Region "Editing-Methodes"
  Sub ClearData()
  Sub Clear()
  Sub ClearSelection()
  Property CheckState As CheckState
#End Region

#Region "Data-Transfer"
  Function GetValues(Optional Returns As Boolean = False) As String()
  Sub SetReplaceReferenz(Replace As AutoComplete, Sect As INI.Section, ControlLName As String)
  Sub SetExifVarReferenz(ExifVars As AutoComplete)
  Sub SetIPTCTagNr(Tag As IPTCRecord, TagNr As Byte)
  Sub SetExifTagNr(page As ListWorks_ExifPages, TagNr As RenraRia.Picture.ExifTag)
  ''' <summary>
  ''' This overload picks the tag by name instead of by record and number.
  ''' </summary>
  Sub SetIPTCTagNr(Name As String)
  Sub AddIPTCTag(newTag As IPTCTag)
  Sub LoadFromIPTC(Optional InitData As Boolean = True)
  Sub ReadFromDialog()
  Sub SetValues(Values As String(), Optional DoEvents As Boolean = False)
  Sub SaveToIPTC()
#End Region

#Region "Events"
  Sub AddDirtyEventSub(Proc As DirtyAction)
  Sub AddKeysEventSub(Proc As KeyAction)
  Sub BeginUpdate()
  Sub EndUpdate()
#End Region
End Interface
