Namespace RenraRia.Picture.XMP

  ''' <summary>
  ''' Imports data from/exports data to an &lt;Address&gt; object to an IPTC node.
  ''' </summary>
  Public Class ConvertFromAddress : Inherits ConvertFromIPTC

    Private _Address As Data.Address.Contact

    ''' <summary>
    ''' Creates a new ConvertFromAddress instance.
    ''' </summary>
    ''' <param name="Address">The address data to import from or export to.</param>
    ''' <param name="Doc">A <see cref="Xml.XmlDocument">XmlDocument</see> to add the XMP node to.</param>
    Public Sub New(ByVal Address As Data.Address.Contact, ByVal Doc As Xml.XmlDocument)

      _XML = Doc
      _Address = Address

    End Sub

    ''' <summary>
    ''' Creates an XMP definition node to the XmpDocument.
    ''' </summary>
    Public Overrides Sub CreateDefinition()

      CreateDefinition(_Def_IPTC, _URI_IPTC)

    End Sub
    ''' <summary>
    ''' Tests whether an XMP definition node exists.
    ''' </summary>
    ''' <returns><c>true</c> if the XMP document exists; <c>false</c> otherwise.</returns>
    Public Overrides Function HasDefinition() As Boolean

      Return HasDefinition(_Def_IPTC)

    End Function
    ''' <summary>
    ''' Tests whether a CreatorContactInfo node exists.
    ''' </summary>
    ''' <returns><c>true</c> if the node exists; <c>false</c> otherwise.</returns>
    Public Function Exists() As Boolean

      Return (_XML.GetElementsByTagName(_Prefix_IPTC & "").Count > 0)

    End Function

    ''' <summary>
    ''' Imports the address data into the XMP document.
    ''' </summary>
    ''' <param name="OverWrite">Set to <c>true</c> to leave the document unchanged when contact info already exists.</param>
    ''' <param name="DeleteFirst"><i>Not used.</i></param>
    ''' <param name="Add">Set to <c>true</c> to remove the existing nodes before the new values are written.</param>
    ''' <remarks>
    ''' The address data is imported to the following XMP tags:
    ''' <list type="bullet">
    ''' <item><description><c>dc:creator</c> - the name fields are concatenated and imported here.</description></item>
    ''' <item><description><c>photoshop:AuthorsPosition</c> - the address' Job Role is imported here.</description></item>
    ''' <item><description><c>Iptc4xmpCore:CreatorContactInfo</c> - the address fields are imported here so that the Adobe applications can find the creator's contact information.</description></item>
    ''' </list>
    '''  </remarks>
    Public Overrides Sub Import(Optional ByVal OverWrite As Boolean = False, Optional ByVal DeleteFirst As Boolean = False, Optional ByVal Add As Boolean = True)

      If (Not _Address Is Nothing) Then

        If (OverWrite) Then
          Dim hasVal As Boolean = Exists()

          If (hasVal) Then Return 'Don't overwrite IPTC values
        End If

        If (Add) Then RemoveXMPNode(_Prefix_DC, "") 'Overwrite DC:Creator field

        WriteSeq(DCNode, _Prefix_DC, "", _URI_DC, (_Address.HonoricPrefix & "" & (_Address.FirstName & "" & _Address.LastName).Trim & "" & _Address.HonoricSuffix).Trim)
        'Photoshop:AuthorsPosition - Job Role
        If (String.IsNullOrEmpty(_Address.JobRole) = False) Then
          If (Add) Then RemoveXMPNode(_Prefix_PS, "") 'Overwrite field
          WriteAttribute(PSNode, _Prefix_PS, "", _URI_PS, _Address.JobRole)
        End If

        'Creator Contact Info
        If (Add) Then RemoveXMPNode(_Prefix_IPTC, "") 'Overwrite IPTC Exts

        With _Address.Work
          'IPTC Ext tags
          Dim orgData As New List(Of String)
          If (_Address.Organization.Length > 0) Then
            orgData.Add(_Address.Organization)
          End If
          If (.ExtendedAddress.Length > 0) Then
            orgData.Add(.ExtendedAddress)
          End If
          If (.PostOfficeBox.Length > 0) Then
            orgData.Add("" & .PostOfficeBox)
          End If
          If (.Street.Length > 0) Then
            orgData.Add(.Street)
          End If
          If (orgData.Count > 0) Then WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, String.Join("", orgData.ToArray))
          If (.City.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .City)
          End If
          If (.Region.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .Region)
          End If
          If (.PostalCode.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .PostalCode)
          End If
          If (.Country.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .Country)
          End If
          If (.Phone.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .Phone)
          End If
          If (.EMail.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .EMail)
          End If
          If (.URL.Length > 0) Then
            WriteAttribute(IPTCContactInfoNode, _Prefix_IPTC, "", _URI_IPTC, .URL)
          End If

        End With
      End If

    End Sub
    ''' <summary>
    ''' Exports the data in the XMP document to a new <see cref="Data.Address.Contact">Contact</see> object.
    ''' </summary>
    ''' <param name="Data">An existing <see cref="Data.Address.Contact">Contact</see> object to extend.</param>
    ''' <returns>Returns a <see cref="Data.Address.Contact">Contact</see> object to extend.</returns>
    ''' <remarks>
    ''' The address data is exported from the following XMP tags:
    ''' <list type="bullet">
    ''' <item><description><c>Iptc4xmpCore:CreatorContactInfo</c></description></item>
    ''' <item><description><c>dc:creator</c></description></item>
    ''' <item><description><c>photoshop:AuthorsPosition</c></description></item>
    ''' </list>
    ''' </remarks>
    Public Function Export(Optional ByVal Data As Data.Address.Contact = Nothing) As Data.Address.Contact

      If (Data Is Nothing) Then Data = _Address

      Dim CInfo As Xml.XmlElement = CType(FindProperty(_Prefix_IPTC, ""), Xml.XmlElement)

      If (CInfo Is Nothing) Then Return Data

      With Data.Work

        Dim DataVal As String

        'Use attributes first
        'IPTC CIExtAdr - Extended Address (Street)
        Dim Att As Xml.XmlNode
        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          Att = CInfo.Attributes("", _URI_IPTC)
        Else
          Att = FindProperty(_Prefix_IPTC, "")
        End If
        If (Not Att Is Nothing) Then

          If (Att.NodeType = Xml.XmlNodeType.Attribute) Then
            DataVal = Att.Value
          Else
            DataVal = Att.InnerText
          End If
          Dim Arr() As String = DataVal.Split({"", ""}, StringSplitOptions.RemoveEmptyEntries)

          Select Case Arr.Length
            Case 1
              Dim POB As String = XMPIso88592(Arr(0))
              If (String.IsNullOrEmpty(POB)) Then
                .Street = Arr(0)
              Else
                .PostOfficeBox = POB
              End If
            Case 2
              Data.Organization = Arr(0)
              Dim POB As String = XMPIso88592(Arr(1))
              If (String.IsNullOrEmpty(POB)) Then
                .Street = Arr(1)
              Else
                .PostOfficeBox = POB
              End If
            Case Is >= 3
              Data.Organization = Arr(0)
              .ExtendedAddress = Arr(1)
              Dim POB As String = XMPIso88592(Arr(2))
              If (String.IsNullOrEmpty(POB)) Then
                .Street = Arr(2)
              Else
                .PostOfficeBox = POB
              End If
          End Select

        End If

        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .City = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .City = Att.InnerText
        End If

        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .Region = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .Region = Att.InnerText
        End If

        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .PostalCode = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .PostalCode = Att.InnerText
        End If

        'IPTC CICtryName - Country Name
        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .Country = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .Country = Att.InnerText
        End If
        'IPTC CITelWork - Phone
        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .Phone = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .Phone = Att.InnerText
        End If
        'IPTC CIEmailWork - Email
        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .EMail = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .EMail = Att.InnerText
        End If

        If (CInfo.HasAttribute("", _URI_IPTC)) Then
          .URL = CInfo.Attributes("", _URI_IPTC).Value
        Else
          Att = FindProperty(_Prefix_IPTC, "")
          If (Not Att Is Nothing) Then .URL = Att.InnerText
        End If

        Att = FindProperty(_Prefix_DC, "")
        If (Not Att Is Nothing) Then

          Dim NameVal As String = Att.InnerText
          Data.DisplayName = NameVal
          Dim Names() As String = NameVal.Split({""}, StringSplitOptions.RemoveEmptyEntries)

          If (Names.Length > 1) Then
            Data.FirstName = Names(0)
            Data.LastName = Names(1)
          Else
            'Use LastName only if it is all you have
            Data.LastName = NameVal
          End If

        End If

        Att = FindProperty(_Prefix_PS, "")

        If (Not Att Is Nothing) Then Data.JobRole = Att.InnerText

      End With

      Return Data

    End Function

    ''' <inheritdoc />
    Public Overrides Sub Delete(Optional ByVal ClearUnused As Boolean = False)

      'Check if we should remove ourselves too
      If (ClearUnused) Then
        RemoveXMPNode(_Prefix_DC, "")
        RemoveXMPNode(_Prefix_PS, "")
        RemoveXMPNode(_Prefix_IPTC, "")
      Else
        RemoveXMPNode(_Prefix_IPTC, "")
      End If

    End Sub

    ''' <summary>
    ''' Deletes the contact info node.
    ''' </summary>
    Public Overloads Sub Delete()

      'Creator Contact Info
      RemoveXMPNode(_Prefix_IPTC, "") 'Overwrite IPTC Exts

    End Sub

    Private Function XMPIso88592(ByVal Text As String) As String

      If (Text.ToLower.Contains("/") OrElse Text.ToLower.Contains(" ic:post office") OrElse Text.ToLower.Contains(" pob ")) Then 'Check for start of POB
        Return Replace(Replace(Replace(Replace(Text, "/", "", 1, -1, CompareMethod.Text).Replace(vbCrLf, ""), "P.O. Box", "", 1, -1, CompareMethod.Text), "", "", 1, -1, CompareMethod.Text), "", "", 1, -1, CompareMethod.Text).Trim 'Fix postcode-like PO Box
      End If

      'Lean on the safe side
      Return ""

    End Function

  End Class

End Namespace
