' Describes one batch step that copies a value between an IPTC component and an Exif tag, in the
' direction given by Direction. Save writes the fields as a '}'-separated line starting with U.
' Load parses such a line back into the same instance and returns Nothing when it cannot read it.
' The read and write flags tell the caller which metadata block each direction reads from and
' writes to, and every item shows fixed list colors.
Option Explicit On
Option Strict On
Option Infer Off

Imports Batch
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Picture

Namespace Batch
''' <summary>
''' Transfer defines an IPTC or EXIF tag to be transferred and copied or moved to exif or IPTC.
''' </summary>
Public Class Transfer : Implements BatchListItem, ColorListItem

    ''' <summary>
    ''' An IPTC component (tag + recordnumber).
    ''' </summary>
    Public IPTC As String = ""

    ''' <summary>
    ''' An EXIF tag and subdirectory.
    ''' </summary>
    Public EXIF As String = ""

    ''' <summary>
    ''' Defines the direction of the transfer, IPTC to EXIF or EXIF to IPTC.
    ''' </summary>
    Public Direction As Direction = Direction.NoAction
    ''' <summary>
    ''' Load maps index 0 to ToExif and index 1 to ToIPTC; Save and ToString index this table by the
    ''' Direction's integer value.
    ''' </summary>
    Private Shared _sDirection() As String = {"#ļȡ", "#ľȡ"}
    ''' <summary>
    ''' Defines the position of an array. Only valid for <see cref="Direction.ToExif"/>.
    ''' </summary>
    Public IPTCArrayPos As Integer = -1

    ''' <summary>
    ''' Defines the position of an array. Only valid for <see cref="Direction.ToIPTC"/>
    ''' </summary>
    Public ExifArrayPos As Integer = -1

#Region "File"

    ''' <summary>
    ''' The array position is shown, wrapped as ')n(', only for the side being read; for example,
    ''' IPTCArrayPos 2 with ToExif puts ')2(' after the IPTC name and nothing after EXIF.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "LŔɗ́Я" & IPTC & _
        CStr(IIf(Direction = Batch.Direction.ToExif, IIf(IPTCArrayPos < 0, "", ")" & IPTCArrayPos.ToString & "("), "")) & _
        _sDirection(CInt(Direction)) & _
        "@ŜɊ̈́Я" & _
        CStr(IIf(Direction = Batch.Direction.ToIPTC, IIf(ExifArrayPos < 0, "", ")" & ExifArrayPos.ToString & "("), "")) & _
        EXIF
    End Function

    ''' <summary>
    ''' Needs at least four parts beginning with U; for example, 'U}a}t}b}3}-1', where t is the
    ''' first direction token, gives IPTC a, ToExif, EXIF b, IPTCArrayPos 3 and ExifArrayPos -1.
    ''' </summary>
    Public Function Load(ByVal x As String) As BatchListItem Implements BatchListItem.Load
        If String.IsNullOrEmpty(x) Then Return Nothing

        Dim yy As String() = x.Split("}"c)
        If yy.Length < 4 Then Return Nothing
        Select Case yy(0)
            Case "U"
            Case Else : Return Nothing
        End Select

        IPTC = yy(1)
        Select Case yy(2)
            Case _sDirection(0) : Direction = Batch.Direction.ToExif
            Case _sDirection(1) : Direction = Batch.Direction.ToIPTC
            ' An unknown token leaves the item as NoAction instead of failing the load.
            Case Else : Direction = Batch.Direction.NoAction
        End Select

        EXIF = yy(3)

        ' With five parts or fewer both positions become -1, and a non-numeric part resets only
        ' its own position.
        If yy.Length > 5 Then
            If Not Integer.TryParse(yy(4), IPTCArrayPos) Then
                IPTCArrayPos = -1
            End If
            If Not Integer.TryParse(yy(5), ExifArrayPos) Then
                ExifArrayPos = -1
            End If
        Else
            IPTCArrayPos = -1
            ExifArrayPos = -1
        End If

        Load = Me
    End Function

    ''' <summary>
    ''' Always writes six parts, so a saved line reloads with both array positions.
    ''' </summary>
    Public Function [Save]() As String Implements BatchListItem.Save
        Return "U}" & IPTC & _
        "}" & _sDirection(CInt(Direction)) & _
        "}" & EXIF & _
        "}" & IPTCArrayPos.ToString & _
        "}" & ExifArrayPos.ToString
    End Function

#End Region

    ''' <summary>
    ''' ToExif reads IPTC and writes Exif, ToIPTC does the reverse, and XMP is never touched;
    ''' NoAction makes every flag False.
    ''' </summary>
    Public Function ExifWrite() As Boolean Implements BatchListItem.ExifWrite

        Return Direction = Batch.Direction.ToExif
    End Function

    Public Function IPTCWrite() As Boolean Implements BatchListItem.IPTCWrite

        Return Direction = Batch.Direction.ToIPTC
    End Function

    Public Function XMPWrite() As Boolean Implements BatchListItem.XMPWrite

        Return False
    End Function

    Public Function ExifRead() As Boolean Implements BatchListItem.ExifRead

        Return Direction = Batch.Direction.ToIPTC

    End Function

    Public Function IPTCRead() As Boolean Implements BatchListItem.IPTCRead

        Return Direction = Batch.Direction.ToExif
    End Function

    Public Function XMPRead() As Boolean Implements BatchListItem.XMPRead

        Return False
    End Function

    Public Function Write() As Boolean Implements BatchListItem.Write

        ' Returning Nothing from a Boolean function yields False.
        Return Nothing
    End Function

    Public Function IPTCVariable() As String Implements BatchListItem.IPTCVariable

        Return IPTC
    End Function

#Region "Colors"

    ''' <summary>
    ''' The colors are fixed, and each setter discards its value.
    ''' </summary>
    Public Property BackColor As System.Drawing.Color Implements ColorListItem.BackColor
        Get
            Return System.Drawing.Color.LightGreen
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Property ForeColor As System.Drawing.Color Implements ColorListItem.ForeColor
        Get
            Return System.Drawing.Color.Black
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Property SelectedBackColor As System.Drawing.Color Implements ColorListItem.SelectedBackColor
        Get
            Return System.Drawing.Color.GreenYellow
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Property SelectedForeColor As System.Drawing.Color Implements ColorListItem.SelectedForeColor
        Get
            Return System.Drawing.Color.Black
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    ''' <summary>
    ''' Set through BatchListItem.Index; the class only stores the value.
    ''' </summary>
    Private _Index As Integer
    Public Property Index() As Integer Implements BatchListItem.Index
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

#End Region

End Class
End Namespace
