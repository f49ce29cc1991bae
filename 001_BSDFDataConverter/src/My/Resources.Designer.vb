Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The program's own resources (My/Resources.resx): BG, the MDI background (a blank placeholder).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("BSDF_DataConverter.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BG"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
