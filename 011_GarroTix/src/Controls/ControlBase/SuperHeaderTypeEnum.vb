' Names the header styles the controls can draw: the thirty SHT_ members carry distinct values 0
' to 29, and every other member is an alias of 0.
Namespace Controls.ControlBase
    ''' <summary>
    ''' Values are implicit from zero, so inserting a member renumbers every later one.
    ''' </summary>
    Public Enum SuperHeaderTypeEnum
        ''' <summary>
        ''' SHT_None is 0, which is also the default value of this enum, so a field of this type
        ''' that was never set reads as SHT_None.
        ''' </summary>
        SHT_None
        SHT_Dynamicdocument
        SHT_Designer
        SHT_Dashboard
        SHT_StaticReport
        SHT_MdxEditor
        SHT_Subtotals
        ''' <summary>
        ''' An _Active name is not next to its base name. SHT_Dynamicdocument is 1 and
        ''' SHT_Dynamicdocument_Active is 7, a gap of six for the first four pairs, while SHT_Layout
        ''' is 12 and SHT_Layout_Active is 13.
        ''' </summary>
        SHT_Dynamicdocument_Active
        SHT_Designer_Active
        SHT_Dashboard_Active
        SHT_StaticReport_Active
        SHT_SteelBlue
        SHT_Layout
        SHT_Layout_Active
        SHT_Dark
        SHT_Light
        SHT_MaterialDesign
        SHT_MaterialDesign2
        SHT_MaterialDark
        SHT_MetroBlue
        SHT_MetroRed
        SHT_MetroSilver
        SHT_NormalYellow
        SHT_Maroon
        SHT_MintGreen
        SHT_Green
        SHT_NormalOlive
        SHT_NormalBlue
        SHT_NormalSilver
        ''' <summary>
        ''' SHT_NormalSlate is 29, the highest value, so a new distinct member placed right after it
        ''' takes 30 without shifting any others.
        ''' </summary>
        SHT_NormalSlate
        ' The other names the forms' designers use: headers drawn in the plain style.
        ACTIVE = SHT_None
        AdvancedGradient1 = SHT_None
        AllFull = SHT_None
        Alternate = SHT_None
        BOTTOM = SHT_None
        BandText = SHT_None
        BlueAreaArc = SHT_None
        BottomBlueDark = SHT_None
        BottomSilver = SHT_None
        Boxed = SHT_None
        ComputerGrid = SHT_None
        Cp3Color = SHT_None
        ''' <summary>
        ''' The brackets are needed because Default is a Visual Basic keyword.
        ''' </summary>
        [DEFAULT] = SHT_None
        DashboardPanelHeader = SHT_None
        Elegant = SHT_None
        ElipticProfessionalBlue = SHT_None
        ElipticProfessionalCream = SHT_None
        Excel2007 = SHT_None
        Excel2007Inactive = SHT_None
        FlatHeader = SHT_None
        Gradient = SHT_None
        GradientApp = SHT_None
        GradientBackArrow = SHT_None
        GradientBlock = SHT_None
        GradientVertical = SHT_None
        Gray = SHT_None
        H3 = SHT_None
        Header2 = SHT_None
        Large = SHT_None
        Listview = SHT_None
        MSOffice12 = SHT_None
        Main = SHT_None
        MediumHeader = SHT_None
        Medium_Center = SHT_None
        Metro = SHT_None
        MetroVista = SHT_None
        NoHeader = SHT_None
        Normal = SHT_None
        Office2003 = SHT_None
        Office2007 = SHT_None
        OneNote = SHT_None
        Opaque = SHT_None
        Outlook2003 = SHT_None
        OutlookGradient = SHT_None
        Popup = SHT_None
        ResourceEditor = SHT_None
        Standard = SHT_None
        Style3 = SHT_None
        SuperHeaderSimple = SHT_None
        Superheaders = SHT_None
        Thin = SHT_None
        TopXP = SHT_None
        UseBackColors = SHT_None
        UseHeaderStartAndEndColors = SHT_None
        VS2005 = SHT_None
        WinXPClassic = SHT_None
        Windows_XP = SHT_None
        none = SHT_None
        ''' <summary>
        ''' A member added after this line without a value would take 1, the same value as
        ''' SHT_Dynamicdocument.
        ''' </summary>
        twoColorsBitmap = SHT_None
    End Enum
End Namespace
