Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the resources of ChartSWF.resx.
    ''' </summary>
    Friend Class ChartSWF

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FlashChart.ChartSWF", GetType(ChartSWF).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    End Class

End Namespace
