' Wraps a Windows Forms control so its layout can be written to an INI section, read back from it,
' and put back to the values it had when it was wrapped. The base item stores position and size as
' "X;Y" and "Width;Height" under keys built from the control's name. The list view item stores
' column widths and display order as comma-separated lists instead. A restore is bracketed by
' BeforeRestoreDefault and AfterRestoreDefault, which suspend and resume the control's layout.
Imports System.Windows.Forms

Namespace RenraRia.Initialization.ControlItems

Partial Public Class ControlItem

    Protected mv_oControl As Windows.Forms.Control
    Protected mv_Location As New Point

    ''' <summary>
    ''' Location and size are captured by the control constructor, and RestoreDefault returns to
    ''' them, so the item must be created before saved settings are loaded.
    ''' </summary>
    Protected mv_SrcLocation As Point
    Protected mv_SrcSize As Size

    Public Sub New()

    End Sub

    Public Sub New(control As Windows.Forms.Control)
        mv_oControl = control
        mv_SrcLocation = control.Location
        mv_SrcSize = control.Size
    End Sub

    Public Overridable ReadOnly Property Control As Windows.Forms.Control
        Get
            Return mv_oControl
        End Get
    End Property

    ' Liest, was Save schreibt: "<Name>_X" = X;Y und "<Name>_Width" = Breite;Höhe
    Public Overridable Sub Load(section As INI.Section)
        If mv_oControl Is Nothing Then Exit Sub
        Dim a() As String
        Dim n1, n2 As Integer
        With section
            If .KeyExists(mv_oControl.Name & "_X") Then
                ' Appending ";" guarantees a second element even when the value has no separator.
                ' "10;20" splits to 10, 20 and an empty tail, giving Point(10, 20). "10" leaves
                ' a(1) empty, so TryParse fails and the location is left unchanged.
                a = (.KeyExt(mv_oControl.Name & "_X", "") & ";").Split(";"c)
                If Integer.TryParse(a(0), n1) AndAlso Integer.TryParse(a(1), n2) Then mv_oControl.Location = New Point(n1, n2)
            End If
            If .KeyExists(mv_oControl.Name & "_Width") Then
                a = (.KeyExt(mv_oControl.Name & "_Width", "") & ";").Split(";"c)
                If Integer.TryParse(a(0), n1) AndAlso Integer.TryParse(a(1), n2) Then mv_oControl.Size = New Size(n1, n2)
            End If
        End With
    End Sub

    Public Overridable Sub Save(section As INI.Section)
        With section
            .Key(mv_oControl.Name & "_X") = mv_oControl.Location.X & ";" & mv_oControl.Location.Y
            .Key(mv_oControl.Name & "_Width") = mv_oControl.Size.Width & ";" & mv_oControl.Size.Height
        End With
    End Sub

    Public Overridable Sub RestoreDefault()
        mv_oControl.Location = mv_SrcLocation
        mv_oControl.Size = mv_SrcSize
    End Sub

    Public Overridable Sub BeforeRestoreDefault()
        If mv_oControl Is Nothing Then Exit Sub
        mv_oControl.SuspendLayout()
    End Sub

    Public Overridable Sub AfterRestoreDefault()

        If mv_oControl Is Nothing Then Exit Sub
        mv_oControl.ResumeLayout(False)

    End Sub

    Public Overridable Sub PerformLayout()
        If mv_oControl Is Nothing Then Exit Sub
        mv_oControl.PerformLayout()
    End Sub

    ''' <summary>
    ''' InitClasses sets this True around its load and restore passes and back to False afterwards;
    ''' it is protected so subclasses can check it.
    ''' </summary>
    Protected _DoInit As Boolean = False
    Public Overridable Property DoInit As Boolean
        Get
            Return _DoInit
        End Get
        Set(value As Boolean)
            _DoInit = value
        End Set
    End Property

End Class

Public Class ControlItem_ListView
    Inherits ControlItem

    ''' <summary>
    ''' Column widths and display indexes are snapshotted in the constructor, one entry per column,
    ''' as the defaults used by RestoreDefault.
    ''' </summary>
    Private _ColumnWidth() As Integer
    Private _DisplayIndex() As Integer

    ''' <summary>
    ''' The base constructor is not called, so only the column state is captured, not location or
    ''' size.
    ''' </summary>
    Public Sub New(view As System.Windows.Forms.ListView)

        mv_oControl = view
        ReDim _ColumnWidth(view.Columns.Count - 1)
        ReDim _DisplayIndex(view.Columns.Count - 1)

        For x As Integer = 0 To view.Columns.Count - 1
            With view.Columns.Item(x)
                _ColumnWidth(x) = .Width
                _DisplayIndex(x) = .DisplayIndex
            End With
        Next

    End Sub

    Public Overrides Sub Load(ByVal section As INI.Section)

        With CType(mv_oControl, ListView)
            If section.KeyExists(.Name & "_Columns") = True Then
                Dim sTemp As String = section.KeyExt(.Name & "_Columns", "")
                Dim sSplit() As String = sTemp.Split(","c)
                ' Taking the smaller count keeps the index valid for both the stored list and the
                ' columns. "100,80,60" on a two-column view gives nCount 1, which sets widths 100
                ' and 80 and ignores 60. Entries that are not integers are skipped and leave that
                ' column as it is.
                Dim nCount As Integer = Math.Min(sSplit.Count, .Columns.Count) - 1
                Dim nOut As Integer

                For x As Integer = 0 To nCount
                    If Integer.TryParse(sSplit(x), nOut) = False Then Continue For
                    .Columns(x).Width = nOut
                Next
            End If

            If section.KeyExists(.Name & "_ColsIndex") = True Then
                Dim sTemp As String = section.KeyExt(.Name & "_ColsIndex", "")
                Dim sSplit() As String = sTemp.Split(","c)
                Dim nCount As Integer = Math.Min(sSplit.Count, .Columns.Count) - 1
                Dim nOut As Integer

                For x As Integer = 0 To nCount
                    If Integer.TryParse(sSplit(x), nOut) = False Then Continue For
                    .Columns(x).DisplayIndex = nOut
                Next
            End If

        End With

    End Sub

    Public Overrides Sub Save(section As INI.Section)
        Dim oControl As ListView = CType(mv_oControl, ListView)
        Dim ColWidth() As Integer
        Dim ColDisplayIndex() As Integer
        ReDim ColWidth(oControl.Columns.Count - 1)
        ReDim ColDisplayIndex(oControl.Columns.Count - 1)

        For x As Integer = 0 To oControl.Columns.Count - 1
            ColWidth(x) = oControl.Columns(x).Width
            ColDisplayIndex(x) = oControl.Columns(x).DisplayIndex
        Next

        ' Join writes the arrays in column order, e.g. "120,80" and "1,0", which is the format
        ' Load splits on commas.
        section.Key(oControl.Name & "_Columns") = String.Join(",", ColWidth)
        section.Key(oControl.Name & "_ColsIndex") = String.Join(",", ColDisplayIndex)

    End Sub

    Public Overrides Sub RestoreDefault()
        Dim oListView As ListView = CType(mv_oControl, ListView)

        For x As Integer = 0 To oListView.Columns.Count - 1
            oListView.Columns(x).Width = _ColumnWidth(x)
            oListView.Columns(x).DisplayIndex = _DisplayIndex(x)
        Next

    End Sub

End Class

End Namespace
