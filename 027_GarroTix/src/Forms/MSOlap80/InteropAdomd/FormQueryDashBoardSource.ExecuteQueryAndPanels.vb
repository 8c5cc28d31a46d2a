' Refreshes a dashboard form's data panels and adds or removes single panels at run time. Each
' pass walks MainPanelGroup.SmartPanelGroups, a set of group viewers whose SmartPanels each host a
' CubePlayerDashboardDataSource as their first control, and reruns each such source against its
' cube, either with parameterised MDX or plainly. ExecuteQuery and UseAsFilter_DB_ExecuteQuery are
' the entry points: dashboard-level linked parameters take precedence, and the per-panel pass runs
' only when there are none or when they fail. The use-as-filter pass also treats the panel named
' by the caller separately and records its name in UseAsFilterGroup and UseAsFilterPanel.
' mvarCurrentPanelSource, set to the first source found, is the panel SetActivePanel styles.
#Region "Imports"

Imports System.text

Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization

Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Imports C1.C1Preview
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Printing

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Orion
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Utility.Linq
Imports GarroTix.Utility.TypeExtensions
Imports GarroTix.Utility.UIExtensions

Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Common
Imports GarroTix.Common.TreeMap

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants

Imports GarroTix.Orion.Core
Imports GarroTix.Utility.Win32Api

#End Region ' Imports

Namespace Forms.MSOlap80.InteropAdomd

