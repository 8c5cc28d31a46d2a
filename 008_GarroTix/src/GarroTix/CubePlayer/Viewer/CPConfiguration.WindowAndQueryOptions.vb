' Keeps the viewer's window-layout and query options in an XML configuration document held by
' CPConfiguration, and exposes each one as a typed property. Most options sit in the first
' attribute, named value, of a cached XmlElement. Their getters parse that attribute and fall back
' to a fixed default on a missing, empty or unrecognized value, while their setters write the
' attribute and then save the whole document to the configuration file. ExchangeServer,
' ControlPanel and RibbonMinimized instead keep their text in a CDATA child and answer reads from
' a cached field. Their setters create the element under the configuration root node the first
' time, so the document, root node and file name must be set before any setter runs.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class CPConfiguration

#Region " Defines "

    ''' <summary>
    ''' Element name the ExchangeServer setter uses when it has to create its element under the root
    ''' node.
    ''' </summary>
    Const CP_EXCHANGE_SERVER As String = "ExchangeServer"
    ''' <summary>
    ''' Element name the RibbonMinimized setter uses when it has to create its element under the
    ''' root node.
    ''' </summary>
    Const CP_RIBBON_MINIMIZED As String = "RibbonMinimized"
#End Region

#Region " CP Store Settings "

    ''' <summary>
    ''' Elements for the three CDATA-backed options. Each stays Nothing until assigned; if it is
    ''' still Nothing when its property is set, the setter creates it, appends it to the root node
    ''' and stores the reference here.
    ''' </summary>
    Private mvarItemExchangeServer As XmlElement
    Private mvarItemRibbonMinimized As XmlElement
    Private mvarItemControlPanel As XmlElement
    ''' <summary>
    ''' Values returned directly by the ControlPanel, ExchangeServer and RibbonMinimized getters.
    ''' They are never reread from the document, so a read gives only what was last assigned to the
    ''' field.
    ''' </summary>
    Private mvarControlPanel As String
    Private mvarExchangeServer As String
    Private mvarRibbonMinimized As Boolean

    ''' <summary>
    ''' Elements whose first attribute, named value, holds one option. A Nothing element makes the
    ''' getter return its default, but the setter dereferences it directly, so it must be assigned
    ''' before any set.
    ''' </summary>
    Private mvarItemDWWorkspace As XmlElement
    Private mvarItemDWRegistered As XmlElement
    Private mvarItemDWOptions As XmlElement
    Private mvarItemDWSave As XmlElement
    Private mvarItemDiscardEmptyRows As XmlElement
    Private mvarItemDiscardEmptyColumns As XmlElement
    Private mvarItemAllowOnlyDistinctMembers As XmlElement
    Private mvarItemMeasureInColumn As XmlElement
    Private mvarItemAutoExecution As XmlElement
    Private mvarItemNonEmptyCrossJoin As XmlElement
    Private mvarItemTableDisplayMode As XmlElement
    Private mvarItemTableResultsDisplay As XmlElement


#Region " Result Table Options "
    ''' <summary>
    ''' How the workspace (WS), registered objects (RS) and project (PS) panels are arranged when
    ''' no saved layout exists. The first member is the default.
    ''' </summary>
    Public Enum DWOptionsEnum
        WSAboveRS
        RSAboveWS
        WSBeforeRS
        RSBeforeWS
        WSBelowRS
        PSAboveWS
        PSBelowWS
        WorkspaceOnly
        ProjectOnly
        None
    End Enum

    ''' <summary>
    ''' Maps the stored name back to a member, ignoring case. Only the first four members
    ''' (WSAboveRS, RSAboveWS, WSBeforeRS, RSBeforeWS) are recognized, and every other case yields
    ''' WSAboveRS.
    ''' </summary>
    Public Property DWOptions() As GarroTix.CubePlayer.Viewer.CPConfiguration.DWOptionsEnum

        Get

            If mvarItemDWOptions Is Nothing Then Return DWOptionsEnum.WSAboveRS

            ' Only the first attribute is examined: an element that has a value attribute in
            ' second place still reads as the default.
            If mvarItemDWOptions.Attributes.Count <= 0 Then Return DWOptionsEnum.WSAboveRS
            If Not mvarItemDWOptions.Attributes(0).Name = "value" Then Return DWOptionsEnum.WSAboveRS
            If mvarItemDWOptions.Attributes(0).Value Is Nothing Then Return DWOptionsEnum.WSAboveRS
            ' A value made only of whitespace counts as empty, and so does one that is blank after
            ' Trim.
            If mvarItemDWOptions.Attributes(0).Value.Trim = "" Then Return DWOptionsEnum.WSAboveRS

            Dim s As String

            ' Upper-casing both sides makes the match case-insensitive. For example, a stored
            ' "rsbeforews" becomes "RSBEFOREWS", equals RSBeforeWS.ToString().ToUpper(), and
            ' returns RSBeforeWS.
            s = mvarItemDWOptions.Attributes(0).Value.ToUpper()

            If s = DWOptionsEnum.WSAboveRS.ToString().ToUpper() Then Return DWOptionsEnum.WSAboveRS
            If s = DWOptionsEnum.RSAboveWS.ToString().ToUpper() Then Return DWOptionsEnum.RSAboveWS
            If s = DWOptionsEnum.WSBeforeRS.ToString().ToUpper() Then Return DWOptionsEnum.WSBeforeRS
            If s = DWOptionsEnum.RSBeforeWS.ToString().ToUpper() Then Return DWOptionsEnum.RSBeforeWS

            ' Any other text ends here, including names such as WorkspaceOnly or ProjectOnly.
            Return DWOptionsEnum.WSAboveRS

        End Get
        Set(ByVal Value As GarroTix.CubePlayer.Viewer.CPConfiguration.DWOptionsEnum)

            ' The member name is written unchanged, for example "RSBeforeWS", which the getter
            ' then matches case-insensitively.
            mvarItemDWOptions.SetAttribute("value", Value.ToString())
            ' Each set rewrites the entire file at once with no batching, so changing several
            ' options in a row saves the file once per change.
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

