Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Picture
Imports RenraRia.Picture.Reader
Imports RenraRia.Picture.Writer

Namespace Batch
''' <summary>
''' A schema and attribute description for the <see cref="XMPParam"/> class.
''' </summary>
Public Class XMPParam
    ''' <summary>
    ''' Lists the types of information to be handled.
    ''' </summary>
    Public Types As New List(Of MetaType)
    ''' <summary>
    ''' Defines the IPTC to be treated.
    ''' </summary>
    Public IPTCTags As New List(Of IPTCApplicationTag)
    ''' <summary>
    ''' Defines the Exif that is to be handled.
    ''' </summary>
    Public ExifTags As New List(Of ExifTagInfo)
    ''' <summary>
    ''' Defines the contents (Ucs2) that are to be written.
    ''' </summary>
    Public XMPString As String = ""
    ''' <summary>
    ''' Displays the available XMP or defines the action for it.
    ''' </summary>
    Public Action As XMPAction = XMPAction.NoAction
    ''' <summary>
    ''' Register the presence of more than one XMP fragment or whether to write also more than one fragment.
    ''' </summary>
    Public MultiXMP As Boolean = False
    ''' <summary>
    ''' This field lists more than XMP found, a string for each fragment. A fragment is normally limit by a xpacket header and ending.
    ''' </summary>
    Public XMPList() As String = Nothing
End Class

End Namespace
