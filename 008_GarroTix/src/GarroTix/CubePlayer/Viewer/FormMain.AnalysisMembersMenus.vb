' Builds and handles the ribbon menus that run analysis commands on the hierarchies of the current
' query result, and reports whether export to a report server is allowed for the active document.
' The two Prepare routines rebuild the HowMany and ShowMe menus from
' QueryResult.CPColumnQueryHierarchies, creating one button per non-measure hierarchy and storing
' that hierarchy in the button's Tag. A click lands in a handler that reads the Tag back and
' passes the hierarchy to CubePlayerResultsTableSource. Other entry points look at the type of the
' docked form that is active and forward the request to that form. Express edition users get a
' restriction message instead of HowMany or ShowMe.
Option Explicit On
Option Strict On

Imports C1.Win.C1Ribbon
Imports C1.Win.C1FlexGrid

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.DockingManager
Imports GarroTix.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.Licensing
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Analysis

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
        Implements IApplication, IParticle

#Region " M e n u s "

#Region " M e n u s / P r o p e r t i e s "

#Region " T a b   M e n u s "

#Region " T a b   M e n u   ""N a v i g a t e   &   D r i l l   &   S e l e c t   "" "


#End Region

#Region " T a b   M e n u   ""V i e w   &   L a y o u t   &   C o l o r s   &   F o n t s   "" "

#End Region

#Region " T a b   M e n u   ""O r g a n i z e   &   R e p o r t   "" "

#End Region

#Region " T a b   M e n u   ""S e l e c t I o n   &   A n a l y s i s   "" "

#End Region

#Region " T a b   M e n u   ""R u l e s   &   I n p u t   &   L o c k   "" "

#End Region

#Region " T a b   M e n u   ""T i m e   &   B u d g e t   &   F o r e c a s t i n g   "" "

#End Region

#Region " T a b   M e n u   ""M e t h o d   &   L i n k   &   S o l v e   "" "

#End Region

#End Region

#End Region

#Region " T o o l T i p s "

#End Region

#Region " M e n u   L o o k   &   F e e l "

#End Region

#End Region

#Region " E v e n t   H a n d l e r s   Tables "

