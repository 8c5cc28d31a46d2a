' Handles two drill-down menu commands on the cube table: a multi-level drill chosen in a dialog,
' and a single-member drill. Both handlers follow the same path. They start a new QueryHistory
' entry in mvarQueryInternalBase and pick a base QueryTableResult: one rebuilt from the stored
' "TableOperationsBaseMDX" when table operations exist, otherwise the current result. They then
' ask its QueryDrillDown for new MDX, fill the history entry's names and pass the MDX to
' LetsExecute. When TestingMod_SumAndAverage is on, the plain drill MDX is stored as the new base
' and extended by AdditionalRowsAndColumnsCalculation before it runs. GetTableAxisIndex supplies
' the axis that ADOMD members need to build a TableMember.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CellLevelSecurity
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TotalsManagment
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.KPIManagment

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle

#Region " PROPERTIES "


#End Region ' PROPERTIES

    ''' <summary>
    ''' Menu handler for a multi-level drill. It lists the drillable levels of the tag's members in
    ''' a DialogMultipleDrillSelect and applies one drill per checked item. It runs nothing when
    ''' sender is not a ToolStripMenuItem or has no Tag.
    ''' </summary>
    Protected Overloads Overrides Sub DrillDownLevelMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mvarDialog As Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
        Dim mvarListItem As Windows.Forms.ListViewItem
        Dim mvarMDX As String = ""

        If sender Is Nothing Then Return
        If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Return
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuItem Is Nothing Then Return
        If mnuItem.Tag Is Nothing Then Return

        ' Every click gets a new history entry of type DrillDownMoreOptions. The ShortName = ""
        ' checks below treat Nothing and empty alike, so the first checked level starts the name
        ' lists.
        If mvarQueryInternalBase Is Nothing = False Then
            mvarQueryInternalBase = Nothing
        End If
        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownMoreOptions)


        Dim sMDX As String
        Dim mvarTempQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult



        ' With table operations active, the drill is built from the stored base MDX rather than
        ' from the displayed query. Measures whose caption contains SUMA_STRING or AVG_STRING are
        ' left out of the copy, so the rebuilt result carries only the other measures. An
        ' exception while copying is swallowed and leaves the measure list partly filled.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
            sMDX = CStr(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))
            mvarTempQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, sMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            mvarTempQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
            mvarTempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each qMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    If qMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso qMeasure.MeasureCaption.Contains(AVG_STRING) = False Then
                        mvarTempQueryTableResult.QueryMeasures.Add(qMeasure)
                    End If

                Next
            Catch ex As Exception

            End Try

        Else
            ' With no table operations, or no stored base MDX, the drill works on the live result
            ' itself.
            mvarTempQueryTableResult = QueryTableResult
        End If

        ' The tag type decides where the members come from: parsed table members here, ADOMD cell
        ' members in the ElseIf branch. Any other tag type leaves mvarMDX empty, so the method
        ' returns before executing.
        If mnuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) = True Then

            Dim mvarTag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers

            mvarTag = CType(mnuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)

            mvarDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
            mvarDialog.ListViewControl.SmallImageList = Me.ImageList16Olap
            mvarDialog.ImageList16 = Me.ImageList16
            mvarDialog.ImageList16Olap = Me.ImageList16Olap


            mvarDialog.SetButtonIcons()

            ' Only members with ChildCount > 0 are offered. Each list item keeps its member in Tag
            ' so the checked items can be mapped back after the dialog closes.
            For Each tag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember In mvarTag
                If tag.ChildCount > 0 Then
                    mvarListItem = New System.Windows.Forms.ListViewItem
                    mvarListItem.Text = tag.LevelCaption
                    mvarListItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(tag.LevelDepth)
                    mvarListItem.Tag = tag
                    mvarDialog.AddItem(mvarListItem)
                End If
            Next

            mvarDialog.ShowDialog(Me)
            ' DialogOk is read after the modal dialog returns. When it is False nothing is
            ' drilled, mvarMDX stays empty and the method ends after disposing the dialog.
            If mvarDialog.DialogOk = True Then
                Dim mvarTempAxisQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = Nothing


                For Each QMeasuresItem As System.Windows.Forms.ListViewItem In mvarDialog.ListViewControl.Items


                    If QMeasuresItem.Checked = True Then
                        Dim dMember As QueryTableParserMember
                        dMember = CType(QMeasuresItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        ' Drills chain. The first checked level is drilled on the base result;
                        ' each later one is drilled on the clone made from the previous MDX.
                        ' Example: checking Year then Quarter gives Year MDX on the base and a
                        ' clone of it, then Quarter MDX on that clone. Only that last MDX is
                        ' executed.
                        If mvarTempAxisQueryTableResult Is Nothing Then


                            mvarMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(dMember), False, False)
                            mvarTempAxisQueryTableResult = mvarTempQueryTableResult.Clone(mvarMDX, True)

                        Else

                            mvarMDX = mvarTempAxisQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(dMember), False, False)

                            mvarTempAxisQueryTableResult = mvarTempAxisQueryTableResult.Clone(mvarMDX, True)
                        End If

                        ' ShortName and ItemUniqueName collect the checked levels comma-separated
                        ' in list order, e.g. "Year,Quarter". FriendlyName is rebuilt on each pass
                        ' from the localized level and more texts, ending as "DD <level>
                        ' <more>(Year,Quarter)".
                        If CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = "" Then
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = dMember.LevelCaption
                        Else
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName &= "," & dMember.LevelCaption
                        End If

                        If CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = "" Then
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = dMember.LevelUniqueName
                        Else
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName &= "," & dMember.LevelUniqueName
                        End If

                        CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & " " & My.Resources.CubePlayerLocalization.MORE & "(" & CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName & ")"
                    End If

                Next

            End If
            ' The dialog is closed and disposed on both the OK and the cancel path.
            mvarDialog.Close()
            mvarDialog.Dispose()
            mvarDialog = Nothing

        ElseIf mnuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers) = True Then


            Dim mvarTag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers


            mvarTag = CType(mnuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)

            mvarDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMultipleDrillSelect
            mvarDialog.ListViewControl.SmallImageList = Me.ImageList16Olap
            mvarDialog.ImageList16 = Me.ImageList16
            mvarDialog.ImageList16Olap = Me.ImageList16Olap


            mvarDialog.SetButtonIcons()

            ' Same flow for ADOMD members, except that the caption shown comes from
            ' mvarCurrentCube's parent-level lookup for each member.
            For Each tag As Microsoft.AnalysisServices.AdomdClient.Member In mvarTag
                If tag.ChildCount > 0 Then
                    mvarListItem = New System.Windows.Forms.ListViewItem
                    mvarListItem.Text = mvarCurrentCube.GetParentLevelCaption(tag)
                    mvarListItem.ImageIndex = GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(tag.LevelDepth)
                    mvarListItem.Tag = tag
                    mvarDialog.AddItem(mvarListItem)
                End If
            Next

            mvarDialog.ShowDialog(Me)
            If mvarDialog.DialogOk = True Then
                Dim mvarTempAxisQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = Nothing

                For Each QMeasuresItem As System.Windows.Forms.ListViewItem In mvarDialog.ListViewControl.Items


                    If QMeasuresItem.Checked = True Then
                        Dim dMember As Microsoft.AnalysisServices.AdomdClient.Member
                        dMember = CType(QMeasuresItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        If mvarTempAxisQueryTableResult Is Nothing Then

                            ' For an ADOMD member, TableMember also needs the parent level and the
                            ' axis from GetTableAxisIndex. The parsed-member branch passes only
                            ' the member.
                            mvarMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(dMember, Me.mvarCurrentCube.GetParentLevel(dMember), GetTableAxisIndex(dMember)), False, False)
                            mvarTempAxisQueryTableResult = mvarTempQueryTableResult.Clone(mvarMDX, True)

                        Else
                            mvarMDX = mvarTempAxisQueryTableResult.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(dMember, Me.mvarCurrentCube.GetParentLevel(dMember), GetTableAxisIndex(dMember)), False, False)

                            mvarTempAxisQueryTableResult = mvarTempAxisQueryTableResult.Clone(mvarMDX, True)
                        End If

                        If CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = "" Then
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = mvarCurrentCube.GetParentLevelCaption(dMember)
                        Else
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName &= "," & mvarCurrentCube.GetParentLevelCaption(dMember)
                        End If

                        ' Unlike the parsed branch, ItemUniqueName collects each member's
                        ' LevelName, not a level unique name.
                        If CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = "" Then
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = dMember.LevelName
                        Else
                            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName &= "," & dMember.LevelName
                        End If

                        CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & " " & My.Resources.CubePlayerLocalization.MORE & "(" & CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName & ")"
                    End If

                Next

            End If
            mvarDialog.Close()
            mvarDialog.Dispose()
            mvarDialog = Nothing

        End If


        ' Empty MDX means the dialog was cancelled, nothing was checked, or the tag type was not
        ' handled. The new history entry is then left unused and no query runs.
        If mvarMDX = "" Then Return

        ' With the sum/average mode on and table operations present, the plain drill MDX becomes
        ' the new base first. It is stored both in the style value and in TableOperationsBaseMDX,
        ' and only then extended with the extra rows and columns. The next drill therefore starts
        ' again from the query without those additions.
        If TestingMod_SumAndAverage = True Then
            If mvarTempQueryTableResult.TableOperationsList.Count > 0 Then

                IQueryTableStyle.SetValue("TableOperationsBaseMDX", mvarMDX)
                TableOperationsBaseMDX = mvarMDX
                mvarMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, mvarTempQueryTableResult, mvarMDX)

            End If
        End If


        LetsExecute(mvarMDX)
    End Sub


    ''' <summary>
    ''' Returns the axis holding the member's parent hierarchy. It looks the hierarchy up by unique
    ''' name, first in the column hierarchies and then in the row hierarchies, and returns -1 when
    ''' it is on neither.
    ''' </summary>
    Protected Function GetTableAxisIndex(ByRef MyMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member) As TableAxisIndexEnum
        Dim mvarTableAxisIndexEnum As TableAxisIndexEnum = -1
        ' This check is always true, because the variable was just set to -1.
        If mvarTableAxisIndexEnum = -1 Then
            ' A missing column collection returns -1 without looking at the rows. An empty one
            ' returns RowAxis without any lookup, so a table with only row hierarchies sends every
            ' member to the rows.
            If QueryTableResult.CPColumnQueryHierarchies Is Nothing = True Then Return mvarTableAxisIndexEnum
            If QueryTableResult.CPColumnQueryHierarchies.Count <= 0 Then Return TableAxisIndexEnum.RowAxis
            ' Without a current cube, the enum's zero value is returned, not -1.
            If mvarCurrentCube Is Nothing Then Return Nothing
            If QueryTableResult.CPColumnQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMdxTableCellMember)) Is Nothing = False Then
                mvarTableAxisIndexEnum = TableAxisIndexEnum.ColumnAxis
            End If
        End If

        ' Reached only when the hierarchy is not on the columns. Missing or empty row collections
        ' also yield -1.
        If mvarTableAxisIndexEnum = -1 Then
            If QueryTableResult.CPRowQueryHierarchies Is Nothing = True Then Return mvarTableAxisIndexEnum
            If QueryTableResult.CPRowQueryHierarchies.Count <= 0 Then Return mvarTableAxisIndexEnum
            If QueryTableResult.CPRowQueryHierarchies(mvarCurrentCube.GetParentHeirarchyUniqueName(MyMdxTableCellMember)) Is Nothing = False Then
                mvarTableAxisIndexEnum = TableAxisIndexEnum.RowAxis
            End If
        End If

        Return mvarTableAxisIndexEnum
    End Function


    ''' <summary>
    ''' In designer mode the click is forwarded as the "DDMember" designer command, extended for a
    ''' "(+)" item (the parent kept), and no query is run.
    ''' </summary>
    Protected Overloads Overrides Sub DrillDownMemberMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckForDesigner()
        If IsItDesigner = True Then
            Try
                IsItDesigner = False
                ' The fourth argument is True only for a "(+)" item, so the designer command
                ' carries the same plain/extended choice that the runtime path makes below.
                DesignerCommandClick(sender, Nothing, "DDMember", TypeOf sender Is ToolStripMenuItem AndAlso CType(sender, ToolStripMenuItem).Text.StartsWith("(+)"), "", Nothing, "", "", Nothing, Nothing)
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
            Return
        End If

        Dim VMDX As String = ""
        If sender Is Nothing Then Return
        If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Return
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuItem Is Nothing Then Return
        If mnuItem.Tag Is Nothing Then Return

        If mvarQueryInternalBase Is Nothing = False Then
            mvarQueryInternalBase = Nothing
        End If
        Dim MoreOptions As Boolean = False
        Dim sSign As String = "(-) "
        ' Menu text starting with "(+)" selects the extended member drill (the parent kept). The
        ' sign also goes into the history name, e.g. "DD (+) <member>(Bikes)".
        If mnuItem.Text.StartsWith("(+)") = True Then
            MoreOptions = True
            sSign = "(+) "
        End If

        ' The history entry is replaced before the tag is checked, so it is also replaced on the
        ' paths that later return without running a query.
        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownMember)

        Dim sMDX As String
        Dim mvarTempQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

        ' Same base choice as the level drill: the stored base MDX without the sum/average
        ' measures when table operations exist, otherwise the live result.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) = False Then
            sMDX = CStr(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))
            mvarTempQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, sMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            mvarTempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList
            mvarTempQueryTableResult.DisplayMode = QueryTableResult.DisplayMode

            Try
                Dim temp As String = CStr(IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures"))

                For Each qMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                    If qMeasure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso qMeasure.MeasureCaption.Contains(AVG_STRING) = False Then
                        mvarTempQueryTableResult.QueryMeasures.Add(qMeasure)
                    End If

                Next
            Catch ex As Exception

            End Try
        Else
            mvarTempQueryTableResult = QueryTableResult
        End If

        ' A parsed table member is drilled directly. An ADOMD Member must first be found on an
        ' axis, and any other tag returns with nothing run.
        If mnuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) = True Then

            Dim mvarTag As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
            mvarTag = CType(mnuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)

            ' MoreOptions picks GetDrillDownMemberExtendedMDX for "(+)" items and
            ' GetDrillDownMemberMDX otherwise. Both receive the same TableMember.
            If MoreOptions = True Then
                VMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownMemberExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(mvarTag))
            Else
                VMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownMemberMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(mvarTag))
            End If

            ' Unlike the level drill, the names are set once from the single member. ShortName is
            ' its caption, ItemUniqueName its unique name, and FriendlyName reads e.g. "DD (-)
            ' <member>(Bikes)".
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = mvarTag.Caption
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = mvarTag.UniqueName
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "DD " & sSign & My.Resources.CubePlayerLocalization.Z0007_MEMBER & "(" & mvarTag.Caption & ")"

        ElseIf mnuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) = True Then


            Dim mvarTag As Microsoft.AnalysisServices.AdomdClient.Member
            mvarTag = CType(mnuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

            ' A member whose hierarchy is on neither axis is not drilled. For a member that
            ' passes, GetTableAxisIndex is called again to build the TableMember, repeating the
            ' lookup.
            If GetTableAxisIndex(mvarTag) = -1 Then Return

            If MoreOptions = True Then
                VMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownMemberExtendedMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(mvarTag, Me.mvarCurrentCube.GetParentLevel(mvarTag), GetTableAxisIndex(mvarTag)))
            Else
                VMDX = mvarTempQueryTableResult.QueryDrillDown.GetDrillDownMemberMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(mvarTag, Me.mvarCurrentCube.GetParentLevel(mvarTag), GetTableAxisIndex(mvarTag)))
            End If

            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = mvarTag.Caption
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = mvarTag.UniqueName
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "DD " & sSign & My.Resources.CubePlayerLocalization.Z0007_MEMBER & "(" & mvarTag.Caption & ")"
        Else
            Return
        End If

        ' Here the drill MDX becomes the base MDX whenever the mode is on, without the
        ' table-operations count check the level drill makes. It is then extended by
        ' AdditionalRowsAndColumnsCalculation.
        If TestingMod_SumAndAverage = True Then
            IQueryTableStyle.SetValue("TableOperationsBaseMDX", VMDX)
            TableOperationsBaseMDX = VMDX
            VMDX = AdditionalRowsAndColumnsCalculation(sender, e, mvarTempQueryTableResult, VMDX)
        End If


        ' Only non-empty MDX reaches LetsExecute.
        If VMDX <> "" Then
            LetsExecute(VMDX)
        End If

    End Sub
End Class
End Namespace
