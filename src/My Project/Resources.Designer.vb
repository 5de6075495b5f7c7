Namespace My.Resources
    ''' <summary>The add-in's images (My Project\Resources.resx), by name.</summary>
    Friend Module Resources
        Private s_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If s_ResourceManager Is Nothing Then s_ResourceManager = New Global.System.Resources.ResourceManager("PrivoRio.Resources", GetType(Resources).Assembly)
                Return s_ResourceManager
            End Get
        End Property

        Friend ReadOnly Property BreakpointHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BreakpointHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MoveFirsHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MoveFirsHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MoveLastHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MoveLastHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MoveNextHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MoveNextHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DataContainer_MovePreviousHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DataContainer_MovePreviousHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Flag_redHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Flag_redHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Merge1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Merge1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewDocumentHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDocumentHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenSelectedItemHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenSelectedItemHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PasteHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PasteHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RoutingSlipHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RoutingSlipHS"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property add() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("add"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete_16x() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete_16x"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ixrenia() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ixrenia"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveHS() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("saveHS"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
