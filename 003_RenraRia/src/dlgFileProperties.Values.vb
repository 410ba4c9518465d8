Partial Public Class dlgFileProperties

    ''' <summary>
    ''' Text eines Tag-Wertes ohne abschließende Null- und Leerzeichen
    ''' </summary>
    Private Shared Function TagValueText(ByVal Value As Object) As String
        ' A missing value reads as an empty string. Byte arrays are decoded with Encoding.Default.
        ' Trailing NUL and space characters are trimmed from fixed-length padded fields, so bytes
        ' for "Canon" followed by two NULs give "Canon".
        If Value Is Nothing Then Return ""
        If TypeOf Value Is Byte() Then Return System.Text.Encoding.Default.GetString(DirectCast(Value, Byte())).TrimEnd(ChrW(0), " "c)
        ' Every other value goes through CStr, which throws InvalidCastException for values it
        ' cannot convert.
        Return CStr(Value).TrimEnd(ChrW(0), " "c)
    End Function

    ''' <summary>
    ''' Ganzzahl eines Tag-Wertes (bei mehreren Werten der erste)
    ''' </summary>
    Private Shared Function TagValueInteger(ByVal Value As Object) As Integer
        If Value Is Nothing Then Return 0
        If TypeOf Value Is Array Then
            If DirectCast(Value, Array).Length = 0 Then Return 0
            ' For a multi-valued tag only the first element counts, so {3, 5} gives 3.
            Value = DirectCast(Value, Array).GetValue(0)
        End If
        ' CInt rounds fractions to the nearest even integer (2.5 gives 2) and throws on
        ' non-numeric values.
        Return CInt(Value)
    End Function

    ''' <summary>
    ''' Zahl eines Tag-Wertes, auch eines Bruchs (bei mehreren Werten der erste)
    ''' </summary>
    Private Shared Function TagValueDouble(ByVal Value As Object) As Double
        If Value Is Nothing Then Return 0
        If TypeOf Value Is Array Then
            If DirectCast(Value, Array).Length = 0 Then Return 0
            Value = DirectCast(Value, Array).GetValue(0)
        End If
        If TypeOf Value Is RenraRia.Types.Bruch Then Return DirectCast(Value, RenraRia.Types.Bruch).ToDouble
        Return CDbl(Value)
    End Function

    ''' <summary>
    ''' Namen der Texte des Dialogs (Reihenfolge der Texte von GetLocalResources)
    ''' </summary>
    Private Enum ResourceIndex
        ''' <summary>
        ''' The members take the values 0 to 74, and each value is the position of its text in the
        ''' GetLocalResources tables. Inserting or reordering members shifts every text that
        ''' follows.
        ''' </summary>
        SelectionInfo
        PathInfo
        NoPath
        TypeListEntry
        TypeListEntryMore
        TitleProperties
        ErrorNoItems
        ExposureBiasUnit
        MaxApertureUnit
        DifferentValues
        RenameFailed
        FileTypeFile
        FileTypeFiles
        SectionGeneral
        Rating
        Title
        Theme
        KeyWords
        Comment
        SectionDocument
        Author
        CreationDate
        Software
        Copyright
        ID
        Dimension
        Width
        Heigth
        XResolution
        YResolution
        Depth
        Compression
        ResolutionUnit
        ColorSpace
        SectionPhoto
        Manufactor
        Model
        FNumber
        ExposureTime
        ISO
        ExposureBiasValue
        FocalLength
        MaxApertureValue
        MeteringMode
        SubjectDistance
        FlashMode
        FlashEnergie
        FocalLengthAt35mmFilm
        SectionExtras
        LensManufactor
        LensModel
        CameraSerialNumber
        Contrast
        ContrastValues
        Light
        LightSource
        ExposureProgramm
        ExposureProgrammValues
        Saturation
        SaturationValues
        Sharpness
        WhiteBalance
        DigitalZoom
        ExifVersion
        FileName
        FilePath
        FileCreationDate
        FileChangeDate
        FileSize
        FileAttributes
        NameEmpty
        NameInvalidChar
        NameExists
        ExtensionChange
        ExtensionChangeQuestion
    End Enum

    ''' <summary>
    ''' Die Dateiattribute des Dialogs in der Reihenfolge ihrer Kontrollkästchen
    ''' </summary>
    Private Enum AttributeFlag
        Archive
        [ReadOnly]
        Hidden
        Indexed
        Compressed
        Encrypted
    End Enum

    ''' <summary>
    ''' Win32 call that reports drive geometry. SetLastError lets a failure code be read through
    ''' Marshal.GetLastWin32Error.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Private Shared Function GetDiskFreeSpace(ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As UInteger, ByRef lpBytesPerSector As UInteger,
                                             ByRef lpNumberOfFreeClusters As UInteger, ByRef lpTotalNumberOfClusters As UInteger) As Boolean
    End Function

    ''' <summary>
    ''' Größe eines Clusters des Laufwerks in Bytes (für die belegte Größe einer Datei); wo das Laufwerk
    ''' sie nicht nennt, 4096 Bytes
    ''' </summary>
    Private Shared Function ClusterSizeInBytes(ByVal Root As String) As Long
        ' A missing library or entry point is caught, so hosts without this function fall back to
        ' 4096 bytes.
        Try
            Dim SectorsPerCluster, BytesPerSector, FreeClusters, TotalClusters As UInteger
            If GetDiskFreeSpace(Root, SectorsPerCluster, BytesPerSector, FreeClusters, TotalClusters) AndAlso SectorsPerCluster * BytesPerSector > 0 Then
                Return CLng(SectorsPerCluster) * BytesPerSector
            End If
        Catch ex As DllNotFoundException
        Catch ex As EntryPointNotFoundException
        End Try
        ' Reached when the call returns False, reports zero, or cannot be made.
        Return 4096
    End Function

End Class
