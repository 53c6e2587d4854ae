Partial Public Class VisualizationBase
    ''' <summary>
    ''' Draws one frame; the base draws nothing, each visualization overrides it.
    ''' </summary>
    Public Overridable Sub Render()
    End Sub
End Class
