' Handles two drill-down actions on the cube player table: drilling a subset of members picked in
' a selection dialog, and drilling every expandable member attached to a clicked cell. Both
' handlers read their members from the menu item's Tag, which holds either table parser members or
' ADOMD members. Each selected member adds one drill-down step, and the query is cloned after
' every step so that the last MDX string contains all of them. Both handlers also start a new
' history entry in mvarQueryInternalBase, named after the drilled captions. When table operations
' are active, they drill a query rebuilt from the stored base MDX rather than the displayed one.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Windows.Forms

Imports GarroTix.Common.Resources
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CellIdentity
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Shared

Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Shared
Imports GarroTix.Orion.Core.Expressions
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Constants
Imports GarroTix.Common.Constants.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

#Region "TestingMode - Summand Average calculation"
#End Region

        ''' <summary>
        ''' Runs when a "more" drill menu item is clicked. It exits without doing anything unless
        ''' the sender is exactly a ToolStripMenuItem with a non-null Tag. A subclass of
        ''' ToolStripMenuItem also fails the check, because the type comparison is exact.
        ''' </summary>
        Protected Overrides Sub DrillDownMemberMoreOptions(ByVal sender As Object, ByVal e As EventArgs)
            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

            Dim mTSM1 As ToolStripMenuItem = sender
            If mTSM1 Is Nothing Then Exit Sub
            If mTSM1.Tag Is Nothing Then Exit Sub

            Dim mMDX As String = ""

            Dim mQueryTable As QueryTableResult
            If (mvarQueryInternalBase IsNot Nothing) Then
                mvarQueryInternalBase = Nothing
            End If
            ' The history entry is replaced before the Tag's type is checked. It is therefore
            ' reset even when no MDX is produced and the method exits early.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DD_TABLE_MORE)

#Region "for TestingMod_SumAndAverage"
            Dim mBaseMDX As String

            ' The drill must start from the base MDX saved before the sum and average rows were
            ' added. This path is taken only when operations exist and that base string is
            ' non-empty; otherwise the displayed query is drilled as is.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not _
                (String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                mBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                ' The rebuilt query keeps the current cube, row hierarchies and column
                ' hierarchies, but its MDX is the stored base, so it lacks the generated
                ' calculation rows.
                mQueryTable = New QueryTableResult(QueryTableResult.SelectedCube, mBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                mQueryTable.DisplayMode = QueryTableResult.DisplayMode

                If mQueryTable IsNot Nothing Then
                    mQueryTable.TableOperationsList = QueryTableResult.TableOperationsList
                End If

                ' Copies every measure except those whose caption contains SUMA_STRING or
                ' AVG_STRING, so generated totals are not drilled as real measures. If any measure
                ' throws, the exception is swallowed and only the measures copied before it
                ' remain.
                Try
                    For Each m As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (m.MeasureCaption.Contains(SUMA_STRING) OrElse _
                            m.MeasureCaption.Contains(AVG_STRING)) Then
                            mQueryTable.QueryMeasures.Add(m)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
#End Region
                mQueryTable = QueryTableResult
            End If

            Dim mResult As Boolean = True

            ' Select Case on True runs the first Case whose type test is True. A Tag of any other
            ' type matches no Case and leaves mMDX empty.
            Select Case mResult
                Case (mTSM1.Tag.GetType Is GetType(QueryTableParserMembers))
                    Dim mTPMs As QueryTableParserMembers = mTSM1.Tag
                    Dim mDrillMember As New DialogMultipleDrillSelect
                    Dim mListViewItem As ListViewItem
                    Dim mTPM As QueryTableParserMember

                    mDrillMember.ListViewControl.SmallImageList = ImageList16Olap
                    mDrillMember.ImageList16 = ImageList16
                    mDrillMember.ImageList16Olap = ImageList16Olap
                    mDrillMember.SetButtonIcons()

                    ' Only members with children are offered, since a leaf has nothing to drill
                    ' into.
                    For Each mTPM In mTPMs
                        If mTPM.ChildCount > 0 Then
                            mListViewItem = New ListViewItem
                            mListViewItem.Text = mTPM.Caption
                            mListViewItem.ImageIndex = 33
                            mListViewItem.Tag = mTPM
                            mDrillMember.AddItem(mListViewItem)
                        End If
                    Next

                    ' The dialog is modal, so the checked items can be read as soon as it returns.
                    mDrillMember.ShowDialog(Me)

                    If mDrillMember.DialogOk Then
                        Dim mQR As QueryTableResult = Nothing
                        ' Drills are chained: the first checked member drills mQueryTable, and
                        ' each later one drills the clone made by the step before. For checked
                        ' members A then B, the MDX from A gives clone Q1, and B drilled on Q1
                        ' gives the final mMDX holding both drills. Only that last string is
                        ' executed.
                        For Each mListViewItem In mDrillMember.ListViewControl.Items
                            If mListViewItem.Checked Then
                                mTPM = mListViewItem.Tag
                                If mQR Is Nothing Then
                                    mMDX = mQueryTable.QueryDrillDown.GetDrillDownMemberMDX(New TableMember(mTPM))
                                    mQR = mQueryTable.Clone(mMDX, True)
                                Else
                                    mMDX = mQR.QueryDrillDown.GetDrillDownMemberMDX(New TableMember(mTPM))
                                    mQR = mQR.Clone(mMDX, True)
                                End If

                                ' Captions build up as a comma-separated list, for example "A" and
                                ' then "A,B". The unique names follow the same pattern.
                                If mvarQueryInternalBase.ShortName = "" Then
                                    mvarQueryInternalBase.ShortName = mTPM.Caption
                                Else
                                    mvarQueryInternalBase.ShortName &= "," & mTPM.Caption
                                End If

                                If mvarQueryInternalBase.ItemUniqueName = "" Then
                                    mvarQueryInternalBase.ItemUniqueName = mTPM.UniqueName
                                Else
                                    mvarQueryInternalBase.ItemUniqueName &= "," & mTPM.UniqueName
                                End If

                                ' Rebuilt after every checked member, so it ends up reading "DD
                                ' <member> <more>(A,B)" and covers all selections.
                                mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_MEMBER & " " & My.Resources.CubePlayerLocalization.MORE & "(" & mvarQueryInternalBase.ShortName & ")"
                            End If
                        Next
                    End If
                    ' The dialog is closed and disposed whether the user confirmed or cancelled.
                    mDrillMember.Close()
                    mDrillMember.Dispose()
                    mDrillMember = Nothing
                ' The same flow for ADOMD members taken from a cell set instead of parser members.
                Case (mTSM1.Tag.GetType Is GetType(QueryAdomdCellMembers))
                    Dim mTPMs As QueryAdomdCellMembers = mTSM1.Tag
                    Dim mDrillMember As New DialogMultipleDrillSelect
                    Dim mListViewItem As ListViewItem

                    mDrillMember.ListViewControl.SmallImageList = ImageList16Olap
                    mDrillMember.ImageList16 = ImageList16
                    mDrillMember.ImageList16Olap = ImageList16Olap
                    mDrillMember.SetButtonIcons()

                    For Each mTPM As Microsoft.AnalysisServices.AdomdClient.Member In mTPMs
                        If mTPM.ChildCount > 0 Then
                            mListViewItem = New ListViewItem
                            mListViewItem.Text = mTPM.Caption
                            mListViewItem.ImageIndex = 33
                            mListViewItem.Tag = mTPM
                            mDrillMember.AddItem(mListViewItem)
                        End If
                    Next

                    mDrillMember.ShowDialog(Me)

                    If mDrillMember.DialogOk Then
                        Dim mQR As QueryTableResult = Nothing
                        For Each mListViewItem In mDrillMember.ListViewControl.Items
                            If mListViewItem.Checked Then
                                ' An ADOMD Member is not passed to the drill on its own. It is
                                ' wrapped together with its parent level, looked up in
                                ' mvarCurrentCube, and its axis index in the table from
                                ' GetTableAxisIndex.
                                Dim mTPMBR As Microsoft.AnalysisServices.AdomdClient.Member = mListViewItem.Tag
                                If mQR Is Nothing Then
                                    mMDX = mQueryTable.QueryDrillDown.GetDrillDownMemberMDX(New TableMember(mTPMBR, _
                                        mvarCurrentCube.GetParentLevel(mTPMBR), GetTableAxisIndex(mTPMBR)))
                                    mQR = mQueryTable.Clone(mMDX, True)
                                Else
                                    mMDX = mQR.QueryDrillDown.GetDrillDownMemberMDX(New TableMember(mTPMBR, _
                                        mvarCurrentCube.GetParentLevel(mTPMBR), GetTableAxisIndex(mTPMBR)))
                                    mQR = mQR.Clone(mMDX, True)
                                End If


                                If mvarQueryInternalBase.ShortName = "" Then
                                    mvarQueryInternalBase.ShortName = mTPMBR.Caption
                                Else
                                    mvarQueryInternalBase.ShortName &= "," & mTPMBR.Caption
                                End If

                                If mvarQueryInternalBase.ItemUniqueName = "" Then
                                    mvarQueryInternalBase.ItemUniqueName = mTPMBR.UniqueName
                                Else
                                    mvarQueryInternalBase.ItemUniqueName &= "," & mTPMBR.UniqueName
                                End If

                                mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_MEMBER & " " & My.Resources.CubePlayerLocalization.MORE & "(" & mvarQueryInternalBase.ShortName & ")"
                            End If
                        Next
                    End If
                    mDrillMember.Close()
                    mDrillMember.Dispose()
                    mDrillMember = Nothing
            End Select
            ' An empty string means the user cancelled, checked nothing, or the Tag type matched
            ' no Case. Nothing runs in any of these cases.
            If String.IsNullOrEmpty(mMDX) Then Exit Sub
            ' With the test mode on and operations present, the drilled MDX becomes the new stored
            ' base. The next drill then starts from it, and the calculation rows are added to it
            ' afterwards. Here the calculation gets Nothing in place of the sender and event
            ' arguments.
            If TestingMod_SumAndAverage Then
                If (mQueryTable.TableOperationsList.Count > 0) Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", mMDX)
                    TableOperationsBaseMDX = mMDX
                    mMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, mQueryTable, mMDX)
                End If
            End If
            ' Runs the final MDX, which contains every drill step.
            LetsExecute(mMDX)
        End Sub

        ''' <summary>
        ''' Runs when a cell drill menu item is clicked. Unlike the "more" action, no dialog is
        ''' shown: every member in the Tag that has children is drilled. The early-exit rules on the
        ''' sender and Tag are the same.
        ''' </summary>
        Protected Overrides Sub DrillDownOnCell(ByVal sender As Object, ByVal e As EventArgs)
            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub

            Dim mMDX As String = ""

            Dim mTSM1 As ToolStripMenuItem = sender
            If mTSM1 Is Nothing Then Exit Sub
            If mTSM1.Tag Is Nothing Then Exit Sub

            If (mvarQueryInternalBase IsNot Nothing) Then
                mvarQueryInternalBase = Nothing
            End If
            ' A new history entry typed as a cell drill. It replaces any previous one even if no
            ' MDX is produced.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DD_CELL)

            Dim mQueryTable As QueryTableResult

