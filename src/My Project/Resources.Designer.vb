Namespace My.Resources

    '''<summary>
    '''  The project's resources from Resources.resx, looked up through one ResourceManager.
    '''</summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Photo_Utility.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  The rotate icon shown on Label9 (a blank placeholder).
        '''</summary>
        Friend ReadOnly Property 回転() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("回転"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
