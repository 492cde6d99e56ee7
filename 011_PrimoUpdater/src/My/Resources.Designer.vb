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
                    resourceMan = New Global.System.Resources.ResourceManager("PrimoUpdater.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property BluBaloon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BluBaloon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GreyBaloon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GreyBaloon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property right_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("right_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property left_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("left_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property prevBtn() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("prevBtn", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property nextBtn() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("nextBtn", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property left_t() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("left_t", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property right_t() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("right_t", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
