Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports WPImage
Imports RenraRia
Imports RenraRia.Routinen.AuthenticodeTools
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Dialog.Controls
Imports RenraRia.Picture.Icon
Imports RenraRia.Picture.Metadata
Imports RenraRia.Picture.XMP
Imports RenraRia.Routinen.ArrayTools
Imports RenraRia.Routinen.Math
Imports RenraRia.Routinen.MIME
Imports RenraRia.Routinen.Windows.SHAppBarMessage
Imports RenraRia.Security.Cryptography
Imports RenraRia.Win32.mciwin32
Imports RenraRia.Win32.Windows.Commctrl
Imports RenraRia.Win32.Windows

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#If False Then ' repeat: declared in another file of this class (calls dgw, which no file holds)
    Private Sub ImageView_ImageChanged(ByVal sender As Object, ByVal e As WPImage.WPImageEventArgs) Handles ImageView.ImageChanged
        dgw()
    End Sub
#End If

#Region "Events"

    ''' <summary>
    ''' Flag values are powers of two so they can be combined. For example, Exif Or XMP gives 5, and
    ''' Nothing (0) means no change.
    ''' </summary>
    <Flags()>
    Public Enum ChangeType
        [Nothing] = 0
        Exif = 1
        IPTC = 2
        XMP = 4
    End Enum

    Public Enum ResizeType
        DiagonaleDefault
        WidthDefault
        HeigthDefault
    End Enum

    Public Delegate Sub DataChangedEventHandler(ByVal sender As ViewPicture, ByVal Type As ViewPicture.ChangeType)
    Public Delegate Sub FocusChangeEventHandler(ByVal Key As Windows.Forms.Keys)
    Public Delegate Sub IsDirtyEventHandler(ByVal sender As ViewPicture, ByVal Type As ViewPicture.ChangeType)

    Public Delegate Sub ShowViewEventHandler(e As Boolean)
    Private Delegate Sub ImageChangedEventHandler(e As Boolean)
    Private Delegate Sub ToggleEventHandler(e As Boolean)
    Private Delegate Sub StatusTextChangedEventHandler(Text As String)
    Private Delegate Sub SetImageEventHandler(NewImage As Image)