#Region " Tables "
#Region " M e n u s   T a b   N a v i g a t e   &   D r i l l   &   S e l e c t   A n a l y s i s "
        ''' <summary>
        ''' Forwards Organize Members to the active docked document, chosen by the full type name of
        ''' its form. It does nothing when no document is active, when the form has no Tag, or when
        ''' the type name matches no case below.
        ''' </summary>
        Private Overloads Sub OnMenuTableOrganizeMembers(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTableOrganizeMembers.Click

            ' Both guards have to pass before the Select below reads
            ' ActiveDocument.DockHandler.Form, so a missing document or an untagged form ends the
            ' call quietly.
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            ' Forms are matched by full type name as a string, so renaming or moving one of these
            ' classes to another namespace would drop it into no case without any error.
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableOrganizeMembers()

                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableOrganizeMembers()

                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableOrganizeMembers()

                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource", "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"

                Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
                    CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).OnTableOrganizeMembers()

            End Select

        End Sub
        ''' <summary>
        ''' Click target for buttons built by PrepareHowManyAnalysisMenus, which wires it with
        ''' AddHandler. It recovers the hierarchy stored in the button's Tag and hands it to
        ''' CubePlayerResultsTableSource.OnMenuAnalysisHowMany.
        ''' </summary>
        Private Sub OnMenuHowManyAnalysisMembers(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If MySender Is Nothing Then Exit Sub
            ' The check compares exact types, so a sender of any class derived from RibbonButton
            ' is rejected too.
            If Not MySender.GetType() Is GetType(RibbonButton) Then Exit Sub

            Dim RibbonButton As RibbonButton = CType(MySender, C1.Win.C1Ribbon.RibbonButton)
            If RibbonButton Is Nothing Then Exit Sub
            If RibbonButton.Tag Is Nothing Then Exit Sub
            ' The Tag has to be exactly a Heirarchy, the object placed there when the menu was
            ' built. Any other Tag ends the click without doing anything.
            If Not RibbonButton.Tag.GetType() Is GetType(Heirarchy) Then Exit Sub

            ' In Express edition the command never runs; EditionRestrictionMessasge receives the
            ' key "HowMany".
            If MainForm.ProductEdition = License.ProductLevelEnum.Express Then
                EditionRestrictionMessasge("HowMany")
            Else
                Dim Hierarchy As Heirarchy = CType(RibbonButton.Tag, Heirarchy)
                CubePlayerResultsTableSource.OnMenuAnalysisHowMany(Hierarchy)
            End If

        End Sub
        ''' <summary>
        ''' Click target for buttons built by PrepareShowMeAnalysisMenus. It runs the same sender,
        ''' Tag and edition checks as the HowMany handler, then passes the hierarchy to
        ''' OnMenuAnalysisIsolateMembers.
        ''' </summary>
        Private Sub OnMenuShowMeAnalysisMembers(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If MySender Is Nothing Then Exit Sub
            If Not MySender.GetType() Is GetType(RibbonButton) Then Exit Sub

            Dim RibbonButton As RibbonButton = CType(MySender, C1.Win.C1Ribbon.RibbonButton)
            If RibbonButton Is Nothing Then Exit Sub
            If RibbonButton.Tag Is Nothing Then Exit Sub
            If Not RibbonButton.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then Exit Sub

            If MainForm.ProductEdition = License.ProductLevelEnum.Express Then
                ' Express edition gets the restriction message under the key "ShowMe" and nothing
                ' is isolated.
                EditionRestrictionMessasge("ShowMe")
            Else
                Dim Hierarchy As Heirarchy = CType(RibbonButton.Tag, Heirarchy)
                CubePlayerResultsTableSource.OnMenuAnalysisIsolateMembers(Hierarchy)
            End If

        End Sub
        ''' <summary>
        ''' Passes the hierarchy in the clicked button's Tag to
        ''' CubePlayerResultsTableSource.OnMenuOrganizeMembers. Unlike the HowMany and ShowMe
        ''' handlers it has no edition check.
        ''' </summary>
        Private Sub OnMenuOrganizeMembers(ByVal MySender As Object, ByVal MyEvent As EventArgs)
            If MySender Is Nothing Then Exit Sub
            ' As in the other handlers, this is an exact type match, not an inheritance check.
            If Not MySender.GetType() Is GetType(C1.Win.C1Ribbon.RibbonButton) Then Exit Sub

            Dim RibbonButton As C1.Win.C1Ribbon.RibbonButton = CType(MySender, C1.Win.C1Ribbon.RibbonButton)
            If RibbonButton Is Nothing Then Exit Sub
            If RibbonButton.Tag Is Nothing Then Exit Sub
            If Not RibbonButton.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then Exit Sub

            Dim Hierarchy As Heirarchy = CType(RibbonButton.Tag, Heirarchy)
            CubePlayerResultsTableSource.OnMenuOrganizeMembers(Hierarchy)

            ' FocusEnsure is called only after the organize call has returned; an invalid sender
            ' or Tag exits before it.
            FocusEnsure()

        End Sub

        ''' <summary>
        ''' Rebuilds the HowMany menu from the column hierarchies of QueryResult. It adds items only
        ''' when at least one of those hierarchies is a measure hierarchy, and it never adds a
        ''' button for a measure hierarchy itself.
        ''' </summary>
        Private Sub PrepareHowManyAnalysisMenus()
            ' The menu is cleared first, so every early exit below leaves it empty instead of
            ' holding buttons from an earlier result.
            MenuTableAnalysisHowMany.Items.Clear()

            If QueryResult Is Nothing Then Exit Sub
            If QueryResult.CPColumnQueryHierarchies Is Nothing Then Exit Sub
            ' A count of zero or less exits here, before the measure scan.
            If QueryResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Sub

            Dim Measure As Boolean
            Dim Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim Button As C1.Win.C1Ribbon.RibbonButton

            Dim HierName As String = ""
            Dim Origin As Integer
            Dim IsSelectable As Boolean

            ' First pass: sets Measure when any column hierarchy is a measure hierarchy. With no
            ' measures on columns there is nothing to count, so the menu stays empty.
            Measure = False
            For Each Hierarchy In QueryResult.CPColumnQueryHierarchies
                If Hierarchy.IsMeasureHierarchy Then Measure = True
            Next

            If Not Measure Then Exit Sub

            ' Second pass: each non-measure hierarchy produces exactly one button, because every
            ' branch below assigns Button.
            For Each Hierarchy In QueryResult.CPColumnQueryHierarchies

                Button = Nothing
                If Not Hierarchy.IsMeasureHierarchy Then

                    'HERE WE ARE GOING TO CHECK FOR STANDARD DIMENSION HIERARCHIES
                    If Hierarchy.UniqueName.Equals(Hierarchy.Dimension.UniqueName) Then
                        ' Select Case True idiom: the first Case whose Boolean equals True is
                        ' taken. A dimension that is both standard and time therefore gets the
                        ' standard icon. When no flag is set, Case Else uses the same icon as the
                        ' standard case.
                        IsSelectable = True
                        Select Case IsSelectable
                            Case Hierarchy.Dimension.IsStandardDimension

                                ' Hierarchies whose unique name equals their dimension's unique
                                ' name are labelled with the dimension's Name, not a
                                ' bracket-stripped unique name.
                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(6))
                                AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                            Case Hierarchy.Dimension.IsTimeDimension

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(9))
                                AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                            Case Hierarchy.Dimension.IsMeasureDimension

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(10))
                                AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                            Case Else

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(6))
                                AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                        End Select
                    Else
                        'HERE WE ARE GOING TO DO THE ACTUAL WORK

                        HierName = ""

                        ' Other hierarchies are labelled with the unique name minus every square
                        ' bracket, so "[Time].[Fiscal]" becomes "Time.Fiscal".
                        HierName = Hierarchy.UniqueName
                        HierName = Replace(HierName, "[", "")
                        HierName = Replace(HierName, "]", "")

                        ' The icon depends on HierarchyOrigin only for AnalysisServices2000
                        ' servers. Every other server type falls through to one fixed icon.
                        If Hierarchy.ServerType = OlapServerType.AnalysisServices2000 Then

                            'NOTE WE CHECK FOR TYPE OF HIERARCHY
                            Origin = CInt(Hierarchy.HierarchyOrigin)
                            ' Origins 1, 2 and 3 each get their own icon, and any other value
                            ' reuses the icon of origin 1.
                            Select Case Origin

                                Case 2
                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(48))
                                    AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers

                                Case 3

                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(47))
                                    AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                                Case 1

                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(46))
                                    AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                                Case Else

                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(46))
                                    AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers
                            End Select
                        Else
                            Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(11))
                            AddHandler Button.Click, AddressOf OnMenuHowManyAnalysisMembers

                        End If

                    End If

                    ' The Tag carries the Heirarchy object that OnMenuHowManyAnalysisMembers later
                    ' reads back and type-checks.
                    If Not Button Is Nothing Then
                        Button.Tag = Hierarchy
                        Me.MenuTableAnalysisHowMany.Items.Add(Button)
                    End If

                End If

            Next

        End Sub
        ''' <summary>
        ''' Rebuilds the ShowMe menu the same way PrepareHowManyAnalysisMenus builds HowMany, except
        ''' that there is no measure pre-check: non-measure column hierarchies get buttons even when
        ''' no measure is on columns.
        ''' </summary>
        Private Sub PrepareShowMeAnalysisMenus()
            MenuTableAnalysisShowMe.Items.Clear()

            ' The menu was already cleared above, so any of these exits leaves ShowMe empty.
            If QueryResult Is Nothing Then Exit Sub
            If QueryResult.CPColumnQueryHierarchies Is Nothing Then Exit Sub
            If QueryResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Sub

            Dim Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            Dim Button As C1.Win.C1Ribbon.RibbonButton

            Dim HierName As String = ""
            Dim Origin As Integer
            Dim IsSelectable As Boolean

            ' Measure hierarchies are skipped, so a result whose column hierarchies are all
            ' measures produces an empty menu.
            For Each Hierarchy In QueryResult.CPColumnQueryHierarchies

                Button = Nothing
                If Not Hierarchy.IsMeasureHierarchy Then

                    'HERE WE ARE GOING TO CHECK FOR STANDARD DIMENSION HIERARCHIES.
                    If Hierarchy.UniqueName.Equals(Hierarchy.Dimension.UniqueName) Then
                        IsSelectable = True
                        ' The first true dimension flag, in the order standard, time, measure,
                        ' picks the icon, and Case Else shares the standard icon.
                        Select Case IsSelectable
                            Case Hierarchy.Dimension.IsStandardDimension

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(6))
                                AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                            Case Hierarchy.Dimension.IsTimeDimension

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(9))
                                AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                            Case Hierarchy.Dimension.IsMeasureDimension

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(10))
                                AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                            Case Else

                                Button = New C1.Win.C1Ribbon.RibbonButton(Hierarchy.Dimension.Name, ImageList16Olap.Images(6))
                                AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                        End Select
                    Else
                        'NOTE NOW WE ARE GOING TO DO THE ACTUAL WORK
                        HierName = ""

                        ' For example, "[Product].[Brand]" becomes the label "Product.Brand". A
                        ' hierarchy name that itself contains brackets loses them as well.
                        HierName = Hierarchy.UniqueName
                        HierName = Replace(HierName, "[", "")
                        HierName = Replace(HierName, "]", "")

                        ' HierarchyOrigin only chooses among icons 46, 47 and 48 for
                        ' AnalysisServices2000 servers; every other server type uses icon 11.
                        If Hierarchy.ServerType = OlapServerType.AnalysisServices2000 Then
                            'NOTE WE CHECK FOR TYPE OF HIERARCHY
                            Origin = CInt(Hierarchy.HierarchyOrigin)
                            Select Case Origin

                                Case 2
                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(48))
                                    AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers

                                Case 3
                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(47))
                                    AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers

                                Case 1
                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(46))
                                    AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                                Case Else
                                    Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(46))
                                    AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                            End Select
                        Else
                            Button = New C1.Win.C1Ribbon.RibbonButton(HierName, ImageList16Olap.Images(11))
                            AddHandler Button.Click, AddressOf OnMenuShowMeAnalysisMembers
                        End If

                    End If

                    ' The Tag is what OnMenuShowMeAnalysisMembers reads back and type-checks on
                    ' click.
                    If Not Button Is Nothing Then
                        Button.Tag = Hierarchy
                        Me.MenuTableAnalysisShowMe.Items.Add(Button)
                    End If

                End If
            Next

        End Sub
