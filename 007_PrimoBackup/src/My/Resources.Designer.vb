Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the images in Resources.resx.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PrimoBackup.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property __() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("__", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property apply24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("apply24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property shutdown24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("shutdown24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property info24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("info24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property window_nofullscreen24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("window_nofullscreen24", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PrimoBackup() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PrimoBackup", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PrimoLogo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PrimoLogo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property advancedsettings() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("advancedsettings", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LaST__Cobalt__Chat() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LaST__Cobalt__Chat", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property unlockAdmin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("unlockAdmin", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lockAdmin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lockAdmin", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
