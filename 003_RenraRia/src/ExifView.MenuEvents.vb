Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TreeView
Imports System.Xml.XPath
Imports RenraRia.Picture

Partial Public Class ExifView
  Implements RenraRia.Localization.ILocalizationResource

#Region "Menu Items events"
  ''' <summary>
  ''' Keeps the main and detail view commands and the details and hex toolbar modes in step with
  ''' which split panels are collapsed, then redraws only the grids that stay visible. The checks
  ''' run in order, so a collapsed Panel1 of the main container (the whole grid area) wins over any
  ''' detail-container state, and then nothing is drawn. Example: with only the detail container's
  ''' Panel1 collapsed, the detail view is checked, hex mode is enabled, details mode is disabled
  ''' and DrawDetailGrid runs.
  ''' </summary>
  Private Sub ExifMainView_Collapse(Sender As WPSplitContainer, e As WPSplitContainer.WPSplitContainerCollapseEventArgs)
    If mv_MainContainer.Panel1Collapsed = True Then
      mv_cmdExifMainView.Checked = False
      mv_cmdExifDetailView.Checked = False
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = False
      mv_ToolStrip.Items("#ViewHexMode").Enabled = False
    ElseIf mv_DetailContainer.Panel1Collapsed = True Then
      mv_cmdExifMainView.Checked = False
      mv_cmdExifDetailView.Checked = True
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = False
      mv_ToolStrip.Items("#ViewHexMode").Enabled = True
      DrawDetailGrid(_CurrentTiffObject)
    ElseIf mv_DetailContainer.Panel2Collapsed = True Then
      mv_cmdExifMainView.Checked = True
      mv_cmdExifDetailView.Checked = False
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = True
      mv_ToolStrip.Items("#ViewHexMode").Enabled = False
      DrawMainGrid(_CurrentTiffObject)
    Else
      ' Neither detail panel is collapsed, so both grids are visible and both are redrawn from the
      ' same Tiff object.
      mv_cmdExifMainView.Checked = True
      mv_cmdExifDetailView.Checked = True
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = True
      mv_ToolStrip.Items("#ViewHexMode").Enabled = True
      DrawDetailGrid(_CurrentTiffObject)
      DrawMainGrid(_CurrentTiffObject)
    End If
  End Sub

  ''' <summary>
  ''' Runs in two stages. The first sets the tree command and tree mode from the main container, and
  ''' the second repeats the grid logic of ExifMainView_Collapse. When the grid area (main Panel1)
  ''' is collapsed, it builds the tree and leaves early, so the detail-container checks are skipped.
  ''' </summary>
  Private Sub ExifTreeView_Collapse(Sender As WPSplitContainer, e As WPSplitContainer.WPSplitContainerCollapseEventArgs)
    If mv_MainContainer.Panel1Collapsed = True Then
      mv_cmdExifMainView.Checked = False
      mv_cmdExifDetailView.Checked = False
      mv_cmdExifTreeView.Checked = True
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = False
      mv_ToolStrip.Items("#ViewHexMode").Enabled = False
      mv_ToolStrip.Items("#ViewTreeMode").Enabled = True
      CreateTreeView()
      Exit Sub
    ElseIf mv_MainContainer.Panel2Collapsed = True Then
      ' With the tree area hidden, the tree is neither built nor cleared; only its command and
      ' toolbar mode are turned off.
      mv_cmdExifTreeView.Checked = False
      mv_ToolStrip.Items("#ViewTreeMode").Enabled = False
    Else
      mv_cmdExifTreeView.Checked = True
      mv_ToolStrip.Items("#ViewTreeMode").Enabled = True
      ' CreateTreeView sets mv_bDrawedTree and builds only once per View call, so repeated
      ' collapse events do not rebuild the tree.
      CreateTreeView()
    End If

    If mv_DetailContainer.Panel1Collapsed = True Then
      mv_cmdExifMainView.Checked = False
      CType(mv_ToolStrip.Items("#ViewTreeMode"), ToolStripButton).Checked = True
      mv_cmdExifDetailView.Checked = True
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = False
      mv_ToolStrip.Items("#ViewHexMode").Enabled = True
      DrawDetailGrid(_CurrentTiffObject)
    ElseIf mv_DetailContainer.Panel2Collapsed = True Then
      mv_cmdExifMainView.Checked = True
      mv_cmdExifDetailView.Checked = False
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = True
      mv_ToolStrip.Items("#ViewHexMode").Enabled = False
      DrawMainGrid(_CurrentTiffObject)
    Else
      mv_cmdExifMainView.Checked = True
      mv_cmdExifDetailView.Checked = True
      CType(mv_ToolStrip.Items("#ViewTreeMode"), ToolStripButton).Checked = True
      mv_ToolStrip.Items("#ViewDetailsMode").Enabled = True
      mv_ToolStrip.Items("#ViewHexMode").Enabled = True
      DrawDetailGrid(_CurrentTiffObject)
      DrawMainGrid(_CurrentTiffObject)
    End If
  End Sub

#End Region

#Region "Context menu events"

  ''' <summary>
  ''' Only in edit mode, enables New, Edit and Delete for the selected node by the type of its Tag.
  ''' Items that a branch does not touch keep their earlier state, for example cmiDeleteTags in the
  ''' IFDTag branch. Find with False searches only top-level items, and indexing with (0) needs the
  ''' item to exist.
  ''' </summary>
  Private Sub ContextMenuOpening(sender As Object, e As CancelEventArgs) Handles mv_ContextMenu.Opening
    'We have to define something to present in the context menu if the
    'drop down is invoked
    If mv_Edit = True Then
      Dim n As TreeNode = mv_Node

      ' Select Case True takes the first Case whose TypeOf test holds, so the order of the type
      ' checks decides the branch.
      Select Case True
        Case TypeOf n.Tag Is IFDTag
          CType(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = True
          CType(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = True
          ' A tag holding a sub-IFD keeps New enabled. MakerNotes allow Edit only when Accessable
          ' is True, and any other value disables Edit.
          Dim SubIFD As IFD = TryCast(CType(n.Tag, IFDTag).Value, IFD)
          If SubIFD IsNot Nothing Then
            CType(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = True
          ElseIf TypeOf (CType(n.Tag, IFDTag).Value) Is MakerNotes Then
            Dim Note As MakerNotes = CType(CType(n.Tag, IFDTag).Value, MakerNotes)
            If Note.Accessable = True Then
              CType(Me.mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = True
            Else
              CType(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = False
            End If
            Note = Nothing
          Else
            CType(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = False
          End If

        Case TypeOf n.Tag Is IFD
          CType(mv_ContextMenu.Items.Find("cmiDeleteTags", False)(0), ToolStripMenuItem).Enabled = False
          CType(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = True
          CType(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = True

        ' Nodes whose Tag is neither an IFDTag nor an IFD land here, including nodes with no Tag,
        ' because TypeOf on Nothing is False; all three edit commands are disabled.
        Case Else
          CType(mv_ContextMenu.Items.Find("cmiDeleteTags", False)(0), ToolStripMenuItem).Enabled = False
          CType(mv_ContextMenu.Items.Find("cmiNewTag", False)(0), ToolStripMenuItem).Enabled = False
          CType(mv_ContextMenu.Items.Find("cmiEditTag", False)(0), ToolStripMenuItem).Enabled = False
      End Select

      n = Nothing
    End If
  End Sub

  'After the edit action has performed the structure changes
  'have to get refreshed, too.
  Private Sub ContextMenu_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles mv_ContextMenu.Closing
    ' Setting Owner puts the insert item back into the clipboard submenu's drop-down, so it is
    ' there the next time the menu opens.
    mv_ContextClpBrdInsertMenu.Owner = mv_ContextClipboardMenu.DropDown

    ' Every top-level item is made visible again, so items hidden during one opening do not stay
    ' hidden for the next.
    For cnt = 0 To mv_ContextMenu.Items.Count - 1
      mv_ContextMenu.Items(cnt).Visible = True
    Next
  End Sub
#End Region


#Region "The currently observed file"

#End Region

End Class