#End Region

    ''' <summary>
    ''' Entries of the page combo box tscImagePage. Type decides whether the page-selection code
    ''' shows a page of the file or builds an anaglyph. ImageNo is the page index, and a negative
    ''' value makes that code show nothing.
    ''' </summary>
    Private Class PictureListItem
        Inherits WPListItem

        Enum ItemType
            Picture
            SpezializeColorAnaglyph
            OptimizedColorAnaglyph
            HalfColorAnaglyph
            ColorAnaglyph
            GrayAnaglyph
            RBAnaglyph
        End Enum

        Property Type As ItemType = ItemType.Picture
        Property ImageNo As Integer = -1

        ''' <summary>
        ''' The text becomes the item's Value. The backing fields are set directly, so the property
        ''' defaults of Picture and -1 are replaced by the arguments.
        ''' </summary>
        Sub New(ByVal Text As String, ByVal Type As ItemType, Optional ByVal No As Integer = -1)
            MyBase.New
            Value() = Text
            _Type = Type
            _ImageNo = No
        End Sub
    End Class

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so inserting one shifts every later value.
    ''' The literal indexes the page code passes to _Resources line up with them: 1 is
    ''' StatusTextWithAspect, 12 is TitleView3D, 13 is MsgBoxErrorLoadingIndividualImages and 14 is
    ''' MsgBoxErrorLoadingImage.
    ''' </summary>
    Public Enum ResourceIndex
        MsgBoxImageLoadImpossible
        StatusTextWithAspect
        ComboBoxImageDataItem
        _3DSpecialColorAnaglyph
        _3DOptimizeColorAnaglyph
        _3DHalfColorAnaglyph
        _3DColorAnaglyph
        _3DGrayAnaglyph
        _3DRealAnaglyph
        MsgBoxErrorPixelFormatConvert
        MsgBoxQuestionSectionSelectionDeleteTitle
        MsgBoxQuestionSectionSelectionDelete
        TitleView3D
        MsgBoxErrorLoadingIndividualImages
        MsgBoxErrorLoadingImage
        IxteRioReflectAFAreas
        TitleDisplayInformation
        SaveFailed
        SetTargetFolderExport
    End Enum

    ''' <summary>
    ''' A read-only overlay that draws only text labels for an MWGRegion beside a parent figure, not
    ''' the region outline. Selection and visibility are forwarded to the parent figure. The labels
    ''' are rebuilt whenever the region raises Update.
    ''' </summary>
    Public Class MWGFigureItem
        Inherits FigureItem

        ''' <summary>
        ''' WithEvents lets _Region_Update handle this region's Update event. Assigning another
        ''' region moves the subscription to it.
        ''' </summary>
        Protected WithEvents _Region As MWGRegion
        Protected _FigureParent As FigureItem
        ''' <summary>
        ''' Label 0 is always the name label, even when its text is empty. The description label is
        ''' chained below it, and the barcode label below the last label added.
        ''' </summary>
        Protected _LabelFigures As New List(Of LabelFigure)
        ''' <summary>
        ''' Called after labels or pens change, so the owner can redraw. It may be Nothing.
        ''' </summary>
        Protected _UpdateMethod As System.Action
        Protected _Form As ViewPicture

        ''' <summary>
        ''' The label colour is the foreground colour of the form pen that matches the region type.
        ''' Each of those pens must have a HatchBrush, or the CType throws InvalidCastException.
        ''' </summary>
        Public Sub New(ByVal Form As ViewPicture, ByVal FigureParent As FigureItem, ByVal Region As MWGRegion, ByVal Name As String, ByVal UpdateMethod As System.Action)
            _Region = Region
            _FigureParent = FigureParent
            _Name = Name
            _UpdateMethod = UpdateMethod
            _Form = Form

            Dim FaceColor As Color
            Select Case _Region.Type
                Case MWGRegionType.[Nothing]
                    FaceColor = CType(Form._RegionPenMWG.Brush, HatchBrush).ForegroundColor
                Case MWGRegionType.Face
                    FaceColor = CType(Form._FacePenMWG.Brush, HatchBrush).ForegroundColor
                Case MWGRegionType.Pet
                    FaceColor = CType(Form._PetPenMWG.Brush, HatchBrush).ForegroundColor
                Case MWGRegionType.BarCode
                    FaceColor = CType(Form._BarCodePen.Brush, HatchBrush).ForegroundColor
                Case MWGRegionType.Focus
                    ' Region.Data must hold an AFData for focus regions. Every branch below leaves
                    ' the constructor with Exit Sub, so focus regions get a colour but no labels.
                    Dim AFTag As RenraRia.Picture.Tiff.AFData = Region.Data
                    ' Select Case True takes the first case whose expression is True, so
                    ' Preference is tested before Active. For example, Preference False and Active
                    ' True gives the colour of _AFGoodPen.
                    Select Case True
                        Case AFTag.Preference
                            If AFTag.Active Then
                                Dim fBrush As Brush = Form._AFPreDefinedGoodPen.Brush
                                FaceColor = CType(fBrush, HatchBrush).ForegroundColor
                                Exit Sub
                            Else
                                FaceColor = CType(Form._AFPreDefinedBadPen.Brush, HatchBrush).ForegroundColor
                                Exit Sub
                            End If
                        Case AFTag.Active
                            FaceColor = CType(Form._AFGoodPen.Brush, HatchBrush).ForegroundColor
                            Exit Sub
                        Case Else
                            ' Neither flag is set, so a half-transparent white (alpha 128) is
                            ' used.
                            FaceColor = Color.FromArgb(128, Color.White)
                            Exit Sub
                    End Select
                Case Else
                    FaceColor = CType(Form._RegionPenMWG.Brush, HatchBrush).ForegroundColor
            End Select

            'Label1
            If String.IsNullOrEmpty(Region.Name) = False Then
                ' The name label is added even with an empty name. This keeps index 0 filled for
                ' the description label to chain to.
                _LabelFigures.Add(New WPImage.LabelFigure(FigureParent, Region.Name, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, Name & " Name", WPImage.LabelFigure.posLabel.Down))
            Else
                _LabelFigures.Add(New WPImage.LabelFigure(FigureParent, "", FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, Name & " Name", WPImage.LabelFigure.posLabel.Down))
            End If
            ' Dark text on translucent white (alpha 120), placed below the name label.
            If String.IsNullOrEmpty(Region.Description) = False Then _LabelFigures.Add(New WPImage.LabelFigure(_LabelFigures(0), Region.Description, Color.Black, color.FromArgb(120, Color.White), "Tahoma", 10, Name & String.Empty, LabelFigure.posLabel.Down))
            ' Attached to the last label so far. It therefore sits below the description when
            ' there is one, and otherwise below the name.
            If String.IsNullOrEmpty(Region.BarCodeValue) = False Then _LabelFigures.Add(New WPImage.LabelFigure(_LabelFigures(_LabelFigures.Count - 1), Region.BarCodeValue, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, Name & String.Empty, LabelFigure.posLabel.Down))

            'Label2
            If String.IsNullOrEmpty(Region.Title) = False Then _LabelFigures.Add(New WPImage.LabelFigure(FigureParent, Region.Title, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, Name & String.Empty, LabelFigure.posLabel.Up))
        End Sub

        ''' <summary>
        ''' Builds a fresh item from the same form, parent, region and callback. Its labels are
        ''' rebuilt from the region, and it also subscribes to that region's Update event.
        ''' </summary>
        Public Overrides Function Clone() As FigureItem
            Return New MWGFigureItem(_Form, _FigureParent, _Region, _Name, _UpdateMethod)
        End Function

        ''' <summary>
        ''' Always False, so hit testing never picks the labels. Interaction goes through the parent
        ''' figure.
        ''' </summary>
        Public Overrides Function ContainsPoint(ByVal p As Point) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Labels are drawn only while the parent is visible and the element shows full figures.
        ''' </summary>
        Public Overrides Sub DrawFigure(ByVal Element As WPImage, ByVal g As Graphics)
            If Visible = False Then Exit Sub
            If Element.FullFigureView = False Then Exit Sub

            ' k is 0, so the loop draws every label.
            Dim k As Integer = 0

            For j As Integer = k To _LabelFigures.Count - 1
                _LabelFigures(j).DrawFigure(Element, g)
            Next
        End Sub

        ''' <summary>
        ''' Unlike DrawFigure, this does not check FullFigureView, so selected labels appear even
        ''' when full figure view is off.
        ''' </summary>
        Public Overrides Sub DrawSelectedFigure(ByVal Element As WPImage, ByVal g As Graphics, ByVal SelectBrush As Brush, ByVal posAdd As Integer)
            If Visible = False Then Exit Sub
            For j As Integer = 0 To _LabelFigures.Count - 1
                _LabelFigures(j).DrawSelectedFigure(Element, g, SelectBrush, posAdd)
            Next
        End Sub

        ''' <summary>
        ''' Ignored, because the labels are positioned from their parent figure.
        ''' </summary>
        Public Overrides Sub Rotate(ByVal Size As SizeF, ByVal iRotateAdd As Integer)
            Exit Sub
        End Sub

        Public ReadOnly Property Region As MWGRegion
            Get
                Return _Region
            End Get
        End Property

        Public ReadOnly Property ParentFigure As FigureItem
            Get
                Return _FigureParent
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the labels and also sets the parent figure's pen to match the region type. The
        ''' Type argument is not used, so every kind of update does the same rebuild.
        ''' </summary>
        Private Sub _Region_Update(sender As MWGRegion, Type As MWGRegion.UpdateType) Handles _Region.Update
            _LabelFigures.Clear()

            Dim FaceColor As Color
            Select Case _Region.Type
                Case MWGRegionType.[Nothing]
                    FaceColor = CType(_Form._RegionPenMWG.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._RegionPenMWG
                Case MWGRegionType.Face
                    FaceColor = CType(_Form._FacePenMWG.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._FacePenMWG
                Case MWGRegionType.Pet
                    FaceColor = CType(_Form._PetPenMWG.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._PetPenMWG
                Case MWGRegionType.BarCode
                    FaceColor = CType(_Form._BarCodePen.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._BarCodePen
                Case MWGRegionType.Focus
                    ' The predefined-good pen is set first and then replaced by the Select Case
                    ' below when the flags call for another pen.
                    FaceColor = CType(_Form._AFPreDefinedGoodPen.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._AFPreDefinedGoodPen
                    Dim AFTag As RenraRia.Picture.Tiff.AFData = Region.Data
                    Select Case True
                        Case AFTag.Preference
                            If AFTag.Active Then
                                Dim fBrush As Brush = CType(_Form._AFPreDefinedGoodPen.Brush, HatchBrush)
                                FaceColor = CType(fBrush, HatchBrush).ForegroundColor
                                _FigureParent.Pen = _Form._AFPreDefinedGoodPen
                            Else
                                FaceColor = CType(_Form._AFPreDefinedBadPen.Brush, HatchBrush).ForegroundColor
                                _FigureParent.Pen = _Form._AFPreDefinedBadPen
                            End If
                        Case AFTag.Active
                            FaceColor = CType(_Form._AFGoodPen.Brush, HatchBrush).ForegroundColor
                            _FigureParent.Pen = _Form._AFGoodPen
                        Case Else
                            FaceColor = Color.FromArgb(128, Color.White)
                            ' Neither flag is set, so a new pen with half-transparent white is
                            ' created on each update.
                            _FigureParent.Pen = New Pen(Color.FromArgb(128, Color.White))
                    End Select
                    ' Focus regions fire the callback and return before any label is built, so
                    ' their label list stays empty.
                    If _UpdateMethod IsNot Nothing Then _UpdateMethod.Invoke()
                    Exit Sub
                Case Else
                    FaceColor = CType(_Form._RegionPenMWG.Brush, HatchBrush).ForegroundColor
                    _FigureParent.Pen = _Form._RegionPenMWG
            End Select

            'Label1
            If String.IsNullOrEmpty(Region.Name) = False Then
                _LabelFigures.Add(New WPImage.LabelFigure(_FigureParent, Region.Name, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, _Name & " Name", WPImage.LabelFigure.posLabel.Down))
            Else
                _LabelFigures.Add(New WPImage.LabelFigure(_FigureParent, "", FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, _Name & " Name", WPImage.LabelFigure.posLabel.Down))
            End If
            If String.IsNullOrEmpty(Region.Description) = False Then _LabelFigures.Add(New WPImage.LabelFigure(_LabelFigures(0), Region.Description, Color.Black, Color.FromArgb(120, Color.White), "Tahoma", 10, _Name & String.Empty, LabelFigure.posLabel.Down))
            If String.IsNullOrEmpty(Region.BarCodeValue) = False Then _LabelFigures.Add(New WPImage.LabelFigure(_LabelFigures(_LabelFigures.Count - 1), Region.BarCodeValue, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, _Name & String.Empty, LabelFigure.posLabel.Down))

            'Label2
            If String.IsNullOrEmpty(Region.Title) = False Then _LabelFigures.Add(New WPImage.LabelFigure(_FigureParent, Region.Title, FaceColor, Color.FromArgb(192, Color.Black), "Tahoma", 10, _Name & String.Empty, LabelFigure.posLabel.Up))

            ' Fired after the label list has been rebuilt, so a redraw sees the new labels.
            If _UpdateMethod IsNot Nothing Then _UpdateMethod.Invoke()
        End Sub

        ''' <summary>
        ''' Always True; assigned values are dropped.
        ''' </summary>
        Public Overrides Property [ReadOnly] As Boolean
            Get
                Return True
            End Get
            Set(value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' With a parent, its selection is the one reported. The setter writes both the parent and
        ''' the local field, so the local value is used only when there is no parent.
        ''' </summary>
        Public Overrides Property Selected() As Boolean
            Get
                If _FigureParent Is Nothing Then Return _Selected
                Return _FigureParent.Selected
            End Get
            Set(ByVal value As Boolean)
                If _FigureParent IsNot Nothing Then _FigureParent.Selected = value
                _Selected = value
            End Set
        End Property

        Public Overrides Property Visible() As Boolean
            Get
                ' With no parent the access throws, and the getter reports the item as not
                ' visible.
                Try
                    Return _FigureParent.Visible
                Catch
                    Return False
                End Try
            End Get
            Set(ByVal value As Boolean)
                ' Without a parent the value is dropped, and the getter keeps returning False.
                If _FigureParent IsNot Nothing Then _FigureParent.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' A selected item draws its labels in selected style regardless of FullFigureView. An
        ''' unselected one draws normal labels only in full figure view.
        ''' </summary>
        Public Overrides Sub DrawAutoSelectFigure(ByVal Element As WPImage, ByVal g As Graphics, ByVal SelectBrush As Brush, ByVal posAdd As Integer)
            If Visible = False Then Exit Sub

            If Selected Then
                For j As Integer = 0 To _LabelFigures.Count - 1
                    _LabelFigures(j).DrawSelectedFigure(Element, g, SelectBrush, posAdd)
                Next
            Else
                If Element.FullFigureView = False Then Exit Sub

                For j As Integer = 0 To _LabelFigures.Count - 1
                    _LabelFigures(j).DrawFigure(Element, g)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Nothing is released here. The labels stay in the list until the next region update
        ''' clears it.
        ''' </summary>
        Public Overrides Sub ClearMemory()
        End Sub

        ''' <summary>
        ''' The result is the union of every label's drawing region. It starts empty, so an item
        ''' without labels (for example a focus region) returns an empty region.
        ''' </summary>
        Public Overrides Function DrawingRegion(ByVal Element As WPImage, ByVal g As Graphics) As System.Drawing.Region
            Dim rgnLabel As New System.Drawing.Region
            rgnLabel.MakeEmpty()

            If _LabelFigures Is Nothing = False Then
                If _LabelFigures.Count > 0 Then
                    For i As Integer = 0 To _LabelFigures.Count - 1
                        rgnLabel.Union(_LabelFigures(i).DrawingRegion(Element, g))
                    Next
                End If
            End If

            Return rgnLabel
        End Function
    End Class

End Class
