' My.Resources: typed access to My Project/Resources.resx, the pictures and the spoken prompts, in the shape
' Visual Basic generates.

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("UniUpdater.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property R2_3_56x60trans() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("R2_3_56x60trans"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZenmeVex() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZenmeVex"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _0e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_0e")
            End Get
        End Property

        Friend ReadOnly Property _0d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_0d")
            End Get
        End Property

        Friend ReadOnly Property _1e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_1e")
            End Get
        End Property

        Friend ReadOnly Property _1d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_1d")
            End Get
        End Property

        Friend ReadOnly Property _2e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_2e")
            End Get
        End Property

        Friend ReadOnly Property _2d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_2d")
            End Get
        End Property

        Friend ReadOnly Property _3e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_3e")
            End Get
        End Property

        Friend ReadOnly Property _3d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_3d")
            End Get
        End Property

        Friend ReadOnly Property _4e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_4e")
            End Get
        End Property

        Friend ReadOnly Property _4d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_4d")
            End Get
        End Property

        Friend ReadOnly Property _5e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_5e")
            End Get
        End Property

        Friend ReadOnly Property _5d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_5d")
            End Get
        End Property

        Friend ReadOnly Property _6e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_6e")
            End Get
        End Property

        Friend ReadOnly Property _6d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_6d")
            End Get
        End Property

        Friend ReadOnly Property _7e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_7e")
            End Get
        End Property

        Friend ReadOnly Property _7d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_7d")
            End Get
        End Property

        Friend ReadOnly Property _8e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_8e")
            End Get
        End Property

        Friend ReadOnly Property _8d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_8d")
            End Get
        End Property

        Friend ReadOnly Property _9e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_9e")
            End Get
        End Property

        Friend ReadOnly Property _9d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_9d")
            End Get
        End Property

        Friend ReadOnly Property _10e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_10e")
            End Get
        End Property

        Friend ReadOnly Property _10d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_10d")
            End Get
        End Property

        Friend ReadOnly Property _11e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_11e")
            End Get
        End Property

        Friend ReadOnly Property _11d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_11d")
            End Get
        End Property

        Friend ReadOnly Property _12e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_12e")
            End Get
        End Property

        Friend ReadOnly Property _12d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_12d")
            End Get
        End Property

        Friend ReadOnly Property _14e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_14e")
            End Get
        End Property

        Friend ReadOnly Property _14d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_14d")
            End Get
        End Property

        Friend ReadOnly Property _15e() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_15e")
            End Get
        End Property

        Friend ReadOnly Property _15d() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("_15d")
            End Get
        End Property

    End Module

End Namespace