#End Region

#End Region


#End Region

#Region " U t i l i t y    R o u t i n e s "

#Region " A c t i v a t i o n   S t a t e "

#End Region


#Region " E x p o r t _ t o   R e p o r t   S e r v e r   A c t i o n  "
        ''' <summary>
        ''' Reports whether Export to Report Server should be available, by asking the active docked
        ''' form for one of its own flags. Each form type is matched by its full type name.
        ''' </summary>
        Private Function IsExporttoReportServerEnabled() As Boolean

            ' No active document, or a form with no Tag, returns False, just as the guards in
            ' OnMenuTableOrganizeMembers exit early.
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            ' The flag asked for differs by form: the dashboard source returns
            ' IsPrintPreviewEnabled, and the designer and results sources return
            ' IsTableDisplayEnabled.
            Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPrintPreviewEnabled


                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled


                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                    Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled


                ' For the ABC analysis designer, the answer is whether its ABC table panel is
                ' present.
                Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
                    Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsABCTablePanelPresent

                ' Any other form type, including the static report and drill-through forms handled
                ' elsewhere in this class, returns False.
                Case Else
                    Return False

            End Select

        End Function
#End Region

        ''' <summary>
        ''' Fixed XML namespace string; every call returns the same constant.
        ''' </summary>
        Friend ReadOnly Property Reportxmlns() As String
            Get
                Return "http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition"

            End Get
        End Property
        ''' <summary>
        ''' Fixed namespace string returned unchanged on every call, kept beside Reportxmlns for use
        ''' as a second, prefixed namespace.
        ''' </summary>
        Friend ReadOnly Property Reportxmlns_rd() As String
            Get
                Return "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner"

            End Get
        End Property

        ' CR32818 
        Friend ReadOnly Property ReportFieldMeasure(ByVal MyMeasureName As String) As String
            Get
                ' The result starts with an XML declaration, so it is a complete document, not a
                ' fragment to embed. The measure name goes into the UniqueName attribute XML-escaped.
                Return "<?xml version=""1.0"" encoding=""utf-8""?>" + "<Field xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xsi:type=""Measure"" UniqueName=""" + System.Security.SecurityElement.Escape(MyMeasureName) + """ />"

            End Get
        End Property
#End Region
    End Class

End Namespace
