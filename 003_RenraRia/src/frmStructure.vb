' A form that, when built with an INI file, creates an InitClasses helper over itself, calls its
' Load after InitializeComponent, and calls its Save on closing.
Imports RenraRia.Initialization

Partial Public Class frmStructure : Inherits Form

#Region "Members"

#Region "Fields"
    Protected _WinInit As InitClasses
#End Region

#End Region

#Region "Methods"

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Overridden"

    Public Sub New(ByVal ini As INI.FileBase)
        InitializeComponent()
        _WinInit = New InitClasses(Me, ini, String.Empty, Nothing)
        _WinInit.Load()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' The null check covers forms built with the parameterless constructor, which never
        ' creates the helper.
        If Not _WinInit Is Nothing Then _WinInit.Save()
        MyBase.OnFormClosing(e)
    End Sub

#End Region

#End Region

End Class
