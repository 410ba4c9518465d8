Option Strict On
Imports System.IO
Imports System.ComponentModel
Imports WPLanguages
Imports WPLanguages.clsWPLang
Imports WPPrintServices
Imports WPPrintServices.clsPrinters

Imports WPCoreFramework
Imports WPCoreFramework.CBase
Imports WPCoreFramework.CBase.clsProgramPaths
Imports WPCoreFramework.CModul
Imports MetaViewWMP

Imports WPCoreServices
Imports WPCoreServices.CImage
Imports WPCoreServices.CImage.ImageInfo
Imports WPCoreServices.CImage.Metadata

Imports WPDKLicens
Imports WPLicens

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    ''' <summary>
    ''' Started regelmässig um zu prüfen ob die Programm-INI noch vorhanden ist
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _LogINIHandler As IO.FileSystemWatcher


    Private Shared ReadOnly _ResourceClassName As String = "WPIPTC.frmWPIPTC"

    ''' <summary>
    ''' Funktion welche die entsprechende Stringresourcen aus dem SubProject zurückgibt
    ''' </summary>
    ''' <remarks>Muss deklariert werden!</remarks>
    Private Shared _Resources() As String = LoadResources()

    Public Shared Sub test()
        Static csi As String
        Static csl As Integer = 1

        If String.IsNullOrEmpty(csi) Then
            csi = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
        End If

        Using ocfdSelectPicture As New OpenFileDialog

            With ocfdSelectPicture
                .AddExtension = True
                .CheckFileExists = True
                .DefaultExt = ""
                .Filter = "Alle unterstützten Formate|*.*"
                .FilterIndex = csl
                .InitialDirectory = csi

                Select Case .ShowDialog()
                    Case DialogResult.OK

                End Select
            End With

        End Using

    End Sub

#Region "Properties"
    ''' <summary>
    '''   View des Carousel
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mv_FileView As Thumbnail.View
    Private WithEvents mv_Verbinder As clsDateiVerbinder
    Private WithEvents mv_BatchView As Batch.View
    Private WithEvents mv_SearchView As Search.Formular
    ''' <summary>
    ''' Handling zum Startdialog
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mv_ProgramStart As clsProgramStart
    ''' <summary>
    '''   Handling zum Dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _DlgStart As Begruessung

#End Region

End Class
