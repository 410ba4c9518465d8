#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis
Imports RenraRia.IO
Imports RenraRia.Utilities.Extensions
Imports RenraRia.Localization

#End Region

Namespace RenraRia.Picture

    <DebuggerDisplay("IFD({mv_Name}): Count={Count}")>
    Partial Public Class IFD
        Implements UNI_IFD, ILocalizationResource

#Region "Variables Declarations"

        Public Parent As Object
        Public Child As IFD = Nothing
        Public Root As TiffContainer = Nothing
        Public ReadAddress As UInt32

        Private mv_MakerNotesOffset As Integer
        Private mv_MakerNotesAbsolutOffset As UInt32

#If False Then ' repeat: declared in another file of this class
        Protected mv_Tags() As IFDTag = {}
#End If
#If False Then ' repeat: declared in another file of this class
        Protected mv_Name As String = ""
#End If
        Protected mv_IFDStart As UInt32 = 0L
        'used only for TIFF files
        ''' <summary>Image Strips (Blocks). One Strip for each BYTE_COUNTS</summary>
#If False Then ' repeat: declared in another file of this class
        Private mv_Strips() As Binary = {}
#End If
        Private mv_RowsPerStrip As Integer = 0
        ''' <summary>Image Tiles (Blocks). One Tile for each BYTE_COUNTS in each Tile.</summary>
#If False Then ' repeat: declared in another file of this class
        Private mv_Tiles() As Binary = {}
#End If
        Private mv_RowsPerTile As Integer
        Private mv_ColsPerTile As Integer
        ''' <summary>Only for New Tiff Subfile Type 1 and Old Tiff Subfile Type 2 with JPEG compression. Thumbnail place holder when JPEGInterchangeFormat and JPEGInterchangeFormatLength do not exist JPEG_Thumbnail = Nothing</summary>
        Private mv_JPEGThumbnail As Binary = Nothing

        ''' <summary>last error</summary>
        Protected mv_oErr As ErrorSingle
        ''' <summary>different errors count</summary>
        Protected mv_ErrCount As Integer = 0
#If False Then ' repeat: declared in another file of this class
        Private mv_ID As New Binary(Nothing, Nothing, "", BinaryCharSet.Default, -1)
#End If

        ''' <summary>
        ''' This IFD stores information about Maker Notes.
        ''' On Save, IFD must have the header exactly as in the original file.
        ''' For tags having Binary as value type, mv_nValue = (count * format size).
        ''' </summary>
        Private mv_IsMakerNotes As Boolean = False
        ''' <summary>Only for Makers Notes to specify the byte order : "M" or "I"</summary>
        Private mv_LocalByteOrder As String = Nothing
        ''' <summary>If True, the values of the IFDTag(s) are relative to the beginning of the file; if False, the values of the IFDTag(s) are relative to the beginning of the Binary bytes</summary>
        Private _bAbsoluteAddress As Boolean = True
        Private _PageNr As Integer
        Protected _ChildIFDStart As UInt32

        Friend Shared WithEvents _LocalizationBase As LanguageResourceBase
        Protected Shared _CurrentCultureName As String
        Private Shared ReadOnly _ResourceClassName As String = ""
        Protected Shared _Resources() As String = InitializeResources()

#End Region

#Region "IFD Properties"

        Public Property PageNr As Integer
            Get
                Return _PageNr
            End Get
            Set(value As Integer)
                _PageNr = value
            End Set
        End Property

#End Region

#Region "Error Properties and Methods"

        ''' <summary>Last error occurred</summary>
        ''' <param name="ex"></param>
        Protected Function SetError(ex As ErrorSingle) As Boolean
            mv_oErr = ex : mv_ErrCount += 1 : Return True
        End Function

#End Region

#Region "Constructors/Destructor"

        Public Sub New()
            Me.PageNr = -1
        End Sub

        Public Sub New(ByVal oParentContainer As TiffContainer, ByVal oParent As Object, Optional ByVal Name As String = "")
            Me.PageNr = -1
            Root = oParentContainer
            Select Case True
                Case TypeOf oParent Is Tiff : Case TypeOf oParent Is IFD : Case TypeOf oParent Is IFDTag : Case TypeOf oParent Is MakerNotes
                Case Else : Root.Error.Raise(-2147221404, _Resources(0), "", Name & ";" & TypeName(oParent))
            End Select
            Me.Parent = oParent : mv_Name = Name
        End Sub

        Public Sub New(ByVal Name As String)
            Me.PageNr = -1 : mv_Name = Name
        End Sub

#End Region

    End Class

End Namespace