#End Region

#Region " Options "

    ''' <summary>
    ''' Defaults to True. Only a value attribute that reads "false" in any case hides the explorer;
    ''' text such as "0" or "no" reads as True.
    ''' </summary>
    Public Property ShowWorkspaceExplorer() As Boolean

        Get

            If mvarItemDWWorkspace Is Nothing Then Return True

            If mvarItemDWWorkspace.Attributes.Count <= 0 Then Return True
            If Not mvarItemDWWorkspace.Attributes(0).Name = "value" Then Return True
            If mvarItemDWWorkspace.Attributes(0).Value Is Nothing Then Return True
            If mvarItemDWWorkspace.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemDWWorkspace.Attributes(0).Value.ToUpper()

            ' The comparison runs after ToUpper, so "true", "True" and "TRUE" all match.
            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            ' XmlConvert.ToString writes the lowercase "true" or "false", which the upper-cased
            ' comparison in the getter reads back.
            mvarItemDWWorkspace.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Same parsing as ShowWorkspaceExplorer, with a default of True. Only a case-insensitive
    ''' "false" in the first attribute, named value, returns False.
    ''' </summary>
    Public Property ShowRegisteredObjectsExplorer() As Boolean

        Get

            If mvarItemDWRegistered Is Nothing Then Return True

            If mvarItemDWRegistered.Attributes.Count <= 0 Then Return True
            If Not mvarItemDWRegistered.Attributes(0).Name = "value" Then Return True
            If mvarItemDWRegistered.Attributes(0).Value Is Nothing Then Return True
            If mvarItemDWRegistered.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemDWRegistered.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemDWRegistered.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Defaults to True. A missing element, an empty attribute or an unrecognized word all read as
    ''' True, so only a stored "false" turns it off.
    ''' </summary>
    Public Property SaveWindowLayout() As Boolean

        Get

            If mvarItemDWSave Is Nothing Then Return True

            If mvarItemDWSave.Attributes.Count <= 0 Then Return True
            If Not mvarItemDWSave.Attributes(0).Name = "value" Then Return True
            If mvarItemDWSave.Attributes(0).Value Is Nothing Then Return True
            If mvarItemDWSave.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemDWSave.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemDWSave.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property


    ''' <summary>
    ''' Unlike the other flags here, this one defaults to False. Only a case-insensitive "true"
    ''' turns it on, and a missing element or text such as "1" reads as False.
    ''' </summary>
    Public Property AllowDistinctMembers() As Boolean

        Get

            If mvarItemAllowOnlyDistinctMembers Is Nothing Then Return False

            If mvarItemAllowOnlyDistinctMembers.Attributes.Count <= 0 Then Return False
            If Not mvarItemAllowOnlyDistinctMembers.Attributes(0).Name = "value" Then Return False
            If mvarItemAllowOnlyDistinctMembers.Attributes(0).Value Is Nothing Then Return False
            If mvarItemAllowOnlyDistinctMembers.Attributes(0).Value.Trim = "" Then Return False

            Dim s As String

            s = mvarItemAllowOnlyDistinctMembers.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return False

        End Get
        Set(ByVal Value As Boolean)

            mvarItemAllowOnlyDistinctMembers.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property


    ''' <summary>
    ''' Defaults to True. Only a stored "false", matched without regard to case, makes it return
    ''' False.
    ''' </summary>
    Public Property DiscardEmptyRows() As Boolean

        Get

            If mvarItemDiscardEmptyRows Is Nothing Then Return True

            If mvarItemDiscardEmptyRows.Attributes.Count <= 0 Then Return True
            If Not mvarItemDiscardEmptyRows.Attributes(0).Name = "value" Then Return True
            If mvarItemDiscardEmptyRows.Attributes(0).Value Is Nothing Then Return True
            If mvarItemDiscardEmptyRows.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemDiscardEmptyRows.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemDiscardEmptyRows.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Same rules as DiscardEmptyRows: True unless the first attribute is value and reads "false"
    ''' in any case.
    ''' </summary>
    Public Property DiscardEmptyColumns() As Boolean

        Get

            If mvarItemDiscardEmptyColumns Is Nothing Then Return True

            If mvarItemDiscardEmptyColumns.Attributes.Count <= 0 Then Return True
            If Not mvarItemDiscardEmptyColumns.Attributes(0).Name = "value" Then Return True
            If mvarItemDiscardEmptyColumns.Attributes(0).Value Is Nothing Then Return True
            If mvarItemDiscardEmptyColumns.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemDiscardEmptyColumns.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemDiscardEmptyColumns.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property


    ''' <summary>
    ''' Defaults to True. Anything other than a case-insensitive "false" in the value attribute,
    ''' including no element at all, returns True.
    ''' </summary>
    Public Property IsMeasureInColumn() As Boolean

        Get

            If mvarItemMeasureInColumn Is Nothing Then Return True

            If mvarItemMeasureInColumn.Attributes.Count <= 0 Then Return True
            If Not mvarItemMeasureInColumn.Attributes(0).Name = "value" Then Return True
            If mvarItemMeasureInColumn.Attributes(0).Value Is Nothing Then Return True
            If mvarItemMeasureInColumn.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemMeasureInColumn.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemMeasureInColumn.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Defaults to True, parsed the same way as the other boolean options in this class.
    ''' </summary>
    Public Property IsAutoExecution() As Boolean

        Get

            If mvarItemAutoExecution Is Nothing Then Return True

            If mvarItemAutoExecution.Attributes.Count <= 0 Then Return True
            If Not mvarItemAutoExecution.Attributes(0).Name = "value" Then Return True
            If mvarItemAutoExecution.Attributes(0).Value Is Nothing Then Return True
            If mvarItemAutoExecution.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemAutoExecution.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemAutoExecution.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property


    ''' <summary>
    ''' Defaults to True. Only a stored "false", in any case, returns False.
    ''' </summary>
    Public Property NonEmptyCrossJoin() As Boolean

        Get

            If mvarItemNonEmptyCrossJoin Is Nothing Then Return True

            If mvarItemNonEmptyCrossJoin.Attributes.Count <= 0 Then Return True
            If Not mvarItemNonEmptyCrossJoin.Attributes(0).Name = "value" Then Return True
            If mvarItemNonEmptyCrossJoin.Attributes(0).Value Is Nothing Then Return True
            If mvarItemNonEmptyCrossJoin.Attributes(0).Value.Trim = "" Then Return True

            Dim s As String

            s = mvarItemNonEmptyCrossJoin.Attributes(0).Value.ToUpper()

            If s = "TRUE" Then Return True
            If s = "FALSE" Then Return False

            Return True

        End Get
        Set(ByVal Value As Boolean)

            mvarItemNonEmptyCrossJoin.SetAttribute("value", XmlConvert.ToString(Value))
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Defaults to TopLeft_BottomRight for a missing element, a missing, empty or misplaced value
    ''' attribute, or an unknown name.
    ''' </summary>
    Public Property QueryDisplayMode() As Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum

        Get

            If mvarItemTableDisplayMode Is Nothing Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight

            If mvarItemTableDisplayMode.Attributes.Count <= 0 Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight
            If Not mvarItemTableDisplayMode.Attributes(0).Name = "value" Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight
            If mvarItemTableDisplayMode.Attributes(0).Value Is Nothing Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight
            If mvarItemTableDisplayMode.Attributes(0).Value.Trim = "" Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight

            Dim s As String

            ' No ToUpper here, so the match is case-sensitive. For example, "topleft_topright"
            ' does not equal TopLeft_TopRight.ToString() and falls through to TopLeft_BottomRight,
            ' unlike the DWOptions getter.
            s = mvarItemTableDisplayMode.Attributes(0).Value

            If s = QueryContext.DisplayModeEnum.TopLeft_TopRight.ToString Then Return QueryContext.DisplayModeEnum.TopLeft_TopRight
            If s = QueryContext.DisplayModeEnum.TopLeft_BottomRight.ToString Then Return QueryContext.DisplayModeEnum.TopLeft_BottomRight
            If s = QueryContext.DisplayModeEnum.BottomLeft_TopRight.ToString Then Return QueryContext.DisplayModeEnum.BottomLeft_TopRight
            If s = QueryContext.DisplayModeEnum.BottomLeft_BottomRight.ToString Then Return QueryContext.DisplayModeEnum.BottomLeft_BottomRight

            Return QueryContext.DisplayModeEnum.TopLeft_BottomRight

        End Get
        Set(ByVal Value As Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum)

            ' Writes the exact member name, which is the only form the case-sensitive getter
            ' accepts.
            mvarItemTableDisplayMode.SetAttribute("value", Value.ToString())
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Defaults to Normal. Stored names must match a member's ToString() exactly, including case,
    ''' because this getter does not upper-case.
    ''' </summary>
    Public Property QueryTableResultsMode() As Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum

        Get

            If mvarItemTableResultsDisplay Is Nothing Then Return QueryContext.GridResultsModeEnum.Normal

            If mvarItemTableResultsDisplay.Attributes.Count <= 0 Then Return QueryContext.GridResultsModeEnum.Normal
            If Not mvarItemTableResultsDisplay.Attributes(0).Name = "value" Then Return QueryContext.GridResultsModeEnum.Normal
            If mvarItemTableResultsDisplay.Attributes(0).Value Is Nothing Then Return QueryContext.GridResultsModeEnum.Normal
            If mvarItemTableResultsDisplay.Attributes(0).Value.Trim = "" Then Return QueryContext.GridResultsModeEnum.Normal

            Dim s As String

            s = mvarItemTableResultsDisplay.Attributes(0).Value

            If s = QueryContext.GridResultsModeEnum.Normal.ToString() Then Return QueryContext.GridResultsModeEnum.Normal
            If s = QueryContext.GridResultsModeEnum.TOP_25.ToString() Then Return QueryContext.GridResultsModeEnum.TOP_25
            If s = QueryContext.GridResultsModeEnum.TOP_100.ToString() Then Return QueryContext.GridResultsModeEnum.TOP_100
            If s = QueryContext.GridResultsModeEnum.TOP_1000.ToString() Or s = QueryContext.GridResultsModeEnum.TOP_1000.ToString() Then Return QueryContext.GridResultsModeEnum.TOP_1000
            If s = QueryContext.GridResultsModeEnum.TOP_10_Percent.ToString() Then Return QueryContext.GridResultsModeEnum.TOP_10_Percent
            If s = QueryContext.GridResultsModeEnum.TOP_25_Percent.ToString() Then Return QueryContext.GridResultsModeEnum.TOP_25_Percent
            If s = QueryContext.GridResultsModeEnum.BOTTOM_25.ToString() Then Return QueryContext.GridResultsModeEnum.BOTTOM_25
            If s = QueryContext.GridResultsModeEnum.BOTTOM_100.ToString() Then Return QueryContext.GridResultsModeEnum.BOTTOM_100
            If s = QueryContext.GridResultsModeEnum.BOTTOM_1000.ToString() Then Return QueryContext.GridResultsModeEnum.BOTTOM_1000
            If s = QueryContext.GridResultsModeEnum.BOTTOM_10_Percent.ToString() Then Return QueryContext.GridResultsModeEnum.BOTTOM_10_Percent

            ' Any name not tested above, for example a differently cased "top_25", returns Normal.
            Return QueryContext.GridResultsModeEnum.Normal

        End Get
        Set(ByVal Value As Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum)

            ' Writes the member name, for example "TOP_100", so the getter can match it exactly.
            mvarItemTableResultsDisplay.SetAttribute("value", Value.ToString())
            mvarConfigurationDocument.Save(mvarConfigurationFileName)

        End Set

    End Property

    ''' <summary>
    ''' Reads return mvarExchangeServer, not the document, so they show what was last assigned even
    ''' if the file was changed outside this object.
    ''' </summary>
    Public Property ExchangeServer() As String

        Get
            Return mvarExchangeServer
        End Get
        Set(ByVal Value As String)
            Dim cds As XmlCDataSection
            ' First set on a document without this element: create it, append it to the root node,
            ' and give it a CDATA child. For example, setting "abc" produces
            ' <ExchangeServer><![CDATA[abc]]></ExchangeServer> and saves the file.
            If mvarItemExchangeServer Is Nothing Then

                mvarItemExchangeServer = mvarConfigurationDocument.CreateElement(CP_EXCHANGE_SERVER)
                mvarConfigurationRootNode.AppendChild(mvarItemExchangeServer)

                cds = mvarConfigurationDocument.CreateCDataSection(Value)
                mvarItemExchangeServer.AppendChild(cds)
                mvarConfigurationDocument.Save(mvarConfigurationFileName)
                mvarExchangeServer = Value
            Else
                ' The element exists but has no children, so a CDATA child is added and the file
                ' saved, as on first creation.
                If mvarItemExchangeServer.ChildNodes Is Nothing Or mvarItemExchangeServer.ChildNodes.Count <= 0 Then
                    cds = mvarConfigurationDocument.CreateCDataSection(Value)
                    mvarItemExchangeServer.AppendChild(cds)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    mvarExchangeServer = Value
                Else
                    ' Exact type test: only when the first child is an XmlCDataSection is its text
                    ' replaced and the file saved. If the first child is any other node, such as
                    ' plain text, the document stays as it is and only the cached field takes the
                    ' new value.
                    If mvarItemExchangeServer.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                        cds = CType(mvarItemExchangeServer.ChildNodes(0), XmlCDataSection)
                        cds.Value = Value
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    End If
                    mvarExchangeServer = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Reads return mvarControlPanel. The setter follows the same create, append or update sequence
    ''' as ExchangeServer, using the element named by CP_CONTROL_PANEL.
    ''' </summary>
    Public Property ControlPanel() As String

        Get
            Return mvarControlPanel
        End Get
        Set(ByVal Value As String)
            Dim cds As XmlCDataSection
            ' Creates and attaches the element only on the first set; after that the reference
            ' held in mvarItemControlPanel is reused.
            If mvarItemControlPanel Is Nothing Then
                mvarItemControlPanel = mvarConfigurationDocument.CreateElement(CP_CONTROL_PANEL)
                mvarConfigurationRootNode.AppendChild(mvarItemControlPanel)

                cds = mvarConfigurationDocument.CreateCDataSection(Value)
                mvarItemControlPanel.AppendChild(cds)
                mvarConfigurationDocument.Save(mvarConfigurationFileName)
                mvarControlPanel = Value
            Else
                If mvarItemControlPanel.ChildNodes Is Nothing Or mvarItemControlPanel.ChildNodes.Count <= 0 Then
                    cds = mvarConfigurationDocument.CreateCDataSection(Value)
                    mvarItemControlPanel.AppendChild(cds)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    mvarControlPanel = Value
                Else
                    ' Only a first child of type XmlCDataSection is updated and saved; otherwise
                    ' only mvarControlPanel changes.
                    If mvarItemControlPanel.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                        cds = CType(mvarItemControlPanel.ChildNodes(0), XmlCDataSection)
                        cds.Value = Value
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    End If
                    mvarControlPanel = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' The flag is stored as CDATA text "true" or "false" produced by XmlConvert, but reads return
    ''' the cached mvarRibbonMinimized field, not the parsed text.
    ''' </summary>
    Public Property RibbonMinimized() As Boolean

        Get
            Return CType(mvarRibbonMinimized, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            Dim cds As XmlCDataSection
            ' First set: create the element under the root node with a CDATA child holding the
            ' lowercase boolean text, save the file, then cache the value.
            If mvarItemRibbonMinimized Is Nothing Then
                mvarItemRibbonMinimized = mvarConfigurationDocument.CreateElement(CP_RIBBON_MINIMIZED)
                mvarConfigurationRootNode.AppendChild(mvarItemRibbonMinimized)

                cds = mvarConfigurationDocument.CreateCDataSection(XmlConvert.ToString(CType(Value, Boolean)))
                mvarItemRibbonMinimized.AppendChild(cds)
                mvarConfigurationDocument.Save(mvarConfigurationFileName)
                mvarRibbonMinimized = Value
            Else
                ' The element exists but is empty, so the CDATA child is appended, the file saved
                ' and the value cached.
                If mvarItemRibbonMinimized.ChildNodes Is Nothing Or mvarItemRibbonMinimized.ChildNodes.Count <= 0 Then
                    cds = mvarConfigurationDocument.CreateCDataSection(XmlConvert.ToString(CType(Value, Boolean)))
                    mvarItemRibbonMinimized.AppendChild(cds)
                    mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    mvarRibbonMinimized = Value
                Else
                    ' Updates the text only when the first child is exactly a CDATA section. With
                    ' any other first child the file is not written, and only the cached value
                    ' changes.
                    If mvarItemRibbonMinimized.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                        cds = CType(mvarItemRibbonMinimized.ChildNodes(0), XmlCDataSection)
                        cds.Value = XmlConvert.ToString(CType(Value, Boolean))
                        mvarConfigurationDocument.Save(mvarConfigurationFileName)
                    End If
                    mvarRibbonMinimized = Value
                End If
            End If

        End Set
    End Property

#End Region


#End Region

End Class
End Namespace
