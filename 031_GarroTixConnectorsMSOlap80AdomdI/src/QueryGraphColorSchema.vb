''' <summary>
''' Holds one named color scheme for a query graph: a background color, a plot-area color, fifty
''' numbered data-point colors, and flags marking the scheme as user-defined or default. The
''' constructor fills every color from a fixed built-in palette of OLE color integers, so a new
''' instance is usable without further setup. Clone builds a fresh instance and then overwrites its
''' background, plot-area and data-point colors with this one's. The result is an independent copy
''' whose colors can be edited without touching the source. Instances are gathered and looked up by
''' name in QueryGraphColorSchemas.
''' </summary>
Public Class QueryGraphColorSchema

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so the name comparison in
    ''' QueryGraphColorSchemas can call Equals on it even for a schema whose name was never set.
    ''' </summary>
    Private mvarItemName As String = String.Empty
    ''' <summary>
    ''' Stays False until a caller sets IsUserDefined; neither the constructor nor Clone assigns it.
    ''' </summary>
    Private mvarIsUserDefined As Boolean = False
    
    ''' <summary>
    ''' Backing fields for BackgroundColor and PlotAreaColor; the constructor sets both through
    ''' their properties.
    ''' </summary>
    Private mvarBackgroundColor As Color
    Private mvarPlotAreaColor As Color

    ''' <summary>
    ''' The data-point colors are fifty separate auto-implemented properties rather than an array.
    ''' Code that picks a color by number must map that number to the matching property itself.
    ''' Adding a slot means changing the declarations, the constructor and Clone together.
    ''' </summary>
    Public Property DataPoint1Color As Color
    Public Property DataPoint2Color As Color
    Public Property DataPoint3Color As Color
    Public Property DataPoint4Color As Color
    Public Property DataPoint5Color As Color
    Public Property DataPoint6Color As Color
    Public Property DataPoint7Color As Color
    Public Property DataPoint8Color As Color
    Public Property DataPoint9Color As Color
    Public Property DataPoint10Color As Color
    Public Property DataPoint11Color As Color
    Public Property DataPoint12Color As Color
    Public Property DataPoint13Color As Color
    Public Property DataPoint14Color As Color
    Public Property DataPoint15Color As Color
    Public Property DataPoint16Color As Color
    Public Property DataPoint17Color As Color
    Public Property DataPoint18Color As Color
    Public Property DataPoint19Color As Color
    Public Property DataPoint20Color As Color
    Public Property DataPoint21Color As Color
    Public Property DataPoint22Color As Color
    Public Property DataPoint23Color As Color
    Public Property DataPoint24Color As Color
    Public Property DataPoint25Color As Color
    Public Property DataPoint26Color As Color
    Public Property DataPoint27Color As Color
    Public Property DataPoint28Color As Color
    Public Property DataPoint29Color As Color
    Public Property DataPoint30Color As Color
    Public Property DataPoint31Color As Color
    Public Property DataPoint32Color As Color
    Public Property DataPoint33Color As Color
    Public Property DataPoint34Color As Color
    Public Property DataPoint35Color As Color
    Public Property DataPoint36Color As Color
    Public Property DataPoint37Color As Color
    Public Property DataPoint38Color As Color
    Public Property DataPoint39Color As Color
    Public Property DataPoint40Color As Color
    Public Property DataPoint41Color As Color
    Public Property DataPoint42Color As Color
    Public Property DataPoint43Color As Color
    Public Property DataPoint44Color As Color
    Public Property DataPoint45Color As Color
    Public Property DataPoint46Color As Color
    Public Property DataPoint47Color As Color
    Public Property DataPoint48Color As Color
    Public Property DataPoint49Color As Color
    Public Property DataPoint50Color As Color

    ''' <summary>
    ''' Assigns all 52 colors, so no property is left at the empty default Color.
    ''' ColorTranslator.FromOle reads each integer as an OLE color, with red in the low byte, green
    ''' in the next and blue in the third. The literals are therefore not in the ARGB order that
    ''' Color.FromArgb uses.
    ''' </summary>
    Sub New()
        ' Background and plot area start from the same value but are independent properties
        ' afterwards.
        BackgroundColor = ColorTranslator.FromOle(16777215)
        PlotAreaColor = ColorTranslator.FromOle(16777215)
        ' Changing a literal here changes the palette of every scheme created through New. This
        ' includes the blank instance that Clone starts from before it copies over the colors.
        DataPoint1Color = ColorTranslator.FromOle(128)
        DataPoint2Color = ColorTranslator.FromOle(166)
        DataPoint3Color = ColorTranslator.FromOle(242)
        DataPoint4Color = ColorTranslator.FromOle(8947967)
        DataPoint5Color = ColorTranslator.FromOle(16751615)
        DataPoint6Color = ColorTranslator.FromOle(16734719)
        DataPoint7Color = ColorTranslator.FromOle(13959381)
        DataPoint8Color = ColorTranslator.FromOle(10420383)
        DataPoint9Color = ColorTranslator.FromOle(3037952)
        DataPoint10Color = ColorTranslator.FromOle(5283584)
        DataPoint11Color = ColorTranslator.FromOle(8716041)
        DataPoint12Color = ColorTranslator.FromOle(13303701)
        DataPoint13Color = ColorTranslator.FromOle(11206655)
        DataPoint14Color = ColorTranslator.FromOle(6488063)
        DataPoint15Color = ColorTranslator.FromOle(56797)
        DataPoint16Color = ColorTranslator.FromOle(35980)
        DataPoint17Color = ColorTranslator.FromOle(17028)
        DataPoint18Color = ColorTranslator.FromOle(28895)
        DataPoint19Color = ColorTranslator.FromOle(3381759)
        DataPoint20Color = ColorTranslator.FromOle(10801663)
        DataPoint21Color = ColorTranslator.FromOle(12058551)
        DataPoint22Color = ColorTranslator.FromOle(5898073)
        DataPoint23Color = ColorTranslator.FromOle(50176)
        DataPoint24Color = ColorTranslator.FromOle(32000)
        DataPoint25Color = ColorTranslator.FromOle(4671267)
        DataPoint26Color = ColorTranslator.FromOle(8421440)
        DataPoint27Color = ColorTranslator.FromOle(12303223)
        DataPoint28Color = ColorTranslator.FromOle(14277043)
        DataPoint29Color = ColorTranslator.FromOle(13816530)
        DataPoint30Color = ColorTranslator.FromOle(11579568)
        DataPoint31Color = ColorTranslator.FromOle(8224125)
        DataPoint32Color = ColorTranslator.FromOle(4868682)
        DataPoint33Color = ColorTranslator.FromOle(2576464)
        DataPoint34Color = ColorTranslator.FromOle(4227200)
        DataPoint35Color = ColorTranslator.FromOle(5548457)
        DataPoint36Color = ColorTranslator.FromOle(9554120)
        DataPoint37Color = ColorTranslator.FromOle(9934847)
        DataPoint38Color = ColorTranslator.FromOle(5329407)
        DataPoint39Color = ColorTranslator.FromOle(855551)
        DataPoint40Color = ColorTranslator.FromOle(159)
        DataPoint41Color = ColorTranslator.FromOle(1)
        DataPoint42Color = ColorTranslator.FromOle(3355443)
        DataPoint43Color = ColorTranslator.FromOle(7237230)
        DataPoint44Color = ColorTranslator.FromOle(11382189)
        DataPoint45Color = ColorTranslator.FromOle(12713860)
        DataPoint46Color = ColorTranslator.FromOle(16776960)
        DataPoint47Color = ColorTranslator.FromOle(11776768)
        DataPoint48Color = ColorTranslator.FromOle(8684544)
        DataPoint49Color = ColorTranslator.FromOle(52942)
        DataPoint50Color = ColorTranslator.FromOle(6029311)
    End Sub

    ''' <summary>
    ''' Creating the copy through New first fills every color with the default palette, and each one
    ''' is then overwritten with this instance's value. Color is a structure, so these assignments
    ''' copy values, and later edits to either scheme do not affect the other. ItemName,
    ''' IsUserDefined and IsDefault are not assigned here. The clone therefore holds an empty name
    ''' and both flags False until the caller sets them.
    ''' </summary>
    Public Function Clone() As QueryGraphColorSchema
        Dim objClone As New QueryGraphColorSchema

        ' A new data-point property must also be added to this block. Otherwise the clone keeps
        ' the default palette value for that slot instead of this scheme's color.
        With objClone
            .BackgroundColor = Me.BackgroundColor
            .PlotAreaColor = Me.PlotAreaColor
            .DataPoint1Color = Me.DataPoint1Color
            .DataPoint2Color = Me.DataPoint2Color
            .DataPoint3Color = Me.DataPoint3Color
            .DataPoint4Color = Me.DataPoint4Color
            .DataPoint5Color = Me.DataPoint5Color
            .DataPoint6Color = Me.DataPoint6Color
            .DataPoint7Color = Me.DataPoint7Color
            .DataPoint8Color = Me.DataPoint8Color
            .DataPoint9Color = Me.DataPoint9Color
            .DataPoint10Color = Me.DataPoint10Color
            .DataPoint11Color = Me.DataPoint11Color
            .DataPoint12Color = Me.DataPoint12Color
            .DataPoint13Color = Me.DataPoint13Color
            .DataPoint14Color = Me.DataPoint14Color
            .DataPoint15Color = Me.DataPoint15Color
            .DataPoint16Color = Me.DataPoint16Color
            .DataPoint17Color = Me.DataPoint17Color
            .DataPoint18Color = Me.DataPoint18Color
            .DataPoint19Color = Me.DataPoint19Color
            .DataPoint20Color = Me.DataPoint20Color
            .DataPoint21Color = Me.DataPoint21Color
            .DataPoint22Color = Me.DataPoint22Color
            .DataPoint23Color = Me.DataPoint23Color
            .DataPoint24Color = Me.DataPoint24Color
            .DataPoint25Color = Me.DataPoint25Color
            .DataPoint26Color = Me.DataPoint26Color
            .DataPoint27Color = Me.DataPoint27Color
            .DataPoint28Color = Me.DataPoint28Color
            .DataPoint29Color = Me.DataPoint29Color
            .DataPoint30Color = Me.DataPoint30Color
            .DataPoint31Color = Me.DataPoint31Color
            .DataPoint32Color = Me.DataPoint32Color
            .DataPoint33Color = Me.DataPoint33Color
            .DataPoint34Color = Me.DataPoint34Color
            .DataPoint35Color = Me.DataPoint35Color
            .DataPoint36Color = Me.DataPoint36Color
            .DataPoint37Color = Me.DataPoint37Color
            .DataPoint38Color = Me.DataPoint38Color
            .DataPoint39Color = Me.DataPoint39Color
            .DataPoint40Color = Me.DataPoint40Color
            .DataPoint41Color = Me.DataPoint41Color
            .DataPoint42Color = Me.DataPoint42Color
            .DataPoint43Color = Me.DataPoint43Color
            .DataPoint44Color = Me.DataPoint44Color
            .DataPoint45Color = Me.DataPoint45Color
            .DataPoint46Color = Me.DataPoint46Color
            .DataPoint47Color = Me.DataPoint47Color
            .DataPoint48Color = Me.DataPoint48Color
            .DataPoint49Color = Me.DataPoint49Color
            .DataPoint50Color = Me.DataPoint50Color
        End With

        Return objClone
    End Function

    ''' <summary>
    ''' Serves as the lookup key in QueryGraphColorSchemas, where Add treats two schemas with the
    ''' same name as one entry. It must not be set to Nothing while the schema is in that
    ''' collection, because CheckingExistingItem calls Equals on each stored name.
    ''' </summary>
    Public Property ItemName() As String
        Get
            Return mvarItemName
        End Get
        Set(ByVal Value As String)
            mvarItemName = Value
        End Set
    End Property 'ItemName

    Public Property BackgroundColor() As Color
        Get
            Return mvarBackgroundColor
        End Get
        Set(ByVal Value As Color)
            mvarBackgroundColor = Value
        End Set
    End Property 'BackgroundColor

    Public Property PlotAreaColor() As Color
        Get
            Return mvarPlotAreaColor
        End Get
        Set(ByVal Value As Color)
            mvarPlotAreaColor = Value
        End Set
    End Property 'PlotAreaColor

    ''' <summary>
    ''' A plain flag with no effect inside this class, and Clone does not copy it.
    ''' </summary>
    Public Property IsUserDefined() As Boolean
        Get
            Return mvarIsUserDefined
        End Get
        Set(ByVal Value As Boolean)
            mvarIsUserDefined = Value
        End Set
    End Property 'isUserDefined

    ''' <summary>
    ''' Declared among the properties rather than with the other fields, and it starts False.
    ''' Nothing in this class stops more than one schema from being marked default.
    ''' </summary>
    Private mvarIsDefault As Boolean = False
    Public Property IsDefault() As Boolean
        Get
            Return mvarIsDefault
        End Get
        Set(ByVal Value As Boolean)
            mvarIsDefault = Value
        End Set
    End Property 'isDefault
End Class
