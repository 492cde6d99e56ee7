Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the images in My/Resources.resx.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("BusinessMail.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property button_alert() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("button_alert"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property button_ok() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("button_ok"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property facebook() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("facebook"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property settings() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("settings"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