Partial Public Class FormQueryDashBoardSource
    Inherits FormQueryMultiResultsSource

    '' FLAG FOR SELECTIONS

    Public Overrides Sub ExecuteQuery()
        ' Stays False unless linked parameters are found, and the Catch sets it back to False, so
        ' the check below is reached only with False.
        Dim HasParameters As Boolean = False
        Try
            ' The three empty branches make the method do nothing when there are no panel groups,
            ' so neither linked parameters nor panels are touched.
            If MainPanelGroup Is Nothing Then
                '' JUST DO NOTHING

            ElseIf MainPanelGroup.SmartPanelGroups Is Nothing Then
                '' JUST DO NOTHING

            ElseIf MainPanelGroup.SmartPanelGroups.Count <= 0 Then
                '' JUST DO NOTHING

            Else
                If mvarCulture IsNot Nothing Then
                    ' The resource culture is set before any status text or message is built from
                    ' CubePlayerLocalization, so those strings follow the form's culture; a
                    ' Nothing culture leaves the current setting as it is.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                End If

                Try
                    '' CHECK IF WE ARE TO EXECUTE LINKED
                    '' RULES

                    '' #####################
                    Dim Rules As String = Nothing
                    ' Each nesting level guards the next read, so a missing dashboard, a missing
                    ' parameter list or an empty one all lead to the per-panel pass; Rules is
                    ' handed over still set to Nothing.
                    If mvarQueryDashBoard IsNot Nothing Then
                        If mvarQueryDashBoard.LinkedParameters IsNot Nothing Then
                            If mvarQueryDashBoard.LinkedParameters.Count > 0 Then
                                HasParameters = True
                                ' When the dashboard has any linked parameters, they alone drive
                                ' the refresh and the per-panel pass below runs only when
                                ' ExecuteLinkedParameters throws; the exception is reported and
                                ' HotFix_ExecuteQuery is used instead.
                                ExecuteLinkedParameters(Rules)
                                '' DO NOTHING ELSE
                                Exit Sub
                            End If
                        End If
                    End If

                Catch ex As Exception
                    E(ex)
                    HasParameters = False
                End Try

                If HasParameters = False Then
                    HotFix_ExecuteQuery()
                End If

            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Same gate as ExecuteQuery, but the fallback is the use-as-filter pass. Pname and Gname are
    ''' compared with a panel's ItemName and its group's ItemName to pick the one panel treated
    ''' separately. MySender is forwarded, while the incoming e is replaced by Nothing.
    ''' </summary>
    Public Sub UseAsFilter_DB_ExecuteQuery(ByVal MySender As Object, _
                                            ByVal e As System.EventArgs, _
                                            ByVal Pname As String, _
                                            ByVal Gname As String)
        Dim HasParameters As Boolean = False
        Try
            If MainPanelGroup Is Nothing Then
                '' JUST DO NOTHING

            ElseIf MainPanelGroup.SmartPanelGroups Is Nothing Then
                '' JUST DO NOTHING

            ElseIf MainPanelGroup.SmartPanelGroups.Count <= 0 Then
                '' JUST DO NOTHING

            Else
                If mvarCulture IsNot Nothing Then
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                End If

                Try
                    '' CHECK IF WE ARE TO EXECUTE LINKED
                    '' RULES

                    '' #####################
                    Dim Rules As String = Nothing
                    If mvarQueryDashBoard IsNot Nothing Then
                        If mvarQueryDashBoard.LinkedParameters IsNot Nothing Then
                            If mvarQueryDashBoard.LinkedParameters.Count > 0 Then
                                HasParameters = True
                                ' Linked parameters take over completely; as in ExecuteQuery,
                                ' a failure here is reported and the use-as-filter pass runs.
                                ExecuteLinkedParameters(Rules)
                                '' DO NOTHING ELSE
                                Exit Sub
                            End If
                        End If
                    End If

                Catch ex As Exception
                    Orion.Utility.E(ex)
                    HasParameters = False
                End Try

                If HasParameters = False Then

                    '' STANDARD
                    UseAsFilter_HotFix_ExecuteQuery(MySender, Nothing, Pname, Gname)

                End If

            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Styles the title bar of mvarCurrentPanelSource with the active title colours and a bottom
    ''' super-header, and does nothing while no current source is set. The walks call it for every
    ''' source they visit, but each call restyles the same current panel.
    ''' </summary>
    Protected Sub SetActivePanel()
        If mvarCurrentPanelSource IsNot Nothing Then
            mvarCurrentPanelSource.SHTitle.BackColor2 = Me.ActiveTitleStartColor1
            mvarCurrentPanelSource.SHTitle.BackColor1 = Me.ActiveTitleStartColor2
            mvarCurrentPanelSource.SHTitle.ForeColor = Me.ActiveTitleForeColor
            mvarCurrentPanelSource.SHTitle.SuperHeaderType = SuperHeaderTypeEnum.BOTTOM
        End If
    End Sub

    ''' <summary>
    ''' Reruns the dashboard panels group by group, then panel by panel within a group. A single
    ''' outer Try surrounds the whole walk, so an exception from one panel's connection or execution
    ''' goes to E and leaves the remaining panels unrefreshed. Only a failure while building
    ''' parameterised MDX skips just that panel.
    ''' </summary>
    Public Sub HotFix_ExecuteQuery()

        Dim MyCollection As System.Collections.IEnumerator
        Dim MyPanel As SmartPanelViewer

        '' VHECK FOR EXECUTING RULES

        Try

            Dim CubePlayerDashboardDataSource As CubePlayerDashboardDataSource

            '' GO THROUGH AND REFRESH
            '' SHOULD FIND SOME OTHER WAY
            '' TO DO THIS
            If MainPanelGroup Is Nothing Then
                '' LEAVE
                Return
            Else

                ' The early returns repeat the entry points' checks, so this public method can
                ' also be called directly with no panel groups.
                If MainPanelGroup.SmartPanelGroups Is Nothing Then
                    Return
                End If

                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then
                    Return
                End If

                If Me.mvarCulture IsNot Nothing Then
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                End If

                Try
                    ' Each element is assigned to SmartPanelViewer without a check; one of another
                    ' type throws and ends the whole walk in the outer Catch.
                    MyCollection = MainPanelGroup.SmartPanelGroups.GetEnumerator
                    '' RESET
                    While MyCollection.MoveNext
                        MyPanel = MyCollection.Current
                        '' GO THROUGH THE PANELS
                        If MyPanel.SmartPanels.Count > 0 Then
                            '' NEED TO ITERATE PANELS
                            Dim MySubCollection As System.Collections.IEnumerator = MyPanel.SmartPanels.GetEnumerator()
                            '' THERE IS ONLY ONE PANEL AND IT HAS 1 SteAllMember
                            Dim QdPanel As SmartPanel
                            While MySubCollection.MoveNext
                                QdPanel = MySubCollection.Current
                                If QdPanel.Controls.Count > 0 Then
                                    ' Only the first child control is examined, and the type test
                                    ' is exact, so a panel whose first control is a subclass of
                                    ' CubePlayerDashboardDataSource, or some other control, is
                                    ' skipped.
                                    If QdPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                        CubePlayerDashboardDataSource = (QdPanel.Controls(0))
                                        '' SET FIRST AS CURRENT
                                        If mvarCurrentPanelSource Is Nothing Then
                                            ' The first qualifying source found becomes current
                                            ' and stays so in later passes, because this is set
                                            ' only while the field is Nothing.
                                            mvarCurrentPanelSource = CubePlayerDashboardDataSource
                                        End If

                                        '' SET UP FIRST ALWAYS OBSOLETE IN BLUE
                                        Me.SetActivePanel()

                                        If CubePlayerDashboardDataSource IsNot Nothing Then
                                            If CubePlayerDashboardDataSource.QueryDashBoardPanel IsNot Nothing Then
                                                ' A panel missing any one of server, database or
                                                ' cube name is skipped silently, with no message.
                                                If CubePlayerDashboardDataSource.QueryDashBoardPanel.ServerName <> "" AndAlso CubePlayerDashboardDataSource.QueryDashBoardPanel.DatabaseName <> "" AndAlso CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName <> "" Then
                                                    ' The status line names the cube only while the Cube
                                                    ' property is read, and it is cleared before the
                                                    ' result is checked.
                                                    Me.OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE & CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName & "'")
                                                    Dim MyCube As Cube = CubePlayerDashboardDataSource.QueryDashBoardPanel.Cube
                                                    Me.OnStatusChanged("")
                                                    If MyCube Is Nothing Then
                                                        ' A Nothing cube is treated as a failed connection:
                                                        ' the user is told, and the walk moves on to the
                                                        ' next panel.
                                                        MessageBox.Show(String.Format("Could not connect to the cube '{0}' at server '{1}' in database {2}.", CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName, CubePlayerDashboardDataSource.QueryDashBoardPanel.ServerName, CubePlayerDashboardDataSource.QueryDashBoardPanel.DatabaseName), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                    Else
                                                        '' INITIALISE
                                                        Dim HasParameters As Boolean = False
                                                        Dim ParameterisedMdxCommand As String = String.Empty

                                                        Try
                                                            ' A panel counts as parameterised only when its
                                                            ' QueryParameters list is non-empty;
                                                            ' GetQueryParameterisedMdx then builds the MDX from
                                                            ' that panel.
                                                            If CubePlayerDashboardDataSource.QueryDashBoardPanel.QueryParameters IsNot Nothing Then
                                                                If CubePlayerDashboardDataSource.QueryDashBoardPanel.QueryParameters.Count > 0 Then
                                                                    '' CONST-RUCT THE CLAUSE
                                                                    HasParameters = True
                                                                    ParameterisedMdxCommand = GetQueryParameterisedMdx(CubePlayerDashboardDataSource.QueryDashBoardPanel)
                                                                End If
                                                            End If
                                                        Catch ex As Exception
                                                            E(ex)
                                                            ' Continue While applies to the innermost While, so
                                                            ' a failure while building the MDX skips only this
                                                            ' panel, and the walk resumes with the next panel of
                                                            ' the same group.
                                                            Continue While
                                                        End Try

                                                        If HasParameters = True Then
                                                            ' An empty result leaves the panel's previously
                                                            ' stored ParemeterisedMdxCommand in place, and
                                                            ' ExecuteWithParameters still runs with that stored
                                                            ' value.
                                                            If Not ParameterisedMdxCommand.Equals(String.Empty) Then
                                                                CubePlayerDashboardDataSource.QueryDashBoardPanel.ParemeterisedMdxCommand = ParameterisedMdxCommand
                                                            End If
                                                            '' MUST EXECUTE WITH PARAMETERS
                                                            CubePlayerDashboardDataSource.ExecuteWithParameters()
                                                        Else
                                                            ' Panels without parameters run their plain query;
                                                            ' the False and Nothing arguments are passed as they
                                                            ' stand.
                                                            CubePlayerDashboardDataSource.ExecuteQuery(False, Nothing)
                                                        End If

                                                    End If

                                                End If

                                            End If

                                        End If

                                    End If

                                End If

                            End While
                        End If
                    End While
                Finally

                End Try

            End If

        Catch ex As Exception
            E(ex)
        End Try

    End Sub

    Public Overridable Sub SyncDAModeButton(ByVal IsDAMode As Boolean)
        Dim rr As String = ""
    End Sub

    '' #####################################################################
    '' #####################################################################
    '' #####################################################################


    '' USE AS FILTER
    Private Sub UseAsFilter_HotFix_ExecuteQuery(ByVal MySender As Object, _
                                            ByVal e As System.EventArgs, _
                                            ByVal Pname As String, _
                                            ByVal Gname As String _
                                            )
        ' Same walk as HotFix_ExecuteQuery, with one panel treated apart. Each panel's Tag is read
        ' as its QueryDashBoardPanel, as AddQueryLayoutPanel1 sets it, and its ItemName and its
        ' group's ItemName are compared with Pname and Gname. The matching panel only has its
        ' clauses reset. Every other panel is reconnected and rerun, either through
        ' ExecuteWithParameters or through a use-as-filter call that carries that panel's own
        ' names.
        Dim MyCollection As System.Collections.IEnumerator
        Dim MyPanel As SmartPanelViewer

        '' VHECK FOR EXECUTING RULES

        Try
            '' CHECK FOR THE APPROPRIATE PANEL AND GROUP NAMES
            '' GO THROUGH AND REFRESH
            '' SHOULD FIND SOME OTHER WAY
            '' TO DO THIS
            Dim rname As String = ""
            ' rname and GroupName hold the names of the panel currently being visited, not the
            ' caller's.
            Dim GroupName As String = ""
            If MainPanelGroup Is Nothing Then
                '' LEAVE
                Return
            Else
                If MainPanelGroup.SmartPanelGroups Is Nothing Then
                    Return
                End If

                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then
                    Return
                End If

                If Me.mvarCulture IsNot Nothing Then
                    My.Resources.CubePlayerLocalization.Culture = Me.mvarCulture
                End If

                Dim CubePlayerDashboardDataSource As CubePlayerDashboardDataSource
                Dim QueryDashBoardPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel

                '' CHECK

                Try
                    MyCollection = MainPanelGroup.SmartPanelGroups.GetEnumerator

                    '' RESET
                    While MyCollection.MoveNext
                        MyPanel = MyCollection.Current
                        '' GO THROUGH THE PANELS
                        If MyPanel.SmartPanels.Count > 0 Then
                            '' NEED TO ITERATE PANELS
                            Dim MySubCollection As System.Collections.IEnumerator = MyPanel.SmartPanels.GetEnumerator()
                            '' THERE IS ONLY ONE PANEL AND IT HAS 1 SteAllMember
                            Dim QdPanel As SmartPanel
                            While MySubCollection.MoveNext
                                QdPanel = MySubCollection.Current
                                If QdPanel.Controls.Count > 0 Then
                                    If QdPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                                        CubePlayerDashboardDataSource = CType(QdPanel.Controls(0), CubePlayerDashboardDataSource)
                                        ' A Tag that is not a QueryDashBoardPanel, or one without
                                        ' a group, throws here and, through the outer Catch, ends
                                        ' the whole pass.
                                        QueryDashBoardPanel = QdPanel.Tag
                                        GroupName = QueryDashBoardPanel.QueryDashBoardGroup.ItemName
                                        rname = QueryDashBoardPanel.ItemName
                                        ' Both names must match. For example, Pname "Sales" with
                                        ' Gname "Q1" selects only the Sales panel in group Q1; a
                                        ' Sales panel in another group is rerun like the rest.
                                        If rname = Pname AndAlso GroupName = Gname Then
                                            Dim db2 As CubePlayerDashboardDataSource = CType(QdPanel.Controls(0), CubePlayerDashboardDataSource)
                                            ' The table's WITH and WHERE clauses are restored from
                                            ' the strings the panel keeps as originals, replacing
                                            ' whatever clauses the table held.
                                            db2.QueryTableResult.WithClause = db2.QueryDashBoardPanel.MDXWithStringOriginal
                                            db2.QueryTableResult.WhereClause = db2.QueryDashBoardPanel.MDXWhereStringOriginal
                                            ' The filter call on the matching panel is made only
                                            ' when a name has been recorded and it differs from
                                            ' this panel's name. On a first call from "Sales",
                                            ' both fields are empty, so nothing is called and both
                                            ' become "Sales". A second call from "Sales" finds
                                            ' them equal and skips the call. A call from "Cost"
                                            ' finds "Sales", calls UseAsFilter_OnAddFilter and
                                            ' stores "Cost".
                                            If String.IsNullOrEmpty(UseAsFilterGroup) = False OrElse String.IsNullOrEmpty(UseAsFilterPanel) = False Then
                                                If UseAsFilterGroup <> rname OrElse UseAsFilterPanel <> rname Then
                                                    db2.CubePlayerResultsTableSource.UseAsFilter_OnAddFilter(Nothing, Nothing, rname, GroupName)
                                                End If
                                            End If
                                            UseAsFilterGroup = rname
                                            UseAsFilterPanel = rname
                                        Else
                                            '' SET FIRST AS CURRENT
                                            If mvarCurrentPanelSource Is Nothing Then
                                                mvarCurrentPanelSource = CubePlayerDashboardDataSource
                                            End If

                                            '' SET UP FIRST ALWAYS OBSOLETE IN BLUE
                                            Me.SetActivePanel()

                                            If CubePlayerDashboardDataSource IsNot Nothing Then
                                                If CubePlayerDashboardDataSource.QueryDashBoardPanel IsNot Nothing Then
                                                    If CubePlayerDashboardDataSource.QueryDashBoardPanel.ServerName <> "" AndAlso CubePlayerDashboardDataSource.QueryDashBoardPanel.DatabaseName <> "" AndAlso CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName <> "" Then
                                                        Me.OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE & CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName & "'")
                                                        Dim MyCube As Cube = CubePlayerDashboardDataSource.QueryDashBoardPanel.Cube
                                                        Me.OnStatusChanged("")
                                                        If MyCube Is Nothing Then
                                                            MessageBox.Show(String.Format("Could not connect to the cube '{0}' at server '{1}' in database {2}.", CubePlayerDashboardDataSource.QueryDashBoardPanel.CubeName, CubePlayerDashboardDataSource.QueryDashBoardPanel.ServerName, CubePlayerDashboardDataSource.QueryDashBoardPanel.DatabaseName), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                        Else
                                                            '' INITIALISE
                                                            Dim HasParameters As Boolean = False
                                                            Dim ParameterisedMdxCommand As String = String.Empty

                                                            Try
                                                                If CubePlayerDashboardDataSource.QueryDashBoardPanel.QueryParameters IsNot Nothing Then
                                                                    If CubePlayerDashboardDataSource.QueryDashBoardPanel.QueryParameters.Count > 0 Then
                                                                        '' CONST-RUCT THE CLAUSE
                                                                        HasParameters = True
                                                                        ParameterisedMdxCommand = GetQueryParameterisedMdx(CubePlayerDashboardDataSource.QueryDashBoardPanel)
                                                                    End If
                                                                End If
                                                            Catch ex As Exception
                                                                Orion.Utility.E(ex)
                                                                ' As in HotFix_ExecuteQuery, this continues the
                                                                ' inner panel loop, so only this panel is skipped.
                                                                Continue While
                                                            End Try

                                                            If HasParameters = True Then
                                                                If Not ParameterisedMdxCommand.Equals(String.Empty) Then
                                                                    CubePlayerDashboardDataSource.QueryDashBoardPanel.ParemeterisedMdxCommand = ParameterisedMdxCommand
                                                                End If
                                                                '' MUST EXECUTE WITH PARAMETERS
                                                                CubePlayerDashboardDataSource.ExecuteWithParameters()
                                                            Else
                                                                ' Parameterless panels are refreshed through their
                                                                ' results table's use-as-filter handler. It forwards
                                                                ' the caller's MySender together with this panel's
                                                                ' own name and group, not Pname and Gname.
                                                                CubePlayerDashboardDataSource.CubePlayerResultsTableSource.UseAsFilter_OnAddFilter(MySender, Nothing, rname, GroupName)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End While
                        End If
                    End While
                Finally

                End Try

            End If
        Catch ex As Exception
            Orion.Utility.E(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Adds one new panel for MyQueryDocumentPanel to the existing viewer of its group. The Refresh
    ''' and DoEvents pair repaints the form and processes pending messages before any work starts.
    ''' The panel model must carry both a group and a dashboard, and its group must already have a
    ''' viewer; if not, the method leaves without a message.
    ''' </summary>
    Public Overridable Sub AddQueryLayoutPanel1(ByRef MyQueryDocumentPanel As QueryDashBoardPanel)
        Try
            Refresh()
            Application.DoEvents()
            '' validations
            If MyQueryDocumentPanel Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoardGroup Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoard Is Nothing Then Exit Sub
            '' MAKE SURE STEPALL HAS BEEN INITIALISED
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub
            '' find the group first
            Dim HasGroup As Boolean = False
            Dim MySmartPanelViewer As SmartPanelViewer = Nothing
            ' A viewer qualifies only when its Tag is exactly a QueryDashBoardGroup, tested by the
            ' full type name, and groups are matched by ObjectID, not by name.
            Dim MyCollection As System.Collections.IEnumerator = MainPanelGroup.SmartPanelGroups.GetEnumerator
            While MyCollection.MoveNext
                MySmartPanelViewer = MyCollection.Current
                '' go through all smart panels
                If Not CType(MySmartPanelViewer, Control).Tag Is Nothing Then
                    '' does the tag refer to a smart panel
                    If CType(MySmartPanelViewer, Control).Tag.GetType.FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup" Then
                        '' move on
                        Dim MyGroup As QueryDashBoardGroup = CType(MySmartPanelViewer, Control).Tag
                        ' Exit While leaves MySmartPanelViewer on the matching viewer. When
                        ' nothing matches, it still holds the last viewer visited, which is why
                        ' HasGroup is checked before it is used.
                        If MyGroup.ObjectID.Equals(MyQueryDocumentPanel.QueryDashBoardGroup.ObjectID) Then
                            HasGroup = True
                            Exit While
                        End If
                    End If
                End If
            End While
            '' ok we dont have the group at all
            If HasGroup = False Then Exit Sub
            '' ok
            If MySmartPanelViewer Is Nothing Then Exit Sub
            '' we need to go through the panels
            '' go through all smart groups
            Dim MyPanel As SmartPanel = New SmartPanel
            MyPanel.SmartPanelViewer = MySmartPanelViewer
            With MyPanel
                .Name = MyQueryDocumentPanel.ItemName
                ' The Tag holds the panel model; UseAsFilter_HotFix_ExecuteQuery later reads it
                ' back to get the panel and group names.
                .Tag = MyQueryDocumentPanel
                ' These two drag handlers are the ones RemoveQueryLayoutPanel1 detaches again.
                AddHandler MyPanel.DragDrop, AddressOf OnSmartDragDrop
                AddHandler MyPanel.DragOver, AddressOf OnSmartDragOver
                .AllowDrop = True
                ' The panel joins the viewer's list before AddPanelSource fills it, and the
                ' success box appears only after both have returned.
                MySmartPanelViewer.SmartPanels.Add(MyPanel)
                ' ADD THE SCORECARDGROUPPANELSOURCE HERE
                Me.AddPanelSource(MyPanel)
                '' ok now add the definition panel
                MessageBox.Show("Panel added successfully", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End With
        Catch ex As ApplicationException
            ' Every failure ends the same way: the error is reported, then a repaint, with no
            ' rethrow. A failed add therefore never shows the success box.
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Catch ex As ArgumentNullException
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reverses AddQueryLayoutPanel1. It finds the group viewer by ObjectID, then the panel whose
    ''' first control is a dashboard source for the same QueryDashBoardPanel ObjectID, then detaches
    ''' its handlers, disposes the source and the panel, and confirms to the user. Any failed guard
    ''' leaves quietly. Afterwards the source in FirstSmartPanel, when there is one, is passed to
    ''' OnQueryDocumentDataSource as a RESULT_VIEW change.
    ''' </summary>
    Public Overridable Sub RemoveQueryLayoutPanel1(ByRef MyQueryDocumentPanel As QueryDashBoardPanel)
        Try
            Refresh()
            Application.DoEvents()
            '' validations
            If MyQueryDocumentPanel Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoardGroup Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoard Is Nothing Then Exit Sub
            '' MAKE SURE STEPALL HAS BEEN INITIALISED
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub
            '' find the group first
            Dim HasGroup As Boolean = False
            Dim MySmartPanelViewer As SmartPanelViewer = Nothing
            Dim MyCollection As System.Collections.IEnumerator = MainPanelGroup.SmartPanelGroups.GetEnumerator
            While MyCollection.MoveNext
                ' Unlike the add path, the exact-type test here compares types with GetType rather
                ' than the full name string; both exclude subclasses.
                MySmartPanelViewer = CType(MyCollection.Current, SmartPanelViewer)
                '' go through all smart panels
                If Not CType(MySmartPanelViewer, Control).Tag Is Nothing Then
                    '' does the tag refer to a smart panel
                    If CType(MySmartPanelViewer, Control).Tag.GetType Is GetType(QueryDashBoardGroup) Then
                        '' move on
                        Dim MyGroup As QueryDashBoardGroup = CType(MySmartPanelViewer, Control).Tag
                        If MyGroup.ObjectID.Equals(MyQueryDocumentPanel.QueryDashBoardGroup.ObjectID) Then
                            HasGroup = True
                            Exit While
                        End If
                    End If
                End If
            End While
            '' ok we dont have the group at all
            If HasGroup = False Then Exit Sub
            If MySmartPanelViewer Is Nothing Then Exit Sub
            If MySmartPanelViewer.SmartPanels Is Nothing Then Exit Sub
            '' if nothing left
            If MySmartPanelViewer.SmartPanels.Count <= 0 Then Exit Sub
            '' we need to go through the panels
            '' go through all smart groups
            Dim HasPanel As Boolean = False
            Dim MySmartPanel As SmartPanel = Nothing
            Dim DashBoardPanelSource As CubePlayerDashboardDataSource = Nothing
            MyCollection = MySmartPanelViewer.SmartPanels.GetEnumerator
            While MyCollection.MoveNext
                MySmartPanel = MyCollection.Current
                '' check ths panel
                '' what kind of control do we have
                If CType(MySmartPanel, Control).Controls.Count > 0 Then
                    '' we nly ccurry 0
                    If CType(MySmartPanel, Control).Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                        '' ok to cast
                        DashBoardPanelSource = CType(MySmartPanel, Control).Controls(0)
                        '' check
                        If DashBoardPanelSource.QueryDashBoardPanel.ObjectID.Equals(MyQueryDocumentPanel.ObjectID) Then
                            ' The panel is matched by the ObjectID of its source's
                            ' QueryDashBoardPanel, not by the SmartPanel's name or Tag.
                            HasPanel = True
                            Exit While
                        End If
                    End If
                End If
            End While
            ' As in the group search, MySmartPanel and DashBoardPanelSource still hold the last
            ' values visited when nothing matched, so HasPanel decides.
            If HasPanel = False Then Exit Sub
            If MySmartPanel Is Nothing Then Exit Sub
            ' Removing the PropertyChanged handler first keeps the disposed source from calling
            ' back into the form, and clearing the popup items leaves no title command pointing at
            ' it.
            If Not DashBoardPanelSource Is Nothing Then
                '' we assign our events
                '' remove the title handler
                '' this comand buttno handler
                RemoveHandler DashBoardPanelSource.PropertyChanged, AddressOf OnQueryDocumentDataSource
                '' EMPTY THE PANEL COMMANDS
                If Not DashBoardPanelSource.SHTitle Is Nothing Then
                    If Not DashBoardPanelSource.SHTitle.PopupMenu Is Nothing Then
                        If Not DashBoardPanelSource.SHTitle.PopupMenu.Items Is Nothing Then
                            If DashBoardPanelSource.SHTitle.PopupMenu.Items.Count > 0 Then
                                DashBoardPanelSource.SHTitle.PopupMenu.Items.Clear()
                            End If
                        End If
                    End If
                End If
                If Not CType(MySmartPanel, Control).Controls(0) Is Nothing Then
                    RemoveHandler CType(MySmartPanel, Control).DragDrop, AddressOf OnSmartDragDrop
                    RemoveHandler CType(MySmartPanel, Control).DragOver, AddressOf OnSmartDragOver
                    ' Clearing the panel's controls before Dispose detaches the source from the
                    ' panel, so the panel is empty when it is removed from the viewer and disposed
                    ' below.
                    CType(MySmartPanel, Control).Controls.Clear()
                    DashBoardPanelSource.Dispose()
                End If
            End If
            MySmartPanelViewer.SmartPanels.Remove(MySmartPanel)
            MySmartPanel.Dispose()
            MessageBox.Show("Panel removed successfully", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            '' start repopulating if we can
            If FirstSmartPanel Is Nothing Then
                Exit Sub
            End If
            ' TypeOf also accepts subclasses, unlike the exact-type tests above; the -1 and
            ' Nothing arguments are passed as they stand.
            If TypeOf CType(FirstSmartPanel, Control).Controls(0) Is CubePlayerDashboardDataSource Then
                DashBoardPanelSource = CType(FirstSmartPanel, Control).Controls(0)
                OnQueryDocumentDataSource(DashBoardPanelSource, _
                                          CubePlayerMultiResultsDataSource.PropertyEnum.RESULT_VIEW, _
                                          -1, _
                                          Nothing)
            End If
        Catch ex As ApplicationException
            ' These are the same three handlers as in AddQueryLayoutPanel1: whatever the exception
            ' type, it goes to E, a repaint follows, and nothing is rethrown.
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Catch ex As ArgumentNullException
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            E(ex)
            Me.Refresh()
            Application.DoEvents()
        Finally
        End Try
    End Sub

End Class

End Namespace
