Namespace RenraRia.Initialization.ControlItems

    ''' <summary>
    ''' Trennzeichen zwischen den Werten eines Schlüssels (Location "X,Y", Sichtbarkeit und Breiten der Items),
    ''' so wie ControlItem_ToolStrip die Item-Listen wieder aufteilt.
    ''' </summary>
    Public NotInheritable Class ControlAttributes
        Public Const AttributeSeparator As String = ","
    End Class

    ''' <summary>
    ''' Namensendungen der INI-Schlüssel, die ControlItem_ToolStrip und ControlItem_SplitContainer an den Namen des Controls hängen.
    ''' </summary>
    Public Module ControlAttributeSuffixes
        Public Function GetToolStripLocationSuffix() As String
            Return "_Location"
        End Function
        ''' <summary>The panel that the strip stands in ("container/panel", see MyToolStripManager).</summary>
        Public Function GetToolStripPanelSuffix() As String
            Return "_Panel"
        End Function
        Public Function GetToolStripSizeSuffix() As String
            Return "_Size"
        End Function
        Public Function GetToolStripVisibleSuffix() As String
            Return "_Visible"
        End Function
        Public Function GetToolStripTexteItemSuffix() As String
            Return "_ItemsVisible"
        End Function
        Public Function GetToolStripWidthItemSuffix() As String
            Return "_ItemsWidth"
        End Function

        Public Function GetSplitContainerSplitterDistanceSuffix() As String
            Return "_SplitterDistance"
        End Function
        Public Function GetSplitContainerSplitterWidthSuffix() As String
            Return "_SplitterWidth"
        End Function
        Public Function GetSplitContainerOrientationSuffix() As String
            Return "_Orientation"
        End Function
        Public Function GetSplitContainerIsSplitterFixedSuffix() As String
            Return "_IsSplitterFixed"
        End Function
        Public Function GetSplitContainerFixedPanelSuffix() As String
            Return "_FixedPanel"
        End Function
        Public Function GetSplitContainerPanel1CollapsedSuffix() As String
            Return "_Panel1Collapsed"
        End Function
        Public Function GetSplitContainerPanel2CollapsedSuffix() As String
            Return "_Panel2Collapsed"
        End Function
    End Module

End Namespace
