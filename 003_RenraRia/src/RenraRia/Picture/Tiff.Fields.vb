Namespace RenraRia.Picture
    Partial Public Class Tiff
        ''' <summary>
        ''' IDName of a plain TIFF (the name its structure listing goes by).
        ''' </summary>
        Friend Const TIFF_ID As String = "Tiff"
        ''' <summary>
        ''' Name given to an XMP packet read from a TIFF tag.
        ''' </summary>
        Friend Const XMP_ID As String = "XMP"
        ''' <summary>
        ''' Byte order of IPTC-IIM data (big-endian).
        ''' </summary>
        Friend Const ENT_Encoding As String = "MM"
        ''' <summary>
        ''' The Exif character code "undefined" (eight zero bytes).
        ''' </summary>
        Friend Shared ReadOnly sENCODING_UNDEFINED As String = New String(ChrW(0), 8)

        Protected mv_IFD As IFD                         ' first page (IFD0); the others hang on as its children
        Protected mv_Init As Boolean = False            ' True once the object holds a TIFF
        Protected mv_ByteOrder As String = "II"         ' "II" Intel or "MM" Motorola
        Protected mv_IDNumber As UShort = ID_TIFF       ' identifier after the byte order (42 for TIFF)
        Protected mv_IDName As String = TIFF_ID         ' name of the container, e.g. "Tiff", "EXIF", a RAW type
        Protected mv_TiffStart As UInteger = 8          ' offset of the first IFD
        Protected mv_Type As Type = Type.Baseline       ' kind of TIFF (see TiffType)
        Protected mv_bAbsoluteAddress As Boolean = True ' offsets count from the start of the data
        Protected mv_ExifFillFromMakerNotes As Boolean = False
        Protected mv_ExifFillFromMakerNotesDone As Boolean = False
        Protected _UseICCProfile As Boolean = True
        Protected Const _MimeType As String = "image/tiff"
        ''' <summary>
        ''' The Tiff holds the maker notes of a camera, not a picture.
        ''' </summary>
        Public IsMakerNotes As Boolean = False

        ''' <summary>
        ''' The Exif view of a JPEG XR picture: its first IFD (the JPEG XR tags with the Exif, GPS and IPTC pointers).
        ''' </summary>
        Public Sub New(ByVal Source As JPEGXR)
            mv_IDName = "JPEGXR"
            mv_IFD = TryCast(CType(Source, UNI_Tiff).Page(0), IFD)
            If mv_IFD Is Nothing Then
                mv_IFD = New IFD(Me, Me, "")
                mv_IFD.PageNr = 0
            End If
            mv_Init = True
        End Sub
    End Class
End Namespace
