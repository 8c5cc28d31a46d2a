' Builds the cube dimension-selection dialog and produces the slicer member lists used as filters.
' The constructor labels the controls, hides the wizard navigation when the dialog only adds a
' filter, and then applies colours that match the current tool strip renderer. The GetWhereClause
' functions read the members on the filter axis of a query result's cell set and join their unique
' names with " ,|". The first leaves out members of the dimension or hierarchy tagged on
' mvarSelectedNode, which this file reads but does not set. The overload also drops one named
' member, and GetWhereClause2005 keeps only members named in the stored where clause.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Resources
Imports System.ComponentModel
Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdClientConstants
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.BusinessObjects
Imports GarroTix.Common
Imports CubesPlayer.Office2007Renderer
Imports System.Drawing
Imports System
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Windows.CP.GarroTixDockingManager
Imports GarroTix.Orion
Imports GarroTix.Orion.Core

Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogSelectDimension
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Declarations"


    ''' <summary>
    ''' When True, the constructor disables and hides the Back and Next buttons, so the dialog is a
    ''' single page rather than a step-by-step flow.
    ''' </summary>
    Dim IsitAddFilter As Boolean = False
#End Region

#Region "Constructors"
    ''' <summary>
    ''' MyCube is kept in mvarCube for the rest of the dialog. IsAddFilter only decides whether the
    ''' navigation buttons are shown.
    ''' </summary>
    Public Sub New(ByRef MyCube As AdomdInterop.Server.Cube, Optional ByVal IsAddFilter As Boolean = False)


        IsitAddFilter = IsAddFilter
        ' mvarFirstPass stays True while the controls are created, filled and labelled, and is
        ' cleared just before the colours are applied.
        mvarFirstPass = True
        InitializeComponent()
        mvarCube = MyCube
        InitialiseControlState()

        PrepareHeaderIcons()
        ' Each tooltip is bound to a tree view's window handle. This must come after
        ' InitializeComponent, because the tree views only exist once it has run.
        mvarDimensionsTooltip = New GarroTix.Common.Tooltips(Me.TreeViewDimensions.Handle.ToInt32, "", False)
        mvarMembersTooltip = New GarroTix.Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", False)
        mvarLevelsTooltip = New GarroTix.Common.Tooltips(Me.TreeViewLevel.Handle.ToInt32, "", False)
        ' Lets the form see key presses before the focused control handles them.
        Me.KeyPreview = True

        ' If any caption assignment throws, the exception is swallowed. The labels after the
        ' failing one keep the text InitializeComponent gave them.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_DIMENSION_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_DIMENSION_TITLE
            Me.tpDimensions.Title = My.Resources.CubePlayerLocalization.ELEMENT_DIMENSIONS
            Me.tpDimension.Title = My.Resources.CubePlayerLocalization.ELEMENT_DIMENSION
            Me.LabelAvailable.Text = My.Resources.CubePlayerLocalization.ELEMENT_AVAILABLE_DIMENSIONS
            Me.GroupBoxInclude.Text = My.Resources.CubePlayerLocalization.ELEMENT_INCLUDE_DIMENSION
            Me.GroupBoxSelection.Text = My.Resources.CubePlayerLocalization.MENU_SELECTION_TYPE
            Me.RadioButtonRows.Text = My.Resources.CubePlayerLocalization.ELEMENT_ROWS
            Me.RadioButtonColumn.Text = My.Resources.CubePlayerLocalization.ELEMENT_COLUMNS
            Me.RadioButtonMember.Text = My.Resources.CubePlayerLocalization.MENU_MEMBERS
            Me.RadioButtonLevel.Text = My.Resources.CubePlayerLocalization.MENU_LEVEL
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonBack.Text = My.Resources.CubePlayerLocalization.MENU_BACK
            Me.ButtonNext.Text = My.Resources.CubePlayerLocalization.MENU_NEXT
        Catch ex As Exception

        End Try
        ' In add-filter mode Back and Next are both disabled and hidden, leaving only the OK,
        ' Cancel and Help buttons.
        If IsitAddFilter Then
            ButtonBack.Enabled = False
            ButtonBack.Visible = False
            ButtonNext.Enabled = False
            ButtonNext.Visible = False
        End If

        mvarFirstPass = False
        ' Colours are applied last, after all the controls have been created and labelled.
        InitColors()
    End Sub


    Public Sub InitColors()
        Try
            Dim rendererType As Type = ToolStripManager.Renderer.GetType()
            ' The renderer is matched by exact type with Is, so a class derived from one of these
            ' renderers falls through to Case Else and gets the blue style.
            Select Case True
                Case rendererType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Case rendererType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                    ' The dark theme uses a mid-grey (142) for both panels and white text on
                    ' inactive tabs. The light theme below uses a pale grey (232) with dark panel
                    ' text.
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                    Me.tabMain.SuperHeaderType = SuperHeaderTypeEnum.Excel2007
                    Me.tabMain.TextInactiveColor = Color.White

                Case rendererType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                    Me.tabMain.SuperHeaderType = SuperHeaderTypeEnum.Excel2007Inactive
                    Me.tabMain.TextInactiveColor = Color.Black
                Case rendererType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                Case rendererType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' The form background ends up white whatever the theme, and also when setting the
            ' colours throws.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#End Region

