''' <summary>
''' Hands out visualizations in rotation, not at random: the shared counter steps 2, 3, 1 and
''' repeats, so calls return VisCircle, then VisSpectScope, then VisSpectCircle.
''' </summary>
Public Class VisualizationFactory
    Private Shared VisNumber As Integer = 1

    Public Shared Function GetRandomVisualization() As VisualizationBase
        VisNumber = VisNumber + 1
        If VisNumber >= 4 Then VisNumber = 1

        Select Case VisNumber
            Case 1
                Return New VisSpectCircle
            Case 2
                Return New VisCircle
            Case 3
                Return New VisSpectScope
        End Select
        Return Nothing
    End Function

End Class
