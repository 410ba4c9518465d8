Imports System.Runtime.InteropServices
Imports RenraRia.Drawing
Imports RenraRia.Localization
Imports RenraRia.Picture.JPEG_Marker
Imports ValdaVel.ZOBase
Imports BelraTra

Namespace RenraRia.Picture
Partial Public Class JPEG
    Implements MetaPicture, ILocalizationResource

#Region " Declarations "

#If False Then ' repeat: declared in another file of this class
    Protected mv_aMarkers As List(Of JPEGMarker)
#End If
#If False Then ' repeat: declared in another file of this class
    Protected mv_bDirty As Boolean
#End If
#If False Then ' repeat: declared in another file of this class
    Protected mv_bInit As Boolean
#End If

#If False Then ' repeat: declared in another file of this class
    Protected _Tiff As UNI_Tiff
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _MPOJPEGs As List(Of JPEG)
#End If
#If False Then ' repeat: declared in another file of this class
    Protected _ExifMarker As JPEGMarker
#End If

    ''' <summary>
    ''' Which kind of thumbnail the file carries. ReadExifMarker sets it to Exif when the EXIF data
    ''' has a second page with a thumbnail. ThumbnailExists returns it, and MakeThumb uses it to
    ''' choose where a new thumbnail is written.
    ''' </summary>
    Protected mv_tThumbnail As ThumbType
#If False Then ' repeat: declared in another file of this class
    Protected mv_ThumbQuality As Byte
#End If
#If False Then ' repeat: declared in another file of this class
    Public [Error] As ErrorContainer
#End If
#If False Then ' repeat: declared in another file of this class
    Public Type As JPEGType
#End If

#If False Then ' repeat: declared in another file of this class
    Protected _SubSampling As SubSampling
#End If

    ''' <summary>Indicates that the JPEG image is fully Exif-Compatible JPEGThumbnail and carries a flag indicating 
    ''' this. Meaning: APP0 marker with 'JFIF' identifier, followed by APP1
    ''' marker with 'JFXX' or 'Exif' identifier of the corresponding thumbnail encoding.</summary>
#If False Then ' repeat: declared in another file of this class
    Public Shared FullExifCompatible As Boolean
#End If

#End Region

#Region " Localization Declarations "

#If False Then ' repeat: declared in another file of this class
    Private Shared ReadOnly _ResourceClassName As String
#End If
#If False Then ' repeat: declared in another file of this class
    Private Shared _Resources As String()
#End If
    ''' <summary>
    ''' Stays Nothing until a culture is loaded or set. While it is Nothing, GetCurrentCultureName
    ''' works the name out from the application culture.
    ''' </summary>
    Private Shared _CurrentCultureName As String

