' The project's resources (the cursors of Skins.Cursors.mCursors), in the form Visual Studio writes for
' My Project\Resources.resx.
Namespace My.Resources
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MiraLio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property brivotec_CROSS() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("brivotec_CROSS", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property brivotec_DOWN() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("brivotec_DOWN", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property brivotec_HO_SIZEB() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("brivotec_HO_SIZEB", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property brivotec_MAGNIFY() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("brivotec_MAGNIFY", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property brivotec_VE_SIZEB() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("brivotec_VE_SIZEB", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
    End Module
End Namespace