#Region "Functions"
    ''' <summary>
    ''' Returns an empty string when the result, cube, cell set, filter axis, selected node or node
    ''' tag is missing. For example, with filter members [Time].[2001] and [Geo].[Spain] and the
    ''' Time dimension selected, it returns "[Geo].[Spain]".
    ''' </summary>
    Public Function GetWhereClause(ByRef MyQueryResult As AdomdInterop.QueryContext.QueryTableResult) As String

        'All filters currently in use
        '      A filter's | (pipe) separated list of members.

        '      * Multiple members separated by a comma signify an OR, while multiple 
        '    filters each on a single line signify an AND.

        '      * A member is represented by the full MDX description for that member.
        Dim WhereStr As String = ""
        Dim ml As AdomdInterop.Server.Level
        Dim bellever As Boolean
        Dim MyMember As Member
        Dim MyPosition As Position
        If MyQueryResult Is Nothing Then Return WhereStr
        If MyQueryResult.SelectedCube Is Nothing Then Return WhereStr
        If MyQueryResult.CellSet Is Nothing Then Return WhereStr
        If MyQueryResult.CellSet.FilterAxis Is Nothing Then Return WhereStr
        If mvarSelectedNode Is Nothing Then Return WhereStr
        If mvarSelectedNode.Tag Is Nothing Then Return WhereStr

        Dim dimTag As AdomdInterop.Server.Dimension
        Dim hierarchytag As AdomdInterop.Server.Heirarchy
        ' Each position on the filter axis is one slicer tuple, and each member in it is looked at
        ' once per position.
        For Each MyPosition In MyQueryResult.CellSet.FilterAxis.Positions
            For Each MyMember In MyPosition.Members

                ' If the member's level cannot be found in the cube, the member cannot be tied to
                ' the selected node, so it is kept.
                ml = MyQueryResult.SelectedCube.LevelFromUniqueName(MyMember.LevelName)
                bellever = False
                If Not ml Is Nothing Then
                    Select Case True
                        ' Only a Dimension or Heirarchy tag can exclude a member. A tag of any
                        ' other type keeps every member.
                        Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.Dimension)

                            dimTag = CType(mvarSelectedNode.Tag, AdomdInterop.Server.Dimension)

                            If ml.Dimension.UniqueName.Equals(dimTag.UniqueName) Then bellever = True

                        Case mvarSelectedNode.Tag.GetType Is GetType(AdomdInterop.Server.Heirarchy)
                            hierarchytag = CType(mvarSelectedNode.Tag, AdomdInterop.Server.Heirarchy)
                            If ml.Heirarchy.UniqueName.Equals(hierarchytag.UniqueName) Then bellever = True
                    End Select

                End If

                ' A slicer of several tuples has one position per tuple: a member already written
                ' is not written again.
                If Not bellever AndAlso Array.IndexOf(Split(WhereStr, " ,|"), MyMember.UniqueName) < 0 Then
                    ' Items are joined with " ,|", the same separator the duplicate check above
                    ' splits on.
                    If WhereStr <> "" Then WhereStr = WhereStr + " ,|"
                    WhereStr = WhereStr + MyMember.UniqueName
                End If


            Next
        Next

        If WhereStr <> "" Then
            Return WhereStr
        End If
        Return WhereStr
    End Function
    ''' <summary>
    ''' The same list for a filter being replaced: the replaced member MyUniqueName is left out
    ''' too, so the new selection takes its place. MyLevel is the replaced member's level.
    ''' </summary>
    Public Function GetWhereClause(ByRef MyQueryResult As AdomdInterop.QueryContext.QueryTableResult, ByRef MyLevel As AdomdInterop.Server.Level, ByVal MyUniqueName As String) As String
        ' Splits the full list, removes the replaced member and any empty pieces, and joins the
        ' rest again. For example, "[A].[x] ,|[B].[y]" with MyUniqueName "[A].[x]" gives
        ' "[B].[y]".
        Dim MyKept As New List(Of String)
        For Each MyItem As String In Split(GetWhereClause(MyQueryResult), " ,|")
            If MyItem <> "" AndAlso MyItem <> MyUniqueName Then MyKept.Add(MyItem)
        Next
        Return String.Join(" ,|", MyKept.ToArray())
    End Function
    Public Function GetWhereClause2005(ByRef MyQueryResult As AdomdInterop.QueryContext.QueryTableResult) As String

        'All filters currently in use
        '      A filter's | (pipe) separated list of members.

        '      * Multiple members separated by a comma signify an OR, while multiple 
        '    filters each on a single line signify an AND.

        '      * A member is represented by the full MDX description for that member.

        Dim WhereStr As String = String.Empty
        If MyQueryResult Is Nothing Then Return WhereStr
        If MyQueryResult.SelectedCube Is Nothing Then Return WhereStr
        If MyQueryResult.QueryTableFilters Is Nothing Then Return WhereStr
        ' When there are no QueryTableFilters, the stored WhereClause text is returned unchanged,
        ' without looking at the cell set.
        If MyQueryResult.QueryTableFilters.Count <= 0 Then
            If MyQueryResult.WhereClause <> "" Then
                Return MyQueryResult.WhereClause
            Else
                Return WhereStr
            End If

        End If
        If MyQueryResult.CellSet Is Nothing Then Return WhereStr
        If MyQueryResult.CellSet.FilterAxis Is Nothing Then Return WhereStr

        Dim MyMember As Member
        Dim MyPosition As Position
        For Each MyPosition In MyQueryResult.CellSet.FilterAxis.Positions
            For Each MyMember In MyPosition.Members
                ' A member is kept if its unique name appears anywhere inside the where clause
                ' text. The match is on a substring, not on whole items, and repeated members are
                ' not removed here.
                If MyQueryResult.WhereClause.Contains(MyMember.UniqueName) Then
                    If WhereStr <> "" Then WhereStr = WhereStr + " ,|"
                    WhereStr = WhereStr + MyMember.UniqueName
                End If

            Next
        Next

        If WhereStr <> "" Then
            Return WhereStr
        End If
        ' Returns String.Empty when no filter-axis member appears in the where clause.
        Return String.Empty
    End Function
#End Region




End Class
End Namespace