#Region "for TestingMod_SumAndAverage"
            Dim mBaseMDX As String

            ' Same base-MDX rebuild as in the "more" handler. It drills the stored pre-calculation
            ' query when table operations exist and the base string is non-empty.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not _
                (String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                mBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                mQueryTable = New QueryTableResult(QueryTableResult.SelectedCube, mBaseMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                mQueryTable.DisplayMode = QueryTableResult.DisplayMode

                mQueryTable.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    For Each m As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (m.MeasureCaption.Contains(SUMA_STRING) OrElse _
                            m.MeasureCaption.Contains(AVG_STRING)) Then
                            mQueryTable.QueryMeasures.Add(m)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
#End Region
                mQueryTable = QueryTableResult
            End If

            Dim mResult As Boolean = True

            ' Select Case on True picks the branch whose Tag type test holds. If neither branch
            ' matches, mMDX stays empty and the method exits below.
            Select Case mResult
                Case (mTSM1.Tag.GetType Is GetType(QueryTableParserMembers))
                    Dim mQR As QueryTableResult = Nothing
                    Dim mTPMs As QueryTableParserMembers = mTSM1.Tag
                    ' Members without children are skipped. If none have children, mMDX stays
                    ' empty and nothing is executed.
                    For Each mTPM As QueryTableParserMember In mTPMs
                        If mTPM.ChildCount > 0 Then
                            ' Set drill-downs are chained the same way as member drills: each step
                            ' clones the previous result, so the last MDX covers all expandable
                            ' members. The False argument is passed to every GetDrillDownSetMDX
                            ' call in this method.
                            If mQR Is Nothing Then
                                mMDX = _
                                    mQueryTable.QueryDrillDown.GetDrillDownSetMDX( _
                                                                New TableMember(mTPM), False)
                                mQR = mQueryTable.Clone(mMDX, True)
                            Else
                                mMDX = mQR.QueryDrillDown.GetDrillDownSetMDX(New TableMember(mTPM), False)
                                mQR = mQR.Clone(mMDX, True)
                            End If

                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = mTPM.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & mTPM.Caption
                            End If

                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = mTPM.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & mTPM.UniqueName
                            End If

                            ' The name uses the cell menu caption and the comma-joined list of
                            ' drilled captions, rebuilt after each member.
                            mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_CELL & "(" & mvarQueryInternalBase.ShortName & ")"
                        End If
                    Next
                ' ADOMD members from a cell set take the same path. Each one is wrapped with its
                ' parent level from mvarCurrentCube and its table axis index before drilling.
                Case (mTSM1.Tag.GetType Is GetType(QueryAdomdCellMembers))
                    Dim mQR As QueryTableResult = Nothing
                    Dim mTPMs As QueryAdomdCellMembers = mTSM1.Tag
                    For Each mTPM As Microsoft.AnalysisServices.AdomdClient.Member In mTPMs
                        If mTPM.ChildCount > 0 Then
                            If mQR Is Nothing Then
                                mMDX = _
                                    mQueryTable.QueryDrillDown.GetDrillDownSetMDX( _
                                    New TableMember(mTPM, _
                                    mvarCurrentCube.GetParentLevel(mTPM), _
                                        GetTableAxisIndex(mTPM)), False)
                                mQR = mQueryTable.Clone(mMDX, True)
                            Else
                                mMDX = mQR.QueryDrillDown.GetDrillDownSetMDX(New TableMember(mTPM, _
                                    mvarCurrentCube.GetParentLevel(mTPM), _
                                        GetTableAxisIndex(mTPM)), False)
                                mQR = mQR.Clone(mMDX, True)
                            End If

                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = mTPM.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & mTPM.Caption
                            End If

                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = mTPM.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & mTPM.UniqueName
                            End If

                            mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_CELL & "(" & mvarQueryInternalBase.ShortName & ")"
                        End If
                    Next
            End Select
            ' Exits when nothing was drilled, for example when the Tag type did not match or no
            ' member had children.
            If String.IsNullOrEmpty(mMDX) Then Exit Sub

            ' Stores the drilled MDX as the new base MDX before the calculation rows are added.
            ' The actual sender and event arguments are passed on to the calculation.
            If TestingMod_SumAndAverage Then
                If (mQueryTable.TableOperationsList.Count > 0) Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", mMDX)
                    TableOperationsBaseMDX = mMDX
                    mMDX = AdditionalRowsAndColumnsCalculation(sender, e, mQueryTable, mMDX)
                End If
            End If
            ' Executes the combined MDX, including any calculation rows added above.
            LetsExecute(mMDX)
        End Sub
    End Class
End Namespace
