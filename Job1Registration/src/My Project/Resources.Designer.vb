Namespace My.Resources

    ''' <summary>
    ''' The program's own resources (My Project/Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Job1Registration.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DRUM() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DRUM"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
