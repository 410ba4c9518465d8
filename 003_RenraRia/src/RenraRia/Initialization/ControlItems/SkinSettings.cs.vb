' Persists and restores the layout of tool strips and split containers through INI sections, one
' settings class per control kind. ControlItem_ToolStrip detaches its strip from its original
' ToolStripPanel when constructed, and Load, RestoreDefault or MyToolStripManager.InsertToolStrip
' put it back into a panel. Save writes location, size, panel name, visibility and per-item state
' as separator-joined keys named after the control. Load reads the same keys back.
' ControlItem_SplitContainer snapshots the container's designer values in its constructor for
' RestoreDefault, and saves the splitter distance in a form that depends on FixedPanel and
' Orientation.
Imports RenraRia.Dialog

Namespace RenraRia.Initialization.ControlItems
    Public Class ControlItem_ToolStrip
        Inherits ControlItem
        ''' <summary>
        ''' Receives every InsertToolStrip call in this class, and only the second constructor
        ''' assigns it.
        ''' </summary>
        Protected mv_oContainer As MyToolStripManager = Nothing
        ''' <summary>
        ''' The panel that held the strip before Init removed it; its name is the fallback and
        ''' default target panel.
        ''' </summary>
        Protected mv_SrcParent As ToolStripPanel
        ''' <summary>
        ''' Per-item Available values and widths, recorded in Items order by Init, which
        ''' RestoreDefault reapplies by position.
        ''' </summary>
        Protected mv_ItemsVisible As New List(Of Boolean)
        Protected _ItemWidth As New List(Of Integer)

        Public Sub New(ByVal strip As ToolStrip)
            MyBase.New(strip)
            Init()
        End Sub

        Public Sub New(ByVal strip As ToolStrip, ByVal manager As MyToolStripManager)
            MyBase.New(strip)
            mv_oContainer = manager
            Init()
        End Sub

        ''' <summary>
        ''' Both constructors call this, so each new instance captures the designer state and leaves
        ''' the strip without a parent until it is inserted again.
        ''' </summary>
        Public Sub Init()
            ' Assumes the strip currently sits directly in a ToolStripPanel; any other parent
            ' makes the cast throw.
            mv_SrcParent = DirectCast(DirectCast(mv_oControl, ToolStrip).Parent, ToolStripPanel)
            mv_SrcParent.Controls.Remove(mv_oControl)
            With DirectCast(mv_oControl, ToolStrip)
                For Each i As ToolStripItem In .Items
                    mv_ItemsVisible.Add(i.Available)
                    _ItemWidth.Add(i.Width)
                Next
                .Parent = Nothing 'Nötig, um zu verhindern, dass GenerateBackgroundImageVistaBar den 'ParentBackColor' zieht
                ' Windows8 skins get the Win8 bar background and every other style gets the Vista
                ' bar.
                Select Case Skin.Skin.SkinStyle
                    Case Skin.Skin.SkinStyleMember.Windows8
                        Routinen.Graphics.GenerateBackgroundImageWin8Bar(mv_oControl, 2)
                    Case Else
                        Routinen.Graphics.GenerateBackgroundImageVistaBar(mv_oControl, 2)
                End Select
            End With
        End Sub

        Public Overrides Sub Load(ByVal section As INI.Section)
            Try
                With DirectCast(mv_oControl, ToolStrip)
                    ' A saved location key means earlier settings exist; without it the strip goes
                    ' to its source panel at the Tag or current position.
                    If section.KeyExists(.Name & GetToolStripLocationSuffix) Then
                        Dim loc As String = DirectCast(section.Key(.Name & GetToolStripLocationSuffix), INI.Key).Value
                        ' A missing value or one without the separator returns before
                        ' InsertToolStrip, so this call does not place the strip in a panel.
                        If String.IsNullOrEmpty(loc) OrElse Not loc.Contains(ControlAttributes.AttributeSeparator) Then
                            Return
                        End If
                        Dim pt As Point
                        Dim s() As String = Split(DirectCast(section.Key(.Name & GetToolStripLocationSuffix), INI.Key).Value, ControlAttributes.AttributeSeparator)
                        ' Example: "120" & separator & "25" gives Point(120, 25); non-numeric
                        ' parts fall back to the strip's current Location.
                        If s IsNot Nothing AndAlso s.Length >= 2 AndAlso IsNumeric(s(0)) AndAlso IsNumeric(s(1)) Then
                            pt = New Point(CInt(s(0)), CInt(s(1)))
                        Else
                            pt = mv_oControl.Location
                        End If
                        s = Nothing
                        Dim tmp2 As String = DirectCast(section.Key(.Name & GetToolStripVisibleSuffix), INI.Key).Value
                        If Not String.IsNullOrEmpty(tmp2) Then
                            ' Save writes CInt(Boolean), so "-1" or "0" arrives here; the integer
                            ' converts back so that any nonzero value means visible.
                            .Visible = CInt(tmp2)
                        End If
                        Dim TexteItem As String = section.KeyExt(.Name & GetToolStripTexteItemSuffix, ControlAttributes.AttributeSeparator)
                        Dim WidthItem As String = section.KeyExt(.Name & GetToolStripWidthItemSuffix, ControlAttributes.AttributeSeparator)
                        Try
                            Dim arr() As String = TexteItem.Split(","c)
                            Dim arrw() As String = WidthItem.Split(","c)
                            Dim o1 As IEnumerator = arr.GetEnumerator
                            Dim o2 As IEnumerator = arrw.GetEnumerator
                            ' Saved flags and widths pair with items purely by position, so
                            ' adding, removing or reordering items shifts every later entry onto
                            ' the wrong item.
                            For Each c As ToolStripItem In DirectCast(.Items, System.Collections.IEnumerable)
                                ' More items than saved flags stops the loop and leaves the rest
                                ' untouched; missing width entries only skip the resize.
                                If Not o1.MoveNext Then Exit For
                                c.Visible = CInt(CStr(o1.Current))
                                If Not o2.MoveNext Then Continue For
                                Dim w As String = CStr(o2.Current)
                                ' An empty width entry, which Save writes for non-combo items,
                                ' keeps the item's current width.
                                If Not String.IsNullOrEmpty(w) Then c.Size = New Size(CInt(w), c.Height)
                            Next
                        Catch
                        End Try
                        mv_oContainer.InsertToolStrip(section.KeyExt(.Name & GetToolStripPanelSuffix, mv_SrcParent.Name), DirectCast(mv_oControl, ToolStrip), pt)
                    Else
                        ' The Tag holds a default position as "x;y", e.g. "0;25" gives Point(0,
                        ' 25).
                        Dim attributes As String() = TryCast(DirectCast(mv_oControl, ToolStrip).Tag, String)?.Split(";"c)
                        If attributes IsNot Nothing AndAlso IsNumeric(attributes(0)) AndAlso IsNumeric(attributes(1)) Then
                            mv_oContainer.InsertToolStrip(mv_SrcParent.Name, DirectCast(mv_oControl, ToolStrip), New Point(CInt(attributes(0)), CInt(attributes(1))))
                        Else
                            mv_oContainer.InsertToolStrip(mv_SrcParent.Name, DirectCast(mv_oControl, ToolStrip), DirectCast(mv_oControl, ToolStrip).Location)
                        End If
                    End If
                End With
            Catch
            End Try
        End Sub

        Public Overrides Sub Save(ByVal section As INI.Section)
            With DirectCast(mv_oControl, ToolStrip)
                Dim tmp As Integer
                ' X values below 10 are saved as 0, e.g. a strip at X = 7 is stored as "0" &
                ' separator & Y, snapping it to the panel edge.
                If .Location.X >= 10 Then
                    tmp = .Location.X
                Else
                    tmp = 0
                End If
                section.Key(.Name & GetToolStripLocationSuffix) = tmp & ControlAttributes.AttributeSeparator & .Location.Y
                section.Key(.Name & GetToolStripSizeSuffix) = .Size.Width & ControlAttributes.AttributeSeparator & .Size.Height
                ' A strip without a parent makes .Parent.Name throw, and the source panel's name
                ' is stored instead.
                Try
                    section.Key(.Name & GetToolStripPanelSuffix) = .Parent.Name
                Catch
                    section.Key(.Name & GetToolStripPanelSuffix) = mv_SrcParent.Name
                End Try
                ' Stored as "-1" for visible and "0" for hidden.
                section.Key(.Name & GetToolStripVisibleSuffix) = CStr(CInt(.Visible))
                Dim TexteItems As New List(Of String)
                Dim WidthItems As New List(Of String)
                ' One entry per item is written for both lists, even empty ones, so that Load's
                ' positional pairing stays aligned.
                For Each ti As ToolStripItem In DirectCast(.Items, System.Collections.IEnumerable)
                    TexteItems.Add(CInt(ti.Available).ToString)
                    ' Only ToolStripWPComboBox items keep a width; other items size themselves
                    ' from their content.
                    If TypeOf ti Is ToolStripWPComboBox Then
                        WidthItems.Add(ti.Width)
                    Else
                        WidthItems.Add("")
                    End If
                Next
                section.Key(.Name & GetToolStripTexteItemSuffix) = Join(TexteItems.ToArray, ControlAttributes.AttributeSeparator)
                section.Key(.Name & GetToolStripWidthItemSuffix) = Join(WidthItems.ToArray, ControlAttributes.AttributeSeparator)
                TexteItems.Clear()
                WidthItems.Clear()
                TexteItems = Nothing
                WidthItems = Nothing
            End With
        End Sub

        ''' <summary>
        ''' Takes the strip out of whatever panel it is in now, so that RestoreDefault can insert it
        ''' again into the source panel.
        ''' </summary>
        Public Overrides Sub BeforeRestoreDefault()
            MyBase.BeforeRestoreDefault()
            With DirectCast(DirectCast(mv_oControl, ToolStrip).Parent, ToolStripPanel)
                .Controls.Remove(mv_oControl)
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            MyBase.RestoreDefault()
            Try
                With DirectCast(mv_oControl, ToolStrip)
                    Dim attributes As String() = TryCast(.Tag, String)?.Split(";"c)
                    ' Same Tag rule as Load: numeric "x;y" wins, otherwise the current Location is
                    ' kept.
                    If attributes IsNot Nothing AndAlso IsNumeric(attributes(0)) AndAlso IsNumeric(attributes(1)) Then
                        mv_oContainer.InsertToolStrip(mv_SrcParent.Name, DirectCast(mv_oControl, ToolStrip), New Point(CInt(attributes(0)), CInt(attributes(1))))
                    Else
                        mv_oContainer.InsertToolStrip(mv_SrcParent.Name, DirectCast(mv_oControl, ToolStrip), DirectCast(mv_oControl, ToolStrip).Location)
                    End If
                    ' Replays the Available values and widths that Init recorded, pairing them
                    ' with items by position.
                    Dim o1 As IEnumerator = DirectCast(mv_ItemsVisible.GetEnumerator, IEnumerator)
                    Dim o2 As IEnumerator = DirectCast(_ItemWidth.GetEnumerator, IEnumerator)
                    For Each c As ToolStripItem In .Items
                        If Not o1.MoveNext Then Exit For
                        c.Visible = CBool(o1.Current)
                        If Not o2.MoveNext Then Continue For
                        c.Width = CInt(o2.Current)
                    Next
                    ' The strip itself always ends up visible, whatever Load applied before.
                    .Visible = True
                End With
            Catch
            End Try
        End Sub
    End Class

    Public Class ControlItem_SplitContainer
        Inherits ControlItem
        ''' <summary>
        ''' Constructor snapshot of the designer layout; only RestoreDefault reads these fields.
        ''' </summary>
        Private mv_SplitterDistance As Integer
        Private mv_SrcPanel1Collapsed As Boolean = False
        Private mv_SrcPanel2Collapsed As Boolean = False
        Private mv_SrcIsSplitterFixed As Boolean = False
        Private mv_SrcFixedPanel As FixedPanel
        Private mv_SrcSplitterWidth As Integer
        Private mv_SrcOrientation As Orientation

        Public Sub New(ByVal container As SplitContainer)
            MyBase.New(container)
            With DirectCast(mv_oControl, SplitContainer)
                mv_SplitterDistance = .SplitterDistance
                mv_SrcPanel1Collapsed = .Panel1Collapsed
                mv_SrcPanel2Collapsed = .Panel2Collapsed
                mv_SrcIsSplitterFixed = .IsSplitterFixed
                mv_SrcFixedPanel = .FixedPanel
                mv_SrcSplitterWidth = .SplitterWidth
                mv_SrcOrientation = .Orientation
            End With
        End Sub

        Public Overrides Sub Load(ByVal section As INI.Section)
            With DirectCast(mv_oControl, SplitContainer)
                Try
                    ' Width, orientation, fixed flag, fixed panel and collapse states are applied
                    ' first because the splitter distance below is interpreted from the FixedPanel
                    ' and Orientation now on the control.
                    If section.KeyExists(.Name & GetSplitContainerSplitterWidthSuffix) Then
                        .SplitterWidth = CInt(DirectCast(section.Key(.Name & GetSplitContainerSplitterWidthSuffix), INI.Key).Value)
                    End If
                    If section.KeyExists(.Name & GetSplitContainerOrientationSuffix) Then
                        ' The saved value is the enum's numeric form, because CStr of an enum
                        ' yields its number, and it converts back here.
                        .Orientation = CInt(DirectCast(section.Key(.Name & GetSplitContainerOrientationSuffix), INI.Key).Value)
                    End If
                    If section.KeyExists(.Name & GetSplitContainerIsSplitterFixedSuffix) Then
                        .IsSplitterFixed = CBool(DirectCast(section.Key(.Name & GetSplitContainerIsSplitterFixedSuffix), INI.Key).Value)
                    End If
                    If section.KeyExists(.Name & GetSplitContainerFixedPanelSuffix) Then
                        .FixedPanel = CInt(DirectCast(section.Key(.Name & GetSplitContainerFixedPanelSuffix), INI.Key).Value)
                    End If
                    If section.KeyExists(.Name & GetSplitContainerPanel1CollapsedSuffix) Then
                        .Panel1Collapsed = CBool(DirectCast(section.Key(.Name & GetSplitContainerPanel1CollapsedSuffix), INI.Key).Value)
                    End If
                    If section.KeyExists(.Name & GetSplitContainerPanel2CollapsedSuffix) Then
                        .Panel2Collapsed = CBool(DirectCast(section.Key(.Name & GetSplitContainerPanel2CollapsedSuffix), INI.Key).Value)
                    End If
                    ' The distance is stored in three forms, and the branch that Save used must be
                    ' chosen again here, so both switch on the same properties.
                    Select Case .FixedPanel
                        Case FixedPanel.None
                            If section.KeyExists(.Name & GetSplitContainerSplitterDistanceSuffix) Then
                                Select Case .Orientation
                                    Case Orientation.Horizontal
                                        ' The stored value is a fraction scaled by 1,000,000.
                                        ' Example: 250000 on a container 600 high gives CInt(0.25
                                        ' * 600) = 150, so the split keeps its proportion when the
                                        ' size changes.
                                        .SplitterDistance = CInt((CDbl(DirectCast(section.Key(.Name & GetSplitContainerSplitterDistanceSuffix), INI.Key).Value) / 1000000) * .Height)
                                    Case Else
                                        .SplitterDistance = CInt((CDbl(DirectCast(section.Key(.Name & GetSplitContainerSplitterDistanceSuffix), INI.Key).Value) / 1000000) * .Width)
                                End Select
                            End If
                        ' With Panel1 fixed, the stored value is an absolute pixel distance,
                        ' applied only when the user may move the splitter.
                        Case FixedPanel.Panel1
                            If Not .IsSplitterFixed Then
                                ' This key is read without a KeyExists check; a missing key throws
                                ' into the outer Catch, after all other properties have already
                                ' been set.
                                .SplitterDistance = CInt(DirectCast(section.Key(.Name & GetSplitContainerSplitterDistanceSuffix), INI.Key).Value)
                            End If
                        Case FixedPanel.Panel2
                            Try
                                If Not .IsSplitterFixed Then
                                    ' With Panel2 fixed, the stored value is the space right of
                                    ' the splitter. Example: 300 stored and Width 1200 gives
                                    ' SplitterDistance 900.
                                    .SplitterDistance = .Width - CInt(DirectCast(section.Key(.Name & GetSplitContainerSplitterDistanceSuffix), INI.Key).Value)
                                End If
                            Catch
                            End Try
                    End Select
                Catch
                End Try
            End With
        End Sub

        Public Overrides Sub Save(ByVal section As INI.Section)
            MyBase.Save(section)
            With DirectCast(mv_oControl, SplitContainer)
                Select Case .FixedPanel
                    Case FixedPanel.None
                        Select Case .Orientation
                            Case Orientation.Horizontal
                                ' Example: distance 200 in a container 800 high stores (200 / 800)
                                ' * 1000000 = "250000".
                                section.Key(.Name & GetSplitContainerSplitterDistanceSuffix) = CStr(((.SplitterDistance / .Height) * 1000000))
                            Case Else
                                section.Key(.Name & GetSplitContainerSplitterDistanceSuffix) = CStr(((.SplitterDistance / .Width) * 1000000))
                        End Select
                    Case FixedPanel.Panel1
                        section.Key(.Name & GetSplitContainerSplitterDistanceSuffix) = CStr(.SplitterDistance)
                    Case FixedPanel.Panel2
                        ' Saved as distance from the right edge so that Panel2 keeps its size in
                        ' pixels when the container is wider on the next load.
                        section.Key(.Name & GetSplitContainerSplitterDistanceSuffix) = CStr(.Width - .SplitterDistance)
                End Select
                ' Booleans are written as CInt values, "-1" or "0", which CBool reads back in
                ' Load.
                section.Key(.Name & GetSplitContainerPanel1CollapsedSuffix) = CStr(CInt(.Panel1Collapsed))
                section.Key(.Name & GetSplitContainerPanel2CollapsedSuffix) = CStr(CInt(.Panel2Collapsed))
                section.Key(.Name & GetSplitContainerIsSplitterFixedSuffix) = CStr(CInt(.IsSplitterFixed))
                section.Key(.Name & GetSplitContainerFixedPanelSuffix) = CStr(.FixedPanel)
                section.Key(.Name & GetSplitContainerSplitterWidthSuffix) = CStr(.SplitterWidth)
                section.Key(.Name & GetSplitContainerOrientationSuffix) = CStr(.Orientation)
            End With
        End Sub

        Public Overrides Sub RestoreDefault()
            MyBase.RestoreDefault()
            With DirectCast(mv_oControl, SplitContainer)
                ' Orientation and FixedPanel are restored before the distance, as in Load, so the
                ' original distance is applied under the original layout rules.
                .SplitterWidth = mv_SrcSplitterWidth
                .Orientation = mv_SrcOrientation
                .IsSplitterFixed = mv_SrcIsSplitterFixed
                .FixedPanel = mv_SrcFixedPanel
                .Panel1Collapsed = mv_SrcPanel1Collapsed
                .Panel2Collapsed = mv_SrcPanel2Collapsed
                ' Setting SplitterDistance throws when the value does not fit the container's
                ' current size or panel minimums, and the catch keeps the rest of the restore.
                Try
                    .SplitterDistance = mv_SplitterDistance
                Catch
                End Try
                .PerformAutoScale()
            End With
        End Sub
    End Class
End Namespace
