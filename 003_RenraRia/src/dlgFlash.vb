' Edits the Exif Flash tag of a Tiff through five combo boxes. The constructor attaches the Tiff
' and then calls LoadInfos, which splits the stored Flash value into bit fields and selects the
' matching combo entries. If there is no Exif IFD, LoadInfos disables OK, Delete and all five
' combos instead. OK packs the selections back into one integer with ReturnValues and adds it as
' the Flash tag, Delete removes Flash and FlashEnergy, and every button sets DialogResult before
' closing.
Imports System.ComponentModel
Imports System.Math
Imports System.Windows.Forms
Imports RenraRia.Picture

Public Class dlgFlash
    Private _oTiff As Tiff = Nothing

    ''' <summary>
    ''' The Tiff must be stored before LoadInfos runs, because LoadInfos reads it.
    ''' </summary>
    Sub New(ByVal tiff As Tiff)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        ' Attach Tiff
        _oTiff = tiff

        ' Populate Dialog
        LoadInfos()

    End Sub

    ' Handlers
    Private Sub btnOK_click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim ifdExif = _oTiff.GetIFDByDef(IFDPos.ExifIFD)
        If ifdExif IsNot Nothing Then
            ' The value is built fresh from the current combo selections, not from the tag read at
            ' load time.
            ifdExif.TagAdd(ExifTag.Flash, ReturnValues(), TIFF_IFDType.Unknown)
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnDelete_click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim ifdExif = _oTiff.GetIFDByDef(IFDPos.ExifIFD)

        If ifdExif IsNot Nothing Then
            ifdExif.TagDelete(ExifTag.Flash)
            ifdExif.TagDelete(ExifTag.FlashEnergy)
        End If
        ' Deleting also reports OK, so the caller treats it as a change.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub LoadInfos()

        Dim _iExif As IFD = Nothing
        If _oTiff IsNot Nothing Then
            _iExif = _oTiff.GetIFDByDef(IFDPos.ExifIFD)
        End If

        If _iExif Is Nothing Then
            btnOk.Enabled = False
            btnDelete.Enabled = False
            cmbFlash.Enabled = False
            cmbMeasureFlash.Enabled = False
            cmbMode.Enabled = False
            cmbReady.Enabled = False
            cmbRedEye.Enabled = False
        Else

            Dim _oFlash As IFDTag

            _oFlash = _iExif.Tag(ExifTag.Flash)
            ' Without a Flash tag, every combo shows its first entry.
            Select Case _oFlash Is Nothing
                Case True
                    cmbFlash.SelectedIndex = 0
                    cmbMeasureFlash.SelectedIndex = 0
                    cmbMode.SelectedIndex = 0
                    cmbReady.SelectedIndex = 0
                    cmbRedEye.SelectedIndex = 0
                Case Else
                    Dim flash = CInt(_oFlash.Value)

                    cmbFlash.SelectedIndex = flash And &H1
                    ' Bits 1–2 hold the return field, and only the values 0, 2 and 3 have combo
                    ' entries. A value of 1 leaves the selection unchanged. For example, flash =
                    ' &H19 gives cmbFlash 1, measure index 0, cmbMode 3, cmbReady 1 and cmbRedEye
                    ' 0.
                    Select Case (flash And &H6) >> 1
                        Case &H0
                            cmbMeasureFlash.SelectedIndex = 0
                        Case &H2
                            cmbMeasureFlash.SelectedIndex = 1
                        Case &H3
                            cmbMeasureFlash.SelectedIndex = 2
                    End Select
                    cmbMode.SelectedIndex = (flash And &H18) >> 3
                    ' The order is inverted here: a set bit 5 selects entry 0.
                    Select Case CBool(flash And &H20)
                        Case True
                            cmbReady.SelectedIndex = 0
                        Case Else
                            cmbReady.SelectedIndex = 1
                    End Select
                    Select Case CBool(flash And &H40)
                        Case True
                            cmbRedEye.SelectedIndex = 1
                        Case Else
                            cmbRedEye.SelectedIndex = 0
                    End Select
            End Select
        End If
    End Sub

    Private Function ReturnValues() As Integer

        Dim ppVal As Integer

        ppVal = cmbFlash.SelectedIndex
        ' Mirrors LoadInfos: index 1 writes field value 2 and index 2 writes 3 into bits 1–2.
        Select Case cmbMeasureFlash.SelectedIndex
            Case 0
            Case 1
                ppVal = ppVal Or (2 << 1)
            Case 2
                ppVal = ppVal Or (3 << 1)
        End Select
        ppVal = ppVal Or (cmbMode.SelectedIndex << 3)
        ' Entry 0 sets bit 5, which matches the inverted mapping used when loading.
        Select Case cmbReady.SelectedIndex
            Case 0
                ppVal = ppVal Or (&H1 << 5)
            Case 1
        End Select
        Select Case cmbRedEye.SelectedIndex
            Case 0
            Case 1
                ppVal = ppVal Or (&H1 << 6)
        End Select

        Return ppVal
    End Function

End Class
