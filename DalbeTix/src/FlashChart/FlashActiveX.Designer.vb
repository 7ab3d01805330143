Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the resources of FlashActiveX.resx.
    ''' </summary>
    Friend Class FlashActiveX

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FlashChart.FlashActiveX", GetType(FlashActiveX).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    End Class

End Namespace
