Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the resources of Resource1.resx.
    ''' </summary>
    Friend Class Resource1

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SelneVik.Resource1", GetType(Resource1).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property icon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("icon"), System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Warning() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Warning"), System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property _Error() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Error"), System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property alarm() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("alarm")
            End Get
        End Property

    End Class

End Namespace
