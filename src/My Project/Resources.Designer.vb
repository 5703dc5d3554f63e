Namespace My.Resources

    '''<summary>
    '''  My Project\Resources.resx のリソースを読み込みます。
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("WakuVaccine.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TIMER_ON() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TIMER_ON"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TIMER_OFF() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TIMER_OFF"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
