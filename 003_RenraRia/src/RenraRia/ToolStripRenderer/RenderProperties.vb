' Declares a toolstrip renderer theme contract: a name, a checked-button back colour, and saving,
' loading or resetting settings through an INI section.
Namespace RenraRia.ToolStripRenderer
    Public Interface RenderProperties
        Property Name As String
        Property BackColorCheckedButton As System.Drawing.Color
        Sub SaveProperties(ThemeStylesSection As INI.Section)
        Sub LoadProperties(ThemeStylesSection As INI.Section)
        Sub ResetProperties()
    End Interface
End Namespace
