Namespace RenraRia.ToolStripRenderer
    Public Interface RenderProperties
        Property Name As String
        Property BackColorCheckedButton As System.Drawing.Color
        ''' <summary>
        ''' Settings are persisted through the INI.Section that the caller passes in.
        ''' </summary>
        Sub SaveProperties(p0 As INI.Section)
        Sub LoadProperties(p0 As INI.Section)
        Sub ResetProperties()
    End Interface
End Namespace
