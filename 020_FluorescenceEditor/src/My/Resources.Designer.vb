Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The program's own resources (My/Resources.resx), all blank placeholders: TP_logo (the logo
    '''  under the layer buttons) and input/fluo, the pictures of the two ctrlBMP layers.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("FluorescenceEditor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TP_logo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TP_logo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property input() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("input"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property fluo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("fluo"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
