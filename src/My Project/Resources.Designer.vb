Namespace My.Resources
    ''' <summary>
    ''' The project's images (My Project/Resources.resx). A module, so that My.Resources.Name and
    ''' My.Resources.Resources.Name both resolve.
    ''' </summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("AutoHDR.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Move() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Move"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sharp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sharp"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Noise() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Noise"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Histogram() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Histogram"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zoom() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zoom"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UpArrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UpArrow"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DownArrow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DownArrow"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Detail() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Detail"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ShadowsIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ShadowsIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Colour() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Colour"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HighlightsIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HighlightsIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AlignIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AlignIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Contrast() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Contrast"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Preview() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Preview"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreferencesIcon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PreferencesIcon"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Process() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Process"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property User1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("User1"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property User2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("User2"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property User3() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("User3"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NotProcessed() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NotProcessed"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NotSaved() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NotSaved"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property autohdr() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("autohdr"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreviewLeft() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PreviewLeft"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
