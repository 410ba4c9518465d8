''' <summary>
''' Feste Texte beim Import der IPTC-Subject-Codes (dlgImportIPTCSubjectCodes): Schlüssel der
''' Subject-Code-Datei, Dateifilter und die Namen der XML-Datei der Codes
''' (SubjectReferenceSystem / ItemSet / Item / Set / Description / Copyright).
''' </summary>
Public Module AppStr

    ' Schlüssel eines Abschnitts der Subject-Code-Datei
    Public Const AppINIKeySection As String = "Section"
    ''' <summary>
    ''' Expected value of the key named by AppINIKeySection; the two constants are meant to be used
    ''' as a pair.
    ''' </summary>
    Public Const AppINIKeySectionValueSubject As String = "Subject"
    Public Const AppINIKeySectionPrefix As String = "Prefix"
    Public Const AppINIKeyLanguage As String = "Language"
    Public Const AppINIKeyImage As String = "Image"
    ''' <summary>
    ''' Colon and slash separators used inside entries of the subject-code file; the dash with a
    ''' space on each side is a separate constant for joining texts.
    ''' </summary>
    Public Const AppINIKeyValueSeparator As String = ":"
    Public Const AppINISubValueSeparator As String = "/"
    Public Const AppINITreeViewTextConcatIPTCTopDelim As String = " - "

    ' Dateien
    Public Const AppDefsIni As String = ".ini"
    Public Const AppDefsBmp As String = "bmp"
    ''' <summary>
    ''' In Windows Forms filter syntax this goes between a description and the following one, giving
    ''' the pattern bmp, gif, jpg, jpeg, png and ico; the next constant appends the all-files
    ''' pattern.
    ''' </summary>
    Public Const AppDialogOpenSaveFilterSeparator As String = "|*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.ico|"
    Public Const AppDialogOpenSaveFilterSeparatorAll As String = "|*.*"

    ' Anzeige der Codes im Baum: Hauptgruppen enden auf sechs, Untergruppen auf drei Nullen
    Public Const AppIPTCNavigationFormatLine1 As String = "00"
    Public Const AppIPTCNavigationFormatLine2 As String = "000"
    ''' <summary>
    ''' Suffixes by which main groups (six zeros) and subgroups (three zeros) are told apart.
    ''' </summary>
    Public Const AppIPTCNavigationTextIPTC As String = "000000"
    Public Const AppIPTCNavigationTextLine2 As String = "000"
    Public Const AppIPTCNavigationTextMainLine1 As String = " IPTC"
    Public Const AppIPTCNavigationTextSubject As String = " - "

    ' Namen der XML-Datei der Subject-Codes
    Public Const AppIPTCNameNODE As String = "SubjectReferenceSystem"
    Public Const AppIPTCNameIDATTRIBUTE As String = "id"
    Public Const AppIPTCNameVERSIONATTRIBUTE As String = "version"
    Public Const AppIPTCNameCREATIONDATEATTRIBUTE As String = "creationdate"
    Public Const AppIPTCNameTYPEATTRIBUTE As String = "type"
    ''' <summary>
    ''' Written with its namespace prefix, exactly as the attribute name appears in the XML file.
    ''' </summary>
    Public Const AppIPTCNameXMLLANGATTRIBUTE As String = "xml:lang"
    Public Const AppIPTCNameITEMSETNODE As String = "ItemSet"
    Public Const AppIPTCNameITEMNODE As String = "Item"
    Public Const AppIPTCNameSETNODE As String = "Set"
    Public Const AppIPTCNameDESCRIPTIONNODE As String = "Description"
    Public Const AppIPTCNameDELETIONNODE As String = "Deletion"
    Public Const AppIPTCNameCOPYRIGHTNODE As String = "Copyright"
    Public Const AppIPTCNameCOPYRIGHTSTATEMENTSNODE As String = "CopyrightStatements"
    Public Const AppIPTCNameSTATEMENTNODE As String = "Statement"
    Public Const AppIPTCNameCOPYRIGHTNOTICENODE As String = "CopyrightNotice"
    Public Const AppIPTCNameTRUENODE As String = "true"
    Public Const AppIPTCNameZERONODE As String = "0"
    ''' <summary>
    ''' The escaped entity and the plain apostrophe are kept together as a pair.
    ''' </summary>
    Public Const AppIPTCNameBADAPOSTROPHENODE As String = "&apos;"
    Public Const AppIPTCNameAPOSTROPHENODE As String = "'"
    ''' <summary>
    ''' The backslash needs no doubling, because VB string literals have no escape characters.
    ''' </summary>
    Public Const AppIPTCNameSLASHNODE As String = "/"
    Public Const AppIPTCNameBACKSLASHNODE As String = "\"
    Public Const AppIPTCMeaningLessComment As String = "-"

End Module
