' Adds, removes and runs the panels of a query dashboard on this form. Each dashboard group is
' shown as a SmartPanelViewer in MainPanelGroup.SmartPanelGroups, with its QueryDashBoardGroup
' stored in the viewer's Tag. Each smart panel inside a viewer carries a
' CubePlayerDashboardDataSource control. Groups and panels are found by comparing ItemName values
' without regard to case. After a group or panel is added or removed, a remaining source is
' activated by calling OnQueryDocumentDataSource with PropertyEnum.Activated. The two execute
' methods walk every viewer and panel, read each panel's Cube while a status message is shown, and
' call ExecuteWithParameters on the matching sources.
Imports System.Windows.Forms
Imports GarroTix.Common
Imports System.Drawing.Design
Imports GarroTix.CP3.Expressions.ExpressionNodes
Imports GarroTix.CP3.Expressions
Imports GarroTix.Common.Xml
Imports GarroTix.CommonErrorInfo
Imports C1.C1Preview
Imports System.Xml.XPath
Imports GarroTix.CommonDefinitions
Imports GarroTix.DockingManager
Imports GarroTix.Controls
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Queries

Namespace Forms.MSOlap80.InteropAdomd

Partial Public Class FormQueryDashBoardSource
    Inherits FormQueryMultiResultsSource

