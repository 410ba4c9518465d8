Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Management
Imports ZLibNet

Partial Public Class dlgOptions
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Builds the built-in text table for a culture name. The parameterless GetLocalResources and
    ''' SetCurrentCultureName pass its result to LoadLocalizationFromSection as the defaults, and
    ''' SetCultureData starts from it before copying supplied values over it. The callers shown pass
    ''' culture names such as My.Application.Culture.Name or en-GB, not file paths.
    ''' </summary>
    Public Shared Function GetLocalResources(localpath As String, Optional ByRef sResourceSet As String = Nothing) As String()
        Dim sResources() As String
        ' Only the first two characters choose the branch. For example, "en-GB" gives "en" and
        ' "fr-FR" gives "fr"; since no case lists either of them, both end up in Case Else.
        Select Case Strings.Left(localpath, 2) ' Get the language code from the file name
            ' This branch is reached only when localpath is empty or Nothing, for which
            ' Strings.Left returns an empty string. A one-character name still yields that
            ' character and goes to Case Else.
            Case ""

                ' This uses the same upper bound as the other branch, so both return 94 entries,
                ' indexes 0 to 93. SetCultureData indexes the result by ResourceIndex value, so
                ' every value of that enum must stay within this range.
                ReDim sResources(93)
                sResources(0) = ""
                sResources(1) = ""
                sResources(2) = ""
                sResources(3) = ""
                sResources(4) = ""
                sResources(5) = ""
                sResources(6) = ""
                sResources(7) = ""
                sResources(8) = ""
                sResources(9) = ""
                sResources(10) = ""
                sResources(11) = ""
                sResources(12) = ""
                sResources(13) = ""
                sResources(14) = ""
                sResources(15) = ""
                sResources(16) = ""
                sResources(17) = ""
                sResources(18) = ""
                sResources(19) = ""
                sResources(20) = ""
                sResources(21) = ""
                sResources(22) = ""
                sResources(23) = ""
                sResources(24) = ""
                sResources(25) = ""
                sResources(26) = ""
                sResources(27) = ""
                sResources(28) = ""
                sResources(29) = ""
                sResources(30) = ""
                sResources(31) = ""
                sResources(32) = ""
                sResources(33) = ""
                sResources(34) = ""
                sResources(35) = ""
                sResources(36) = ""
                sResources(37) = ""
                sResources(38) = ""
                sResources(39) = ""
                sResources(40) = ""
                sResources(41) = ""
                sResources(42) = ""
                sResources(43) = ""
                sResources(44) = ""
                sResources(45) = ""
                sResources(46) = ""
                sResources(47) = ""
                sResources(48) = ""
                sResources(49) = ""
                sResources(50) = ""
                sResources(51) = ""
                sResources(52) = ""
                sResources(53) = ""
                sResources(54) = ""
                sResources(55) = ""
                sResources(56) = ""
                sResources(57) = ""
                sResources(58) = ""
                sResources(59) = ""
                sResources(60) = ""
                sResources(61) = ""
                sResources(62) = ""
                sResources(63) = ""
                sResources(64) = ""
                sResources(65) = ""
                sResources(66) = ""
                sResources(67) = ""
                sResources(68) = ""
                sResources(69) = ""
                sResources(70) = ""
                sResources(71) = ""
                sResources(72) = ""
                sResources(73) = ""
                sResources(74) = ""
                sResources(75) = ""
                sResources(76) = ""
                sResources(77) = ""
                sResources(78) = ""
                sResources(79) = ""
                sResources(80) = ""
                sResources(81) = ""
                sResources(82) = ""
                sResources(83) = ""
                sResources(84) = ""
                sResources(85) = ""
                sResources(86) = ""
                sResources(87) = ""
                sResources(88) = ""
                sResources(89) = ""
                sResources(90) = ""
                sResources(91) = ""
                sResources(92) = ""
                sResources(93) = ""

            ' Every non-empty name lands here, including the French and Luxembourgish names from
            ' GetLocalCultureNames. Their texts must therefore come from a loaded section or from
            ' SetCultureData.
            Case Else ' English is the default

                ' OK and Cancel button text
                ReDim sResources(93)
                sResources(0) = "OK" ' English text is used if a resource hasn't been translated
                sResources(1) = "Cancel"
                sResources(2) = "Keep" ' 'Keep' button in messagebox when asked whether to save changes

                ' Top-level tab page titles
                sResources(3) = "&General"
                sResources(4) = "D&efaults"
                sResources(5) = "&Files"
                sResources(6) = "E&xport"
                sResources(7) = "&View"
                sResources(8) = "&Advanced"

                ' Sub-tab page titles
                sResources(9) = "General"
                ' Each text is reached only by its index, which SetCultureData takes from the
                ' ResourceIndex name of the same position. Inserting or reordering entries here
                ' moves every later text to a different name unless the enum changes in step.
                sResources(10) = "User Preferences"
                sResources(11) = "Thumbnails / List View"
                sResources(12) = "Software"
                sResources(13) = "PC Integration"
                sResources(14) = "Program Start-up"
                sResources(15) = "Defaults"
                sResources(16) = "Default Metadata"
                sResources(17) = "File Explorer"
                sResources(18) = "Mobile Devices"
                sResources(19) = "Presets"
                sResources(20) = "E-Mail"
                sResources(21) = "FTP"
                sResources(22) = "Social Media"
                sResources(23) = "Metadata"
                sResources(24) = "Appearance"
                sResources(25) = "Interface"
                sResources(26) = "Sidecar Files"
                sResources(27) = "Cache"
                sResources(28) = "Auto-Save" ' Sub-tab page title
                sResources(29) = "Device Interaction"
                sResources(30) = "Sources and Protection"

                ' Generic field labels
                sResources(31) = "Username"
                sResources(32) = "Password"

                ' General tab
                sResources(33) = "Language:"
                sResources(34) = "IxteRio will restart if you change the current language." ' MessageBox text
                sResources(35) = "Theme:"
                sResources(36) = "Edit Templates..."

                ' User preferences tab
                sResources(37) = "Hide filenames with thumbnails"
                sResources(38) = "Highlight filenames with changes"
                sResources(39) = "Confirm when deleting location tags from an image"
                sResources(40) = "Use native date and time format"
                sResources(41) = "Restore previous online search query" ' Checkbox text
                sResources(42) = "Format for capturing GPS data from photo-sharing websites:" ' Combobox label
                ' Inside a Visual Basic literal a doubled quote produces one double-quote
                ' character, so this item ends with a seconds mark before the closing parenthesis.
                sResources(43) = "Decimal degrees (DD°MM'SS.S"")" ' Combobox item
                sResources(44) = "e.g." ' Combobox items show examples
                sResources(45) = "Degrees and minutes (DD°MM.MMM')"

                ' Preferences tab
                ' Thumbnail quality
                sResources(46) = "Thumbnail quality:"
                sResources(47) = "Maximum" ' tbThumbQuality labels
                sResources(48) = "Fast"
                sResources(49) = "Use the same thumbnail quality in Explorer" ' Checkbox text

                ' Windows Explorer
                ' PC Integration
                sResources(50) = "Add IxteRio to Windows 'Open with' list"
                sResources(51) = "Improve Windows taskbar behaviour method" ' Checkbox text
                sResources(52) = "Integrate IxteRio into Windows Explorer extras menu" ' Checkbox text

                ' Software tab
                sResources(53) = "Windows 3D Builder:"

                ' Software: File Explorer
                sResources(54) = "Use native stock File Explorer" ' RadioButton text
                sResources(55) = "Associated with:" ' GroupBox header
                sResources(56) = "Use batch rename method 'Original name followed by algorithmic number'" ' Checkbox text
                sResources(57) = "Use the stock File Explorer for non-supported filetypes" ' Checkbox text
                ' The wording is the same as index 38, but this is a separate slot, so the two
                ' places can be translated independently.
                sResources(58) = "Highlight filenames with changes"
                sResources(59) = "Sort filenames alphabetically"
                sResources(60) = "Reorder thumbnails list after renaming"
                sResources(61) = "Clear apostrophes while searching for text labels"

                ' Software: Mobile Devices
                sResources(62) = "Smartphones"
                sResources(63) = "Allow local catalogue shortcuts"
                sResources(64) = "Use DCIM location to access files instead of root folder" ' Checkbox text
                sResources(65) = "Action when switching between devices with multiple folders:" ' Label
                sResources(66) = "Save current search location and reset filters" ' Dropdown items
                sResources(67) = "Maintain current search location if present in next device" ' Dropdown items
                sResources(68) = "Always maintain current search location and filters" ' Dropdown items
                sResources(69) = "Require password when disabling PC initiated sync" ' Checkbox text
                sResources(70) = "Extras menu"

                ' Software: Social media
                sResources(71) = "Spawn web browsers in private mode" ' Checkbox text
                sResources(72) = "SmugMug authorisation type:"
                sResources(73) = "Web browser window" ' tlpSmugMugMode items
                sResources(74) = "Excel integration"
                sResources(75) = "Automatically select Excel" ' GroupBox label
                sResources(76) = "Insert GPS data in Location tags"

                ' Startup
                sResources(77) = "Check for updates at startup" ' Checkbox text
                sResources(78) = "Open separate floating window for Online search"

                ' Defaults tab
                ' Default Metadata tab
                sResources(79) = "Copyright Notice:" ' Label text
                sResources(80) = "Copyright Holder:" ' Label text
                sResources(81) = "Website:"

                ' File Explorer tab
                sResources(82) = "Show/Save defaults for" ' RadioButton text
                ' Read after index 82, this text and the next complete its phrase, so translations
                ' of indexes 82 to 84 have to fit together as one sentence.
                sResources(83) = "this parent folder only" ' RadioButton text
                sResources(84) = "all subsequent parent folders" ' RadioButton text

                ' Export Presets
                ' E-Mail tab
                sResources(85) = "At least one valid recipient must be specified to use this preset"

                ' FTP tab
                sResources(86) = "Leave password blank if authentication isn't required"

                ' Social media presets: SmugMug
                sResources(87) = "Album Name"
                sResources(88) = "You must specify an address to use this preset."
                sResources(89) = "Image &ords;"
                sResources(90) = "Search phrases" ' Checkbox text
                sResources(91) = "Selected text" ' radiobutton
                sResources(92) = "Entire line" ' radiobutton

                ' Advanced tab
                ' Interface
                sResources(93) = "Show 'restart as administrator' option in start menu"

        End Select
        ' The ByRef output is overwritten on every call, whichever branch ran; the callers shown
        ' pass Nothing and never read it.
        sResourceSet = ""
        ' ReDim allocates a new array on every call, so SetCultureData can overwrite entries in
        ' the array it receives without changing the texts other callers get.
        Return sResources

    End Function

End Class
