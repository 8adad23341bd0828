Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The add-in's images (My Project\Resources.resx).
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MasterKeyver2_2022.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property tick() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("tick"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cross() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cross"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property masterspec_only_brandmark() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("masterspec_only_brandmark"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MasterKeyIconS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MasterKeyIconS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MasterKeyIconL() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MasterKeyIconL"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KNElementIcon16x16Trans() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KNElementIcon16x16Trans"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KNMaterialIcon16x16Trans() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KNMaterialIcon16x16Trans"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KNUserIcon16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KNUserIcon16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property link() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("link"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property link_break() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("link_break"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property reload() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("reload"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property export() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("export"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("text"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property excel() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("excel"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