#Region " Member Vars "
#End Region

    ''' <summary>
    ''' Works in two searches. First it finds the viewer whose tagged group has the same name as the
    ''' panel's group, so "Sales" matches "SALES". Then, inside that viewer, it finds the smart
    ''' panel that holds the data source control for this panel. It then detaches, disposes and
    ''' removes that control and panel, and activates another source unless MyFireMesssage is False.
    ''' Every exception is swallowed, so the caller cannot tell whether a removal happened.
    ''' </summary>
    Public Overridable Sub RemoveQueryLayoutPanel(ByRef MyQueryDocumentPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, Optional ByVal MyFireMesssage As Boolean = True)
        Dim blnFound As Boolean
        Dim objGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup
        Dim objSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
        Dim objViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Dim objPanel As GarroTix.Controls.SmartPanel.SmartPanel
        Dim objControl As Control
        Try
            If MyQueryDocumentPanel Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoardGroup Is Nothing Then Exit Sub
            If MyQueryDocumentPanel.QueryDashBoard Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            blnFound = False
            objViewer = Nothing
            ' objViewer is declared outside the loop, so after Exit For it still holds the
            ' matching viewer. If no viewer matches, it holds the last viewer tried, which is why
            ' blnFound is checked afterwards and not just objViewer.
            For Each objViewer In MainPanelGroup.SmartPanelGroups
                If Not objViewer.Tag Is Nothing Then
                    ' The comparison uses GetType Is, an exact type match, so a Tag whose type
                    ' derives from QueryDashBoardGroup is passed over.
                    If objViewer.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup) Then
                        objGroup = CType(objViewer.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup)
                        If objGroup.ItemName.ToUpper.Equals(MyQueryDocumentPanel.QueryDashBoardGroup.ItemName.ToUpper) Then
                            blnFound = True
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not blnFound Then Exit Sub
            If objViewer Is Nothing Then Exit Sub
            If objViewer.SmartPanels Is Nothing Then Exit Sub
            If objViewer.SmartPanels.Count <= 0 Then Exit Sub

            blnFound = False
            objPanel = Nothing
            objControl = Nothing
            objSource = Nothing
            ' Exit For in the inner loop leaves only the loop over controls, so the blnFound test
            ' at the end of the outer loop is needed to stop the outer loop too. On success,
            ' objPanel, objControl and objSource all refer to the found items.
            For Each objPanel In objViewer.SmartPanels
                If objPanel.Controls.Count > 0 Then
                    For Each objControl In objPanel.Controls
                        If objControl.GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                            objSource = CType(objControl, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                            If Not objSource.QueryDashBoardPanel Is Nothing Then
                                ' Both the panel name and its group name must match, so a panel
                                ' with the same ItemName in a different group is not selected.
                                If objSource.QueryDashBoardPanel.ItemName.ToUpper.Equals(MyQueryDocumentPanel.ItemName.ToUpper) AndAlso objSource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName.ToUpper.Equals(MyQueryDocumentPanel.QueryDashBoardGroup.ItemName.ToUpper) Then
                                    blnFound = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
                If blnFound Then Exit For
            Next

            If Not blnFound Then Exit Sub
            If objControl Is Nothing Then Exit Sub
            If objPanel Is Nothing Then Exit Sub
            If objSource Is Nothing Then Exit Sub

            ' The copy menu's Tag is cleared on every removal, before the source control is
            ' disposed.
            If Not mvarMenuCopy.Tag Is Nothing Then mvarMenuCopy.Tag = Nothing

            ' The handlers are detached before disposal, so the disposed source and panel no
            ' longer raise events into this form.
            RemoveHandler objSource.PropertyChanged, AddressOf OnQueryDocumentDataSource
            RemoveHandler objPanel.DragDrop, AddressOf OnSmartDragDrop
            RemoveHandler objPanel.DragOver, AddressOf OnSmartDragOver

            ' The control is taken out of the panel's Controls through ResizeBar.ControlHelper
            ' before the source is disposed and the panel is removed from the viewer.
            CubesPlayer.ResizeBar.ControlHelper.Remove(objPanel.Controls, objControl)

            If Not objSource Is Nothing Then
                objSource.Dispose()
                objSource = Nothing
            End If

            ' The panel is removed from the viewer's collection first and disposed afterwards. As
            ' a result, SmartPanels.Count below already excludes it.
            objViewer.SmartPanels.Remove(objPanel)

            If Not objPanel Is Nothing Then
                objPanel.Dispose()
                objPanel = Nothing
            End If

            ' After a removal, unless MyFireMesssage is False, the first remaining panel of the same
            ' group becomes active. If the group is now empty, the form's first panel does instead.
            If Not MyFireMesssage Then Exit Sub
            If objViewer.SmartPanels.Count > 0 Then
                If objViewer.SmartPanels(0) Is Nothing Then Exit Sub
                ' Only the first control of the first remaining panel is examined. If that control
                ' is not a CubePlayerDashboardDataSource, nothing is activated.
                If objViewer.SmartPanels(0).Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                    objSource = CType(objViewer.SmartPanels(0).Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                    Me.OnQueryDocumentDataSource(CObj(objSource), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                End If
            Else
                If FirstSmartPanel Is Nothing Then Exit Sub
                ' TypeOf also accepts types derived from CubePlayerDashboardDataSource, unlike the
                ' exact GetType comparisons used elsewhere in this class.
                If TypeOf FirstSmartPanel.Controls(0) Is GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource Then
                    objSource = CType(FirstSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                    Me.OnQueryDocumentDataSource(CObj(objSource), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                End If
            End If
        Catch ex As ApplicationException
            ' Each exception type is handled the same way: the form is repainted, pending window
            ' messages are processed, and the error is not passed on.
            Me.Refresh()
            Application.DoEvents()
        Catch ex As ArgumentNullException
            Me.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            Me.Refresh()
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' A viewer is built only for a group that has at least one panel. The guard checks sit outside
    ''' the Try, so an exception raised by them reaches the caller.
    ''' </summary>
    Public Overridable Sub AddQueryLayoutGroup(ByRef MyQueryDocumentGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup)
        Dim objViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Dim objPanel As GarroTix.Controls.SmartPanel.SmartPanel
        Dim objSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource

        If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
        If MyQueryDocumentGroup Is Nothing Then Exit Sub
        If MyQueryDocumentGroup.QueryDashBoardPanels Is Nothing Then Exit Sub
        If MyQueryDocumentGroup.QueryDashBoardPanels.Count <= 0 Then Exit Sub

        Try
            objViewer = New GarroTix.Controls.SmartPanel.SmartPanelViewer
            objViewer.Name = MyQueryDocumentGroup.ItemName
            objViewer.SplitterBackColor = SystemColors.InactiveCaptionText

            ' The direction comes from the form's mvarQueryDashBoard and not from the group. A
            ' Direction other than Horizontal or Vertical leaves the viewer's default
            ' PanelDirection.
            Select Case mvarQueryDashBoard.Direction
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
                    objViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                    objViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
            End Select

            MainPanelGroup.SmartPanelGroups.Add(objViewer)
            ' This Tag is the value that RemoveQueryLayoutPanel and RemoveQueryLayoutGroup search
            ' for. Without it, the group could not be found again for removal.
            objViewer.Tag = MyQueryDocumentGroup

            AddPanels(objViewer)

            ' After AddPanels, the first panel's source becomes the active one, provided its first
            ' control is a dashboard data source.
            If objViewer.SmartPanels.Count > 0 Then
                objPanel = objViewer.SmartPanels(0)
                If Not objPanel Is Nothing Then
                    If objPanel.Controls.Count > 0 Then
                        If objPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                            objSource = CType(objPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                            Me.OnQueryDocumentDataSource(CObj(objSource), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
                        End If
                    End If
                End If
            End If
        Catch ex As ApplicationException
            Me.Refresh()
            Application.DoEvents()
        Catch ex As ArgumentNullException
            Me.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            Me.Refresh()
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the viewer for the group by case-insensitive name. It removes each of the viewer's
    ''' panels through RemoveQueryLayoutPanel, then removes and disposes the viewer. Finally it
    ''' activates the source in the form's FirstSmartPanel, doing this once rather than after every
    ''' panel.
    ''' </summary>
    Public Overridable Sub RemoveQueryLayoutGroup(ByRef MyQueryDocumentGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup)
        Dim intIndex As Integer
        Dim blnFound As Boolean
        Dim objGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup
        Dim objSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
        Dim objViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Try
            If MyQueryDocumentGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            blnFound = False
            objViewer = Nothing
            For Each objViewer In MainPanelGroup.SmartPanelGroups
                If Not objViewer.Tag Is Nothing Then
                    If objViewer.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup) Then
                        objGroup = CType(objViewer.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup)
                        If objGroup.ItemName.ToUpper.Equals(MyQueryDocumentGroup.ItemName.ToUpper) Then
                            blnFound = True
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not blnFound Then Exit Sub
            If objViewer Is Nothing Then Exit Sub

            If Not mvarMenuCopy.Tag Is Nothing Then mvarMenuCopy.Tag = Nothing

            If objViewer.SmartPanels.Count > 0 Then
                ' The loop always reads SmartPanels(0), because each successful removal shifts the
                ' next panel down to index 0. intIndex only limits the number of passes. For
                ' example, with 3 panels the count goes 3, 2, 1, 0, and the check below leaves the
                ' loop after the third removal. A panel whose Tag is not a QueryDashBoardPanel
                ' stays at index 0 and is re-examined until the passes run out.
                For intIndex = 0 To objViewer.SmartPanels.Count - 1
                    If Not objViewer.SmartPanels(0) Is Nothing Then
                        If Not objViewer.SmartPanels(0).Tag Is Nothing Then
                            If objViewer.SmartPanels(0).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) Then
                                ' False suppresses activation after each individual removal,
                                ' because the whole group is going away. The panel is then located
                                ' again through its source control's names, not through this Tag
                                ' object.
                                Me.RemoveQueryLayoutPanel(CType(objViewer.SmartPanels(0).Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel), False)
                            End If
                        End If
                    Else
                        Exit For
                    End If
                    If objViewer.SmartPanels.Count = 0 Then Exit For
                Next
            End If

            ' The viewer is removed from MainPanelGroup only after its panels have been removed,
            ' and then it is disposed.
            MainPanelGroup.SmartPanelGroups.Remove(objViewer)

            If Not objViewer Is Nothing Then
                objViewer.Dispose()
                objViewer = Nothing
            End If

            If FirstSmartPanel Is Nothing Then Exit Sub
            If FirstSmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                objSource = CType(FirstSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                Me.OnQueryDocumentDataSource(CObj(objSource), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource.PropertyEnum.Activated, -1, Nothing)
            End If
        Catch ex As ApplicationException
            Application.DoEvents()
            Me.Refresh()
        Catch ex As ArgumentNullException
            Application.DoEvents()
            Me.Refresh()
        Catch ex As NullReferenceException
            Application.DoEvents()
            Me.Refresh()
        Catch ex As Exception
            Application.DoEvents()
            Me.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Runs only the first source whose panel has the same server, database and cube names as
    ''' MyQueryDashBoardPanel, and also the same dashboard, group and panel names, all compared
    ''' without regard to case. This method has no Try, so errors from reading Cube or from
    ''' executing reach the caller.
    ''' </summary>
    Public Overridable Sub ExecuteWithParameters(ByVal MyQueryDashBoardPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
        Dim objCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Dim objPanel As GarroTix.Controls.SmartPanel.SmartPanel
        Dim objViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Dim objSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource

        If MainPanelGroup Is Nothing Then Exit Sub
        If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
        If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

        For Each objViewer In MainPanelGroup.SmartPanelGroups
            If objViewer.SmartPanels.Count > 0 Then
                For Each objPanel In objViewer.SmartPanels
                    If objPanel.Controls.Count > 0 Then
                        If objPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                            objSource = CType(objPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                            If Not objSource Is Nothing Then
                                If Not objSource.QueryDashBoardPanel Is Nothing Then
                                    ' A panel with an empty server, database or cube name is
                                    ' skipped, so it can never be the match even if the argument's
                                    ' names are empty too.
                                    If Not (objSource.QueryDashBoardPanel.ServerName = "" OrElse objSource.QueryDashBoardPanel.DatabaseName = "" OrElse objSource.QueryDashBoardPanel.CubeName = "") Then
                                        If objSource.QueryDashBoardPanel.ServerName.ToUpper.Equals(MyQueryDashBoardPanel.ServerName.ToUpper) AndAlso objSource.QueryDashBoardPanel.DatabaseName.ToUpper.Equals(MyQueryDashBoardPanel.DatabaseName.ToUpper) AndAlso objSource.QueryDashBoardPanel.CubeName.ToUpper.Equals(MyQueryDashBoardPanel.CubeName.ToUpper) Then
                                            If objSource.QueryDashBoardPanel.QueryDashBoard.ItemName.ToUpper.Equals(MyQueryDashBoardPanel.QueryDashBoard.ItemName.ToUpper) AndAlso objSource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName.ToUpper.Equals(MyQueryDashBoardPanel.QueryDashBoardGroup.ItemName.ToUpper) AndAlso objSource.QueryDashBoardPanel.ItemName.ToUpper.Equals(MyQueryDashBoardPanel.ItemName.ToUpper) Then
                                                ' The status text is set before Cube is read and
                                                ' cleared right after. It is therefore visible only
                                                ' while that property is being evaluated.
                                                OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE & objSource.QueryDashBoardPanel.CubeName & "'")
                                                objCube = objSource.QueryDashBoardPanel.Cube
                                                OnStatusChanged("")
                                                ' A Nothing cube is reported in a message box, and
                                                ' the query is not run.
                                                If objCube Is Nothing Then
                                                    MessageBox.Show("Could not connect to the cube '" & objSource.QueryDashBoardPanel.CubeName & "'", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                Else
                                                    objSource.ExecuteWithParameters()
                                                End If
                                                ' The search stops at the first full match, whether
                                                ' or not the cube connection succeeded.
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike ExecuteWithParameters, runs every dashboard source that has a server, database and
    ''' cube name, across all viewers. A failed connection shows a message for that cube, and the
    ''' loop then continues with the remaining panels.
    ''' </summary>
    Protected Overridable Sub ExecuteWithLinkedParameters()
        Dim objCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Dim objPanel As GarroTix.Controls.SmartPanel.SmartPanel
        Dim objViewer As GarroTix.Controls.SmartPanel.SmartPanelViewer
        Dim objSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource

        If MainPanelGroup Is Nothing Then Exit Sub
        If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
        If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

        For Each objViewer In MainPanelGroup.SmartPanelGroups
            If objViewer.SmartPanels.Count > 0 Then
                For Each objPanel In objViewer.SmartPanels
                    If objPanel.Controls.Count > 0 Then
                        If objPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                            objSource = CType(objPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)

                            ' If no source is current yet, the first dashboard source visited
                            ' becomes current. Its title is given the active colours and the
                            ' vertical gradient header, and this styling is applied again on every
                            ' later pass.
                            If mvarCurrentPanelSource Is Nothing Then mvarCurrentPanelSource = objSource
                            If Not mvarCurrentPanelSource Is Nothing Then
                                mvarCurrentPanelSource.SHTitle.BackColor2 = ActiveTitleStartColor1
                                mvarCurrentPanelSource.SHTitle.BackColor1 = ActiveTitleStartColor2
                                mvarCurrentPanelSource.SHTitle.ForeColor = ActiveTitleForeColor
                                mvarCurrentPanelSource.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.GradientVertical
                            End If

                            If Not objSource Is Nothing Then
                                If Not objSource.QueryDashBoardPanel Is Nothing Then
                                    If Not (objSource.QueryDashBoardPanel.ServerName = "" OrElse objSource.QueryDashBoardPanel.DatabaseName = "" OrElse objSource.QueryDashBoardPanel.CubeName = "") Then
                                        OnStatusChanged(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE & objSource.QueryDashBoardPanel.CubeName & "'")
                                        objCube = objSource.QueryDashBoardPanel.Cube
                                        OnStatusChanged("")
                                        If objCube Is Nothing Then
                                            MessageBox.Show("Could not connect to the cube '" & objSource.QueryDashBoardPanel.CubeName & "'", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Else
                                            ' An empty ParemeterisedMdxCommand is first filled
                                            ' from MdxCommand. On first use, the source therefore
                                            ' executes the panel's plain MDX text as its
                                            ' parameterised command.
                                            If objSource.QueryDashBoardPanel.ParemeterisedMdxCommand = String.Empty Then objSource.QueryDashBoardPanel.ParemeterisedMdxCommand = objSource.QueryDashBoardPanel.MdxCommand
                                            objSource.ExecuteWithParameters()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

End Class

End Namespace
