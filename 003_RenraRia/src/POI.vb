Imports AdvancedDialogs
Imports Accord.Vision.Detection
Imports RenraRia.Localization
Imports RenraRia.Generic
Imports RenraRia.Grid
Imports RenraRia.Initialization
Imports RenraRia.Controls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class POI
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is always disposed, even if disposing the
        ' designer components throws.
        Try
            ' components stays Nothing when the designer created no components. disposing is False
            ' on the finalizer path, where other managed objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnPOIEdit As System.Windows.Forms.Button
    Friend WithEvents btnSerialSet As ColorButton
    Friend WithEvents btnSearchSet As ColorButton
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider

    Protected _EscapeSequences As EscapeSequence()
    Protected _ActiveEscapeSequence As EscapeSequence

    ' Schlüssel der Einstellungen: Zeilenklick des Hauptfensters, gewählte Escape-Sequenz, Datei der eigenen POIs
    Private Const GridKeyToggleFullRowClick As String = "ToggleFullRowClick"
    Private Const ActiveEscapeKey As String = "POIEscapeSequence"
    Private Const ResEscapeSeqDescription As String = "UTF-8"
    Private Const Category_MyPOI_Name As String = "MyPOI"
    Private Const Key_MyPOI_FileName As String = "FileName"
    Private Const Key_TrackPoints_DefaultName As String = "MyPOI.txt"
    Private Const File_PointOfInterest_Folder As String = "POI"

    ' Ein POI, in dessen Umkreis ein Bild liegt, und sein Abstand; der nächste kommt zuerst.
    Private Class poiMatch
        Public ReadOnly Location As String
        Public ReadOnly Distance As Double

        Public Sub New(ByVal Location As String, ByVal Distance As Double)
            Me.Location = Location
            Me.Distance = Distance
        End Sub

        Public Shared Function Compare(ByVal x As poiMatch, ByVal y As poiMatch) As Integer
            Return x.Distance.CompareTo(y.Distance)
        End Function
    End Class

    ' Liest die Escape-Sequenzen (Zeichensätze) für die IPTC-Einträge, die der Dialog schreibt.
    Private Sub LoadEscapeSequences()
        _EscapeSequences = PictureInfo.ReadSequences()
    End Sub

    ' Färbt die Kopfzeilen der Abschnitte (Orte) der POI-Liste abwechselnd ein.
    Private Sub GenerateSectionColors()
        Dim Colors() As Color = {Color.SteelBlue, Color.SeaGreen, Color.Peru, Color.SlateGray, Color.IndianRed}
        For i As Integer = 0 To grdPOIList.Sections.Count - 1
            With grdPOIList.Sections(i).HeaderRow
                .BackColor = Colors(i Mod Colors.Length)
                .ForeColor = Color.White
            End With
        Next
    End Sub
    ''' <summary>
    ''' This is Shared, so every POI window uses the same localization base. Replacing it affects
    ''' all open instances.
    ''' </summary>
    Friend Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase
    ''' <summary>
    ''' This is Shared like _LocalizationBase, so its value is kept across instances and is not
    ''' reset when a new window is created.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    Private _BatchView As Batch.View
    Private _SearchView As Search.Formular

End Class
