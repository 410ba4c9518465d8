Partial Public Class IPTCTag
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Maps a field name to a two-byte array {record, tag}. Create casts element 0 to IPTCRecord,
    ''' uses element 1 as Tag, and needs both elements. Matching compares the lowercased name with
    ''' each literal exactly, and several names can map to the same pair.
    ''' </summary>
    Public Shared Function TagNr(Name As String) As Byte()
        ' The empty array is the not-found result. Its GetUpperBound(0) is -1, which fails
        ' Create's "> 0" test, so Create then leaves Section, Tag and Value unchanged.
        Dim result() As Byte = {}
        ' Null or empty input returns at once. Without this check, ToLower would be called on
        ' Nothing and throw.
        If String.IsNullOrEmpty(Name) Then Return result
        ' Input is lowercased before matching, so "CCity" and "ccity" both give {2, 90}. Cases are
        ' ordered by the first byte and then by the second, which keeps each record's entries
        ' together; keep that order when inserting a new name.
        Select Case Name.ToLower
            Case "ariffversion"
                ' From here to "dtdatasetversion", every entry has first byte 1, with tags rising
                ' from 0 to 122.
                Return {1, 0}
            Case "rectype"
                Return {1, 5}
            Case "ffversion"
                Return {1, 20}
            Case "iiptcversion"
                Return {1, 22}
            Case "filepackage"
                Return {1, 30}
            Case "filepackagename"
                Return {1, 40}
            Case "fffileformat"
                Return {1, 50}
            Case "fffileformatversion"
                Return {1, 60}
            Case "fffromgregoire"
                Return {1, 70}
            Case "enveloperecordversion"
                Return {1, 80}
            Case "aarecordversion"
                Return {1, 90}
            Case "irecordversion"
                Return {1, 100}
            Case "ddatasetversion"
                Return {1, 120}
            Case "dtdatasetversion"
                Return {1, 122}
            Case "ffrecordversion"
                ' From here to "cconcept", the first byte is 2. For example, "Ppriority"
                ' lowercases to "ppriority" and returns {2, 8}, so Create sets Tag to 8.
                Return {2, 0}
            Case "ooobjecttype"
                Return {2, 3}
            Case "ooobjectattribute"
                Return {2, 4}
            Case "oobject"
                Return {2, 5}
            Case "eeditstatus"
                Return {2, 7}
            Case "ppriority"
                Return {2, 8}
            Case "oobjectcycle"
                Return {2, 10}
            Case "ssubject"
                Return {2, 12}
            Case "ccategory"
                Return {2, 15}
            Case "ssupplementalcategories"
                Return {2, 20}
            Case "ffixturetype"
                Return {2, 22}
            Case ""
                Return {2, 25}
            Case "ccontentlocationcode"
                Return {2, 26}
            Case "ccontentlocationname"
                Return {2, 27}
            Case "rreleasedate"
                Return {2, 30}
            Case "rreleasetime"
                Return {2, 35}
            Case "ooriginalprodid"
                Return {2, 37}
            Case "expirationdate"
                Return {2, 38}
            Case "exptime"
                Return {2, 40}
            Case "agency"
                Return {2, 42}
            Case "uussgooff"
                Return {2, 45}
            Case "parent"
                Return {2, 47}
            Case "iintelsincludeholder"
                Return {2, 50}
            Case ""
                Return {2, 55}
            Case ""
                Return {2, 60}
            Case ""
                Return {2, 62}
            Case ""
                Return {2, 63}
            Case ""
                Return {2, 65}
            Case ""
                Return {2, 70}
            Case ""
                Return {2, 75}
            ' Both names return the same pair, so Create treats them alike and they give the same
            ' Section and Tag.
            Case "ccreator", "aauthor"
                Return {2, 80}
            Case "aauthorsposition", "bbylinetitle"
                Return {2, 85}
            Case "ccity"
                Return {2, 90}
            Case "ppplllocation", ""
                Return {2, 92}
            Case "sstate"
                Return {2, 95}
            Case "cc"
                Return {2, 100}
            Case "ccodd"
                Return {2, 101}
            Case "ddduposittitle", ""
                Return {2, 103}
            Case "htthhtthtthmillel"
                Return {2, 105}
            ' Both spellings map to {2, 110}. An extra accepted name can be added as another label
            ' on an existing Case instead of a new Case.
            Case "cccredit", "oorredit"
                Return {2, 110}
            Case "sssource"
                Return {2, 115}
            Case "ccopyrightnotice"
                Return {2, 116}
            Case ""
                Return {2, 118}
            Case "ddescription"
                Return {2, 120}
            Case "wwriterseditor"
                Return {2, 122}
            Case "ccaptionabstract"
                Return {2, 125}
            Case "iimagetype"
                Return {2, 130}
            Case "iimageorientation"
                Return {2, 131}
            Case "landingpageURL"
                Return {2, 135}
            Case "llanguageidentifier"
                Return {2, 150}
            Case "aaudiotype"
                Return {2, 151}
            Case "aaudiosamplingrate"
                Return {2, 152}
            Case "aaudiosamplingresolution"
                Return {2, 153}
            Case "aaudioduration"
                Return {2, 154}
            Case "oobjectprejob"
                Return {2, 200}
            Case "tteditrequest"
                Return {2, 201}
            Case "cconcept"
                Return {2, 202}
            ' From here to "eissue", the entries have first byte 3.
            Case "rrosonresult"
                Return {3, 0}
            Case "sssubject"
                Return {3, 10}
            Case "ggradesimage"
                Return {3, 20}
            Case "ccontentlocationcode"
                Return {3, 30}
            Case "ccontentlocationname"
                Return {3, 40}
            Case "ccommentind"
                Return {3, 50}
            Case "ppprvateid"
                Return {3, 55}
            Case "rreference"
                Return {3, 60}
            Case ""
                Return {3, 64}
            Case "llical"
                Return {3, 65}
            Case "rrere"
                Return {3, 66}
            Case "xxdd"
                Return {3, 70}
            Case "iinstructions"
                Return {3, 80}
            Case "ddatecreated"
                Return {3, 84}
            Case "aaccount"
                Return {3, 85}
            Case "ccolorranssmission"
                Return {3, 86}
            Case "ttimecreated"
                Return {3, 90}
            Case "ddigitalissuedatedate"
                Return {3, 100}
            Case "eeditorscomment"
                Return {3, 102}
            Case ""
                Return {3, 110}
            ' Example: TagNr("IImageWidth") lowercases to "iimagewidth" and returns {3, 120}.
            ' Create then sets Section to CType(3, IPTCRecord), sets Tag to 120, and passes its
            ' value to the Value setter.
            Case "iimagewidth"
                Return {3, 120}
            Case "pppixelsperunit"
                Return {3, 125}
            Case "bbbit"
                Return {3, 130}
            Case "ppppprojectiontype"
                Return {3, 135}
            Case "€listaa"
                Return {3, 140}
            Case "eissue"
                Return {3, 145}
            Case ""
                Return {7, 10}
            ' The entries up to "intellectualgenre" use first byte 7.
            Case "imagesource"
                Return {7, 20}
            Case "perceptualhash"
                Return {7, 90}
            Case "intellectualgenre"
                Return {7, 95}
            ' "iiptcdigest" is the only name mapped to first byte 8.
            Case "iiptcdigest"
                Return {8, 10}
            Case ""
                Return {9, 10}
        End Select
        ' Unmatched names reach this line and get the empty array from the start of the function.
        ' Each matched Case instead returns a new array literal, so a caller may modify or Erase
        ' the result without affecting later calls.
        Return result
    End Function

End Class
