Option Strict On
Option Explicit On

Namespace My.Resources

    'Images of the palette, its menus and dialogs (My/Resources/Resources.resx).
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("G_Irudia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property about() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("about"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("add"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property boton() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("boton"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property botonhover() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("botonhover"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property botonpresionado() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("botonpresionado"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GetFromMap() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GetFromMap"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _goto() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("goto"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property help() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("help"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property iconRequestTracker() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("iconRequestTracker"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property identify() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("identify"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property lidar() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lidar"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mainToolbarBG() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mainToolbarBG"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MapaCompleto() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MapaCompleto"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MapaTiles() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MapaTiles"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuFullExtent() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuFullExtent"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuHelp() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuHelp"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuMaps() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuMaps"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuRemove() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuRemove"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuRequest() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuRequest"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mnuSetup() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mnuSetup"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property options() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("options"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property quit() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("quit"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property remove() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("remove"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property restart() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("restart"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property search() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("search"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property terrain_profile() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("terrain_profile"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
