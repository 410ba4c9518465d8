' Holds one IPTC dataset as a record/tag byte pair plus a big-endian Binary value, with
' localization resources kept in shared fields. One constructor resolves a tag name through TagNr
' and the other takes the two tag bytes directly. Both leave Section, Tag and the value at their
' field defaults when fewer than two bytes are supplied. GetLocalResources chooses a string table
' by the first two characters of a culture name.
Imports RenraRia.Localization

<DebuggerDisplay("IPTCTag: {Name}")>
Partial Public Class IPTCTag
	Implements ILocalizationResource

	Public Section As IPTCRecord = IPTCRecord.Undefined
	Public Tag As Byte = 0
	Public ExtendedLength As UInt16 = 0
	Public Dirty As Boolean = False
	Protected mv_Value As Binary

	Private Shared WithEvents _LocalizationBase As LanguageResourceBase
	Private Shared _CurrentCultureName As String
	Private Shared ReadOnly _ResourceClassName As String = ""
	''' <summary>
	''' Filled by LoadResourceList when the shared fields of the class are first initialized.
	''' </summary>
	Private Shared _Resources As String() = LoadResourceList()

	Public Sub New()
		mv_Value = New Binary(Nothing, ByteOrder.BigEndian, "")
	End Sub

	Public Sub New(sTag As String, Value As Binary, Optional CharSet As BinaryCharSet = BinaryCharSet.UnKnown)
		Dim arr() As Byte = IPTCTag.TagNr(sTag)
		' An upper bound above zero means at least two bytes, which are read as record then tag.
		If arr.GetUpperBound(0) > 0 Then
			' Read two bytes into an IPTC record/tag couple.
			Section = CType(arr(0), IPTCRecord)
			Tag = arr(1)
			Value.ByteOrder = ByteOrder.BigEndian
			Select Case CharSet
				' A CharSet of zero leaves the value's own charset unchanged.
				Case Is <> 0
					Value.CharSet = CharSet
			End Select
			mv_Value = Value
		End If
		arr = Nothing
	End Sub

	Public Sub New(TagNumber As Byte(), Value As Object, Optional CharSet As BinaryCharSet = BinaryCharSet.Default, Optional bLength As Integer = -1)
		If TagNumber.Length > 1 Then
			Section = CType(TagNumber(0), IPTCRecord)
			Tag = TagNumber(1)
			' Created before Me.Value is assigned, so the Value property works on a Binary that
			' already carries this charset and length.
			mv_Value = New Binary(Nothing, ByteOrder.BigEndian, "", CharSet, bLength)
			Me.Value = Value
		End If
	End Sub

	''' <summary>
	''' ClassName is returned through ByRef alongside the string table.
	''' </summary>
	Public Shared Function GetLocalResources(CultureName As String, ByRef ClassName As String) As String()
		Select Case Left(CultureName, 2)
			Case ""
				GetLocalResources = New String() {
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", ""}
				ClassName = ""
			Case Else
				GetLocalResources = New String() {
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", "", "", "", "", "",
					"", "", "", "", "", ""}
				ClassName = ""
		End Select
	End Function

End Class