#Region " Localization Methods "

    Public Shared Function GetLocalResources(lc As String, ByRef lc_auth As String) As String()

        ' Returns the built-in strings for a culture, chosen only by the first two letters of lc.
        ' "es", as in "es-ES" or "es-MX", gives the Spanish list and sets lc_auth to "es".
        ' Anything else gives the English list and sets lc_auth to "". Both arrays are read by
        ' ResourceIndex position, so their order must follow that enum.
        Dim res As String()
        Select Case Left(lc, 2)
            Case "es"

                res = {"El formato de la imagen es incompatible con éste método.",
                    "Valor fuera de intervalo.",
                    "Método no implementado.",
                    "No es una imagen JPEG válida.",
                    "Intercalando tablas de Huffman al recomprimir imagen progresiva.",
                      "Apilando tablas de Huffman para \crear secuencial\ al recomprimir imagen progresiva.",
                    "Cabecera SOF2 no pudo ser leída. Solo admite tomas baseline.", "Falta APP0 JFIF al inicio.", "Marcador DRI no pudo ser leído.",
                    "Error de metadatos", "No hay miniatura", "Falta marcador JPEG", "Marcador JPEG inválido al final del flujo.",
                    "Los datos de imagen no coinciden entre modos comprimido y no comprimido.",
                    "Número de componentes inválido.", "Error al procesar la imagen comprimida con Huffman.",
                    "El marcador final está fuera del flujo de imagen.", "Error al sobreescribir metadatos.", "No thumbnail", "Unknown tag", "Group", "Groups:", "Slice", "Slices:", "APP13 (Photoshop image resources)", "Items:", "Item", "Length:", "Type:", "Array", "Boolean", "True", "False", "Anti-aliasing:", "Colour space (display info):", "RGB", "HSB", "CMYK", "Lab", "Clipping path:", "Display info (obsolete)", "Progressive scans:", "Document ID:", "IPTC-NAA record", "Group count:", "Group ID:", "Image size:", "Number of groups:", "Slice group:", "Slice size:", "Version:", "Path information", "Path name:", "Path number:", "Path selector:", "Rectangle:", "Top, left:", "Bottom, right:", "Stamp", "Thumbnail resource", "Version number:"}
                lc_auth = "es"
            Case Else
                res = {"The picture format is incompatible with this method.",
                    "Value out of range.",
                    "Method not implemented.",
                    "Not a valid JPEG image.",
                    "Interleaving Huffman tables when recompressing progressive image.",
                    "Stackup Huffman tables for \create sequential recompressing progressive image\.",
                    "Couldn't process SOF2 header. It only handles baseline hits.",
                    "Doesn't start with an APP0/JFIF marker.",
                    "Couldn't process DRI marker.",
                    "Metadata error",
                    "No thumbnail",
                    "JPEG marker missing",
                    "Invalid JPEG Marker at the end of the stream.",
                    "Picture data didn't match on compressed and uncompressed mode.",
                    "Number of components are invalid.",
                    "Error processing Huffman compressed image.",
                    "Final Marker outside of the picture stream.",
                    "Error overwriting metadata.", "No thumbnail", "Unknown tag", "Group", "Groups:", "Slice", "Slices:", "APP13 (Photoshop image resources)", "Items:", "Item", "Length:", "Type:", "Array", "Boolean", "True", "False", "Anti-aliasing:", "Colour space (display info):", "RGB", "HSB", "CMYK", "Lab", "Clipping path:", "Display info (obsolete)", "Progressive scans:", "Document ID:", "IPTC-NAA record", "Group count:", "Group ID:", "Image size:", "Number of groups:", "Slice group:", "Slice size:", "Version:", "Path information", "Path name:", "Path number:", "Path selector:", "Rectangle:", "Top, left:", "Bottom, right:", "Stamp", "Thumbnail resource", "Version number:"}
                lc_auth = ""
        End Select
        Return res
    End Function

    Private Shared Function setLocalResources() As String()

        ' Read again on every call, so a language resource assigned later is picked up the next
        ' time.
        _LocalizationBase = LocalizationBase.LanguageResource

        Dim sec As INI.Section = Nothing
        Dim lc_auth As String = My.Application.Culture.Name

        ' The section is looked up by the full culture name, e.g. "es-ES", and stored as the
        ' current culture only when it exists.
        If _LocalizationBase IsNot Nothing Then sec = _LocalizationBase.LoadResourceDataSection(lc_auth, _ResourceClassName)
        If sec IsNot Nothing Then
            _CurrentCultureName = lc_auth
            ' The ResourceIndex names key the section values, and the built-in strings for the
            ' same culture are passed in with them.
            Return LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lc_auth, Nothing))
        Else
            ' _CurrentCultureName is passed ByRef, so GetLocalResources writes "es" or "" into the
            ' field itself.
            Return GetLocalResources(lc_auth, _CurrentCultureName)
        End If
    End Function

    ''' <summary>
    ''' These names are the keys that GetCultureData and SetCultureData exchange with callers.
    ''' </summary>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function


    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        ' The only cultures with built-in strings. "" matches what GetLocalResources reports for
        ' the English list.
        Return {"es", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Without a stored name, any application culture starting with "es" maps to "es" and every
        ' other culture maps to "".
        Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith("es"), "es", ""))
    End Function

    Private Function GetCultureData(lc As String, ByRef ResourceNames() As String,
                 ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        ' The lc argument is not used. The values describe whatever is current: the loaded
        ' _Resources if present, otherwise the built-in list for the current culture.
        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' The array is cloned, so a caller that edits Values does not change the shared
            ' resource array.
            Values = CType(_Resources.Clone(), String())
        End If

        Return True
    End Function

    Private Function SetCultureData(lc As String, ResourceNames() As String,
            Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
#If Not CREATERES Then
        ' Starts from the built-in strings for lc and overlays the supplied values. A name that is
        ' not a ResourceIndex member is skipped, so entries that are not supplied keep their
        ' built-in text.
        Dim resind() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim ResList As String() = GetLocalResources(lc, Nothing)
        Dim i As Integer

        For i = 0 To ResourceNames.GetUpperBound(0)
            Dim e As ResourceIndex
            ' The parsed enum value is used as the array index, so enum values must equal list
            ' positions. Values must have at least as many entries as ResourceNames, or Values(i)
            ' goes out of range.
            If [Enum].TryParse(ResourceNames(i), e) Then ResList(e) = Values(i)
        Next

        _CurrentCultureName = lc
        _Resources = ResList
#End If
        Return True
    End Function

    Private Sub SetCurrentCultureName(lc As String) Implements ILocalizationResource.SetCurrentCultureName
        Dim sec As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then sec = _LocalizationBase.LoadResourceDataSection(lc, GetResourceClassName())
        If sec IsNot Nothing Then
            ' As in setLocalResources, section values are mapped by enum name together with the
            ' built-in strings for lc.
            _Resources = LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lc, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = lc
                Exit Sub
            End If
        End If
        ' Reached when there is no section or the load returned Nothing. The ByRef field then
        ' becomes "es" or "".
        _Resources = GetLocalResources(lc, _CurrentCultureName)
    End Sub

#End Region

#End Region

    Public Function Init() As Boolean Implements MetaPicture.Init
        ' Reports whether the picture was loaded successfully; Pages depends on the same flag.
        Return mv_bInit
    End Function

    Public Function Pages() As Integer
        ' An uninitialised picture has 0 pages, and a plain JPEG with an empty _MPOJPEGs list
        ' counts as one page. A list of 3 entries gives 3 pages.
        If mv_bInit Then Return If(_MPOJPEGs.Count = 0, 1, _MPOJPEGs.Count) Else Return 0
    End Function

    Public Function Page(index As Integer) As JPEG
        ' Index 0 returns this object even before initialisation. Only indexes from 1 to Pages()-1
        ' are read from _MPOJPEGs.
        If index = 0 Then Return Me
        If index < 0 OrElse index >= Pages() Then Return Nothing
        Return _MPOJPEGs(index)
    End Function

    Protected Sub ReadExifMarker(App1 As Object)
#If Not CREATERES Then
        Dim MOD_Flag As Boolean = False
        ' The SmartTIFF dirty flag is kept before _Tiff is replaced, so unsaved changes are still
        ' reported after the reload.
        If Not _Tiff Is Nothing AndAlso TypeOf _Tiff Is SmartTIFF Then MOD_Flag = DirectCast(_Tiff, SmartTIFF).Dirty

        ' Skips the 6-byte "Exif" identifier with its two zero bytes, the same prefix that
        ' ExifCreate writes. The TIFF data starts right after it. App1 must be a JPEGMarker, or
        ' DirectCast fails.
        _Tiff = New Tiff(DirectCast(App1, JPEGMarker).Data.getSubBinary(6, -1, , Nothing), 42, , True, Nothing, Nothing, Nothing)
        With DirectCast(_Tiff, Tiff)
            If MOD_Flag Then .Dirty = True
            ' Moves each batch of parse errors into this object's Error container, then clears it,
            ' until none remain.
            While .Error.Count > 0
                [Error].Add(.Error)
                .Error.Clear()
            End While

            ' The flag is only ever set here, never cleared, so an earlier value survives a reload
            ' that finds no thumbnail.
            If .Pages > 1 AndAlso .Page(1).ThumbNailExists Then mv_tThumbnail = ThumbType.Exif
        End With
#End If
    End Sub

    ''' <param name="MarkerType">JPEG Marker.</param>
    ''' <param name="BytesFromZero">0 (Zero) based occurrence of the marker.</param>
    Default Public Property Marker(MarkerType As JPEG_Marker, Optional BytesFromZero As Integer = 0) As JPEGMarker
        Get
            ' A negative occurrence is treated as the first one.
            If BytesFromZero < 0 Then BytesFromZero = 0
            Dim MarkerSearch As New MarkerFilter(MarkerType)
            Dim MarkerPos As Integer = -1
            Dim pos As Integer
            Try
                ' Finds the Nth match by starting each search one past the previous hit. For
                ' BytesFromZero = 1, the second search begins after the first match. A missing
                ' occurrence, or a start past the end of the list, gives Nothing.
                For pos = 0 To BytesFromZero
                    MarkerPos = mv_aMarkers.FindIndex(MarkerPos + 1, AddressOf MarkerSearch.Search)
                    If MarkerPos = -1 Then Return Nothing
                Next
            Catch e As ArgumentOutOfRangeException
                Return Nothing
            End Try
            Return mv_aMarkers(MarkerPos)
        End Get
        Set(ByVal Value As JPEGMarker)
            If BytesFromZero < 0 Then BytesFromZero = 0
            Try
                Dim MarkerSearch As New MarkerFilter(MarkerType)
                Dim MarkerPos As Integer = -1
                Try
                    For pos As Integer = 0 To BytesFromZero
                        MarkerPos = mv_aMarkers.FindIndex(MarkerPos + 1, AddressOf MarkerSearch.Search)
                        ' A missing occurrence is turned into an ApplicationException. It is then
                        ' reported through Error.Raise as "name;occurrence" and does not reach the
                        ' caller.
                        If MarkerPos = -1 Then Throw New ApplicationException
                    Next
                Catch e As ArgumentOutOfRangeException
                    Throw New ApplicationException
                End Try
                ' The list entry is replaced without setting mv_bDirty; callers that need the
                ' change saved set Dirty themselves.
                mv_aMarkers.Item(MarkerPos) = Value
            Catch e As ApplicationException
                [Error].Raise(vbObjectError + 5, _Resources(ResourceIndex.NoThumbnail), Nothing, Value.Name & ";" & BytesFromZero)
            End Try
        End Set
    End Property

    Public Property Dirty() As Boolean
        Get
            Return mv_bDirty
        End Get
        Set(Value As Boolean)
            mv_bDirty = Value
        End Set
    End Property


    Public Function App0Read() As App0
        ' Only the first APP0 is checked. If its identifier is not JFIF, in any letter case, the
        ' result is Nothing even when a later APP0 is JFIF.
        Dim m As JPEGMarker = Marker(JPEG_Marker.APP0)
        If TypeOf m Is JPEGMarker Then
            If m.Data.getASCIIZ(0, 0).ToUpper() = "JFIF" Then
                Return New App0(m.Data)
            End If
            Return Nothing
        Else
            Return Nothing
        End If
    End Function

    Public Function App0ReadXX() As App0
        ' Unlike App0Read, every APP0 is scanned, and the first one whose identifier is JFXX, in
        ' any letter case, is returned.
        Dim app0Markers As JPEGMarker() = Markers(JPEG_Marker.APP0)
        For pos As Integer = 0 To app0Markers.GetUpperBound(0)
            If app0Markers(pos).Data.getASCIIZ(0, 0).ToUpper() = "JFXX" Then
                Return New App0(app0Markers(pos).Data)
            End If
        Next
        Return Nothing
    End Function

    Public Function App0Write(appHeader As App0) As Boolean
        Try
            ' Only a header with ExtensionCode 0 is written. It replaces the data of the first
            ' APP0 when that one is JFIF, and otherwise adds a new APP0. Other codes, or a
            ' NullReferenceException (e.g. appHeader is Nothing), return False.
            If appHeader.ExtensionCode = 0 Then
                Dim j As JPEGMarker = Marker(JPEG_Marker.APP0)
                If TypeOf j Is JPEGMarker AndAlso j.Data.getASCIIZ(0, 0).ToUpper() = "JFIF" Then
                    j.Data = appHeader.Data
                    mv_bDirty = True
                    Return True
                End If
                'Write New App0 marker here
                j = New JPEGMarker(JPEG_Marker.APP0, appHeader.Data)
                If MarkerAdd(j) Then
                    ' The marker list is re-sorted after the new APP0 is added.
                    MarkerSort()
                    mv_bDirty = True
                    Return True
                End If
            End If
        Catch NullRefException As NullReferenceException
        End Try
        Return False
    End Function

    Public Function App13Read() As App13
        Dim m As JPEGMarker = Marker(JPEG_Marker.APP13)
        If TypeOf m Is JPEGMarker Then
            Return New App13(m.Data)
        Else
            Return Nothing
        End If
    End Function

    Public Function App13Write(App13 As App13) As Boolean

        Dim app13Markers As JPEGMarker() = Markers(JPEG_Marker.APP13)
        ' A non-empty App13 ends up in a single marker. If three APP13 markers exist, the first
        ' gets the data and the other two are removed. An empty App13 removes all APP13 markers.
        ' When there is nothing to add or remove, the result is False.
        If App13.Count > 0 Then
            If app13Markers Is Nothing OrElse app13Markers.Length = 0 Then
                mv_bDirty = True
                Return MarkerAdd(New JPEGMarker(JPEG_Marker.APP13, App13.Data))
            Else
                app13Markers(0).Data = App13.Data
                For pos2 As Integer = 1 To app13Markers.GetUpperBound(0)
                    mv_aMarkers.Remove(app13Markers(pos2))
                Next
                mv_bDirty = True
                Return True
            End If
        ElseIf app13Markers IsNot Nothing AndAlso app13Markers.Length > 0 Then
            mv_bDirty = True
            MarkerDelete(JPEG_Marker.APP13, 0, -1)
            Return True
        End If

        Return False
    End Function

    Public Function ThumbnailExists() As ThumbType
        Return mv_tThumbnail
    End Function

    Private Function MakeThumb(tb As Image, thumbKind As ThumbType) As Boolean

        ' tb is encoded as a separate JPEG with mv_ThumbQuality. It uses 4:2:0 subsampling when
        ' the main image does, and 4:2:2 otherwise.
        If tb Is Nothing Then Return False

        ' With FullExifCompatible set, an Exif thumbnail is also passed to MakeExifThumb before
        ' the normal path runs.
        If thumbKind = ThumbType.Exif AndAlso FullExifCompatible Then MakeExifThumb(tb)
        Dim ThumbIMG As JPEG
        If _SubSampling = SubSampling._420 Then
            ThumbIMG = New JPEG(DirectCast(tb, Bitmap), mv_ThumbQuality, SubSampling._420, True)
        Else
            ThumbIMG = New JPEG(DirectCast(tb, Bitmap), mv_ThumbQuality, SubSampling._422, True)
        End If
        ThumbIMG.Type = JPEGType.Thumbnail
        ThumbIMG.ConvertToThumbnail()
        ' The caller's image is disposed here, so it must not be used after MakeThumb returns. A
        ' thumbKind that is neither Exif nor JPEG still disposes tb and returns False.
        tb.Dispose()

        Select Case thumbKind
            Case ThumbType.Exif
                ' A SmartTIFF is re-read as a Tiff from _ExifMarker, because the page access below
                ' is done through Tiff.
                If Not _Tiff Is Nothing AndAlso TypeOf _Tiff Is SmartTIFF Then ReadExifMarker(_ExifMarker)
                If _Tiff IsNot Nothing AndAlso TypeOf _Tiff Is Tiff Then
                    With DirectCast(_Tiff, Tiff)
                        ' The thumbnail belongs on page 1, so a page is added first when the EXIF
                        ' data has only one.
                        If .Pages <= 1 Then .Page(0).PageAdd("")
                        .Page(1).ThumbNail = ThumbIMG.Data
                    End With
                    mv_bDirty = True
                    Return True
                End If
            Case ThumbType.JPEG
                Dim App0Markers As JPEGMarker() = Markers(JPEG_Marker.APP0)
                Dim bSetted As Boolean = False
                ' Extension code 16 (0x10) is the JFIF extension value for a JPEG-coded thumbnail.
                Dim thumbApp0 As New App0(Nothing) With {.ExtensionCode = 16, .ThumbData = ThumbIMG.Data}

                For pos As Integer = 0 To App0Markers.GetUpperBound(0)
                    ' This comparison is case-sensitive, unlike App0ReadXX. Every matching APP0
                    ' gets the same data, and a new APP0 is added only when none matched.
                    If App0Markers(pos).Data.getASCIIZ(0, 0) = "JFXX" Then
                        App0Markers(pos).Data = thumbApp0.Data
                        bSetted = True
                    End If
                Next

                If Not bSetted Then
                    MarkerAdd(New JPEGMarker(JPEG_Marker.APP0, thumbApp0.Data))
                End If

                mv_bDirty = True
                Return True
        End Select

        Return False
    End Function

    ''' <summary>Adds a comment to the file.</summary>
    Public Function CommentAdd(Comment As String) As Boolean
        ' The text is stored in a COM marker, and the file is always marked dirty afterwards.
        Dim comm As JPEGMarker = New JPEGMarker(JPEG_Marker.COM, New Binary(Comment, , , BinaryCharSet.Default, -1))
        MarkerAdd(comm)
        comm = Nothing

        mv_bDirty = True
        Return True
    End Function

End Class
End Namespace
