' Builds tool strip renderers from a ProfessionalColorTable that reduces a skin to three colours.
' The base renderer passes its own blue table. Each nested namespace (Black, Dark, Light, Silver)
' holds a class of the same name that passes a different three-colour table through the protected
' constructor. Only the overridden colours follow the skin; every other colour the professional
' renderer asks for comes from the base table.
Namespace Global.CubesPlayer.Office2007Renderer
    ''' <summary>
    ''' The tool strip renderer the main window installs (ToolStripManager.Renderer): the
    ''' professional renderer with a blue colour table. The colour schemes below are the other
    ''' skins the forms recognise by type to pick their own colours.
    ''' </summary>
    Public Class Office2007Renderer
        Inherits ToolStripProfessionalRenderer

        ''' <summary>
        ''' The public constructor always builds the blue scheme; no other colours can be passed
        ''' through it.
        ''' </summary>
        Public Sub New()
            MyBase.New(New Office2007ColorTable(Color.FromArgb(227, 239, 255), Color.FromArgb(173, 209, 255), Color.FromArgb(101, 147, 207)))
        End Sub

        ''' <summary>
        ''' Because this constructor is protected, only derived renderers such as the skin classes
        ''' can hand in another colour table.
        ''' </summary>
        Protected Sub New(ByVal MyColorTable As ProfessionalColorTable)
            MyBase.New(MyColorTable)
        End Sub
    End Class

    ''' <summary>
    ''' Three colours of a skin: light background, gradient end and border.
    ''' </summary>
    Public Class Office2007ColorTable
        Inherits ProfessionalColorTable

        ''' <summary>
        ''' The three colours are fixed at construction, and each override below returns one of
        ''' them.
        ''' </summary>
        Private ReadOnly mvarLight As Color
        Private ReadOnly mvarMiddle As Color
        Private ReadOnly mvarBorder As Color

        Public Sub New(ByVal MyLight As Color, ByVal MyMiddle As Color, ByVal MyBorder As Color)
            mvarLight = MyLight
            mvarMiddle = MyMiddle
            mvarBorder = MyBorder
            ' With UseSystemColors off, the colours this table does not override come from the
            ' professional palette rather than from the plain system colours.
            UseSystemColors = False
        End Sub

        ''' <summary>
        ''' The tool strip gradient keeps the light colour for its first two stops and changes to
        ''' the middle colour only at the end, so the darker shade shows at the far edge.
        ''' </summary>
        Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
            Get
                Return mvarLight
            End Get
        End Property
        Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
            Get
                Return mvarLight
            End Get
        End Property
        Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
            Get
                Return mvarMiddle
            End Get
        End Property
        Public Overrides ReadOnly Property ToolStripBorder() As Color
            Get
                Return mvarBorder
            End Get
        End Property
        ''' <summary>
        ''' Menu strips use a two-stop gradient from light to middle. The selected-button highlight
        ''' takes the middle colour, and each border property takes the border colour.
        ''' </summary>
        Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
            Get
                Return mvarLight
            End Get
        End Property
        Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
            Get
                Return mvarMiddle
            End Get
        End Property
        Public Overrides ReadOnly Property MenuBorder() As Color
            Get
                Return mvarBorder
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonSelectedHighlight() As Color
            Get
                Return mvarMiddle
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
            Get
                Return mvarBorder
            End Get
        End Property
    End Class

End Namespace

Namespace Global.CubesPlayer.Office2007Renderer.Black
    ''' <summary>
    ''' A skin supplies only its three colours. For black they are light 83,83,83, middle 40,40,40
    ''' and a black border, so the strip darkens toward its end.
    ''' </summary>
    Public Class Office2007Renderer
        Inherits Global.CubesPlayer.Office2007Renderer.Office2007Renderer
        Public Sub New()
            MyBase.New(New Global.CubesPlayer.Office2007Renderer.Office2007ColorTable(Color.FromArgb(83, 83, 83), Color.FromArgb(40, 40, 40), Color.Black))
        End Sub
    End Class
End Namespace

Namespace Global.CubesPlayer.Office2007Renderer.Dark
    Public Class Office2007Renderer
        Inherits Global.CubesPlayer.Office2007Renderer.Office2007Renderer
        Public Sub New()
            MyBase.New(New Global.CubesPlayer.Office2007Renderer.Office2007ColorTable(Color.FromArgb(142, 142, 142), Color.FromArgb(100, 100, 100), Color.FromArgb(60, 60, 60)))
        End Sub
    End Class
End Namespace

Namespace Global.CubesPlayer.Office2007Renderer.Light
    ''' <summary>
    ''' Here the light and middle colours differ by only 18 per channel, so the gradient is faint.
    ''' </summary>
    Public Class Office2007Renderer
        Inherits Global.CubesPlayer.Office2007Renderer.Office2007Renderer
        Public Sub New()
            MyBase.New(New Global.CubesPlayer.Office2007Renderer.Office2007ColorTable(Color.FromArgb(250, 250, 250), Color.FromArgb(232, 232, 232), Color.FromArgb(190, 190, 190)))
        End Sub
    End Class
End Namespace

Namespace Global.CubesPlayer.Office2007Renderer.Silver
    Public Class Office2007Renderer
        Inherits Global.CubesPlayer.Office2007Renderer.Office2007Renderer
        Public Sub New()
            MyBase.New(New Global.CubesPlayer.Office2007Renderer.Office2007ColorTable(Color.FromArgb(240, 242, 245), Color.FromArgb(208, 212, 221), Color.FromArgb(150, 155, 165)))
        End Sub
    End Class
End Namespace
