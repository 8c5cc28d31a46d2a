' Handles the two drill-down-set menu commands of the cube player table. Each one checks the
' clicked menu item and the member in its Tag, then either passes the command to the designer path
' or builds drill-down MDX and runs it. When table operations such as sum and average are active,
' the drill is built from the stored base MDX rather than the displayed query. The new MDX then
' becomes the next base before the extra rows and columns are added back. Each run replaces
' mvarQueryInternalBase with a new base history entry that holds the member's caption, unique name
' and a readable label.
#Region "Imports"

Imports System.Windows.Forms

Imports C1.Win.C1FlexGrid

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

#End Region

Namespace Controls.MSOlap80.InteropAdomd

  Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "DrillDown Set"

    ''' <summary>
    ''' Drill-down-set handler for a menu item whose text may start with "(+)" to choose the
    ''' extended form. The guards below leave the handler silently unless sender is exactly a
    ''' ToolStripMenuItem carrying a Tag.
    ''' </summary>
    Protected Overrides Sub DrillDownSetMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
      Me.CheckForDesigner()
      Dim strMDX As String = String.Empty
      If sender Is Nothing Then
        Exit Sub
      End If
      ' GetType Is compares exact types, so a class derived from ToolStripMenuItem is rejected
      ' here.
      If sender.GetType Is GetType(ToolStripMenuItem) = False Then
        Exit Sub
      End If
      Dim mnuThisOne As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
      If mnuThisOne Is Nothing Then
        Exit Sub
      End If
      If mnuThisOne.Tag Is Nothing Then
        Exit Sub
      End If
      If Not mvarQueryInternalBase Is Nothing Then
        mvarQueryInternalBase = Nothing
      End If
      Dim blnExtended As Boolean = False
      Dim strTextSET As String = "(-) "
      ' Only the "(+)" prefix selects the extended MDX. For example, "(+) Set" gives blnExtended
      ' True and the label prefix "(+) ", while any other text keeps "(-) ".
      If mnuThisOne.Text.StartsWith("(+)") Then
        blnExtended = True
        strTextSET = "(+) "
      End If
      If Me.IsItDesigner Then
        Try
          ' The flag is cleared before forwarding, so the next click runs the normal query path
          ' unless CheckForDesigner sets it again.
          Me.IsItDesigner = False
          Me.DesignerCommandClick(sender, Nothing, "DDSet", blnExtended, "", Nothing, "", "", Nothing, Nothing)
        Catch ex As Exception
          GarroTix.Orion.Utility.E(ex)
        End Try
      Else
        Dim qtHold2 As QueryTableResult = Nothing
        Dim strSQLTemp As String = Nothing

        ' Not Count <= 0 means at least one table operation exists. Both this and a non-empty
        ' stored base are needed to rebuild from the base query.
        If Not Me.QueryTableResult.TableOperationsList.Count <= 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
          strSQLTemp = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
          ' The copy reuses the current cube and row and column hierarchies but is built from the
          ' stored base MDX. Drilling therefore starts from the query before any sum or average
          ' additions.
          qtHold2 = New QueryTableResult(Me.QueryTableResult.SelectedCube, _
                                         strSQLTemp, _
                                         Me.QueryTableResult.CPRowQueryHierarchies, _
                                         Me.QueryTableResult.CPColumnQueryHierarchies, _
                                         False)

          qtHold2.DisplayMode = Me.QueryTableResult.DisplayMode
          qtHold2.TableOperationsList = Me.QueryTableResult.TableOperationsList

          Try
            ' Measures whose caption contains the sum or average marker are left out, so only real
            ' measures go into the drill query. An exception while copying ends the loop and keeps
            ' whatever was added so far.
            For Each qme As QueryMeasure In Me.QueryTableResult.QueryMeasures
              If Not qme.MeasureCaption.Contains(Me.SUMA_STRING) AndAlso _
                 Not qme.MeasureCaption.Contains(Me.AVG_STRING) Then
                qtHold2.QueryMeasures.Add(qme)
              End If
            Next
          Catch ex As Exception

          End Try
        Else
          ' With no table operations, or no stored base, the displayed result is drilled directly.
          qtHold2 = Me.QueryTableResult
        End If
        'Here i take qtHold2 which is cloned from the table
        'Now i will take the QueryBase and create new history

        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Base)

        Dim blnIsMember As Boolean = True
        ' blnIsMember is always True, so each branch simply tests whether the Tag's exact type
        ' matches. Parser members from the grid and ADOMD members from the cube are handled
        ' separately.
        If blnIsMember = (mnuThisOne.Tag.GetType Is GetType(QueryTableParserMember)) Then
          Dim qtpm As QueryTableParserMember = DirectCast(mnuThisOne.Tag, QueryTableParserMember)

          If blnExtended Then
            strMDX = qtHold2.QueryDrillDown.GetDrillDownSetExtendedMDX(New TableMember(qtpm))
          Else
            strMDX = qtHold2.QueryDrillDown.GetDrillDownSetMDX(New TableMember(qtpm), False)
          End If
          mvarQueryInternalBase.ShortName = qtpm.Caption
          mvarQueryInternalBase.ItemUniqueName = qtpm.UniqueName
          ' The label reads "DD ", then the direction prefix, the localized set word and the
          ' caption in parentheses.
          mvarQueryInternalBase.FriendlyName = "DD " & strTextSET & My.Resources.CubePlayerLocalization.Z0007_SET & "(" & qtpm.Caption & ")"

        ElseIf blnIsMember = (mnuThisOne.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
          Dim mem As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(mnuThisOne.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
          ' A member that GetTableAxisIndex cannot place on a table axis ends the handler before
          ' any MDX is built.
          If GetTableAxisIndex(mem) = TableAxisIndexEnum.Unknown Then
            Exit Sub
          End If
          If blnExtended Then
            ' The ADOMD member is wrapped with its parent level and axis so the drill-down builder
            ' sees the same shape as a parsed grid member.
            strMDX = qtHold2.QueryDrillDown.GetDrillDownSetExtendedMDX(New TableMember(mem, mvarCurrentCube.GetParentLevel(mem), GetTableAxisIndex(mem)))
          Else
            strMDX = qtHold2.QueryDrillDown.GetDrillDownSetMDX(New TableMember(mem, mvarCurrentCube.GetParentLevel(mem), GetTableAxisIndex(mem)), False)
          End If
          mvarQueryInternalBase.ShortName = mem.Caption
          mvarQueryInternalBase.ItemUniqueName = mem.UniqueName
          mvarQueryInternalBase.FriendlyName = "DD " & strTextSET & My.Resources.CubePlayerLocalization.Z0007_SET & "(" & mem.Caption & " )"
        End If
        ' The drill MDX is stored as the new base first and only then widened by
        ' AdditionalRowsAndColumnsCalculation. The next drill can then rebuild from it without the
        ' sum and average parts.
        If TestingMod_SumAndAverage Then
          If qtHold2.TableOperationsList.Count > 0 Then
            IQueryTableStyle.SetValue("TableOperationsBaseMDX", strMDX)
            Me.TableOperationsBaseMDX = strMDX

            strMDX = Me.AdditionalRowsAndColumnsCalculation(sender, e, qtHold2, strMDX)
          End If
        End If
        ' Runs the final MDX, which includes the extra rows and columns when table operations
        ' applied.
        Me.LetsExecute(strMDX)
      End If
    End Sub

    ''' <summary>
    ''' Always builds the extended drill-down set, whatever the menu text says. Unlike the handler
    ''' above, it builds qtHold2 before validating sender, so that work is done even when the guards
    ''' then exit.
    ''' </summary>
    Protected Overridable Overloads Sub DrillDownSetExtendedClicked(ByVal sender As Object, ByVal e As System.EventArgs)
      Me.CheckForDesigner()

      If Me.IsItDesigner Then
        Try
          Me.IsItDesigner = False
          ' The designer receives "DDSet" with the extended flag fixed to True.
          Me.DesignerCommandClick(sender, Nothing, "DDSet", True, "", Nothing, "", "", Nothing, Nothing)
        Catch ex As Exception
          GarroTix.Orion.Utility.E(ex)
        End Try
        Exit Sub
      End If

      Dim qtHold2 As QueryTableResult = Nothing
      Dim strSQLTemp As String = Nothing

      ' Same rule as above: rebuild from the stored base MDX only when table operations exist and
      ' that base is set.
      If Not Me.QueryTableResult.TableOperationsList.Count <= 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
        strSQLTemp = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

        qtHold2 = New QueryTableResult(Me.QueryTableResult.SelectedCube, _
                                       strSQLTemp, _
                                       Me.QueryTableResult.CPRowQueryHierarchies, _
                                       Me.QueryTableResult.CPColumnQueryHierarchies, _
                                       False)

        qtHold2.DisplayMode = Me.QueryTableResult.DisplayMode
        qtHold2.TableOperationsList = Me.QueryTableResult.TableOperationsList
        Try
          ' Sum and average measures are dropped for the same reason as in the handler above.
          For Each qme As QueryMeasure In Me.QueryTableResult.QueryMeasures
            If Not qme.MeasureCaption.Contains(Me.SUMA_STRING) AndAlso _
               Not qme.MeasureCaption.Contains(Me.AVG_STRING) Then
              qtHold2.QueryMeasures.Add(qme)
            End If
          Next
        Catch ex As Exception

        End Try
      Else
        qtHold2 = Me.QueryTableResult
      End If
      'Here i take qtHold2 which is cloned from the table
      'Now i will take the QueryBase and create new history

      Dim strMDX As String = String.Empty
      If sender Is Nothing Then
        Exit Sub
      End If
      ' Exact type match again; derived menu item types end the handler here.
      If sender.GetType Is GetType(ToolStripMenuItem) = False Then
        Exit Sub
      End If
      Dim mnuThisOne As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
      If mnuThisOne Is Nothing Then
        Exit Sub
      End If
      If mnuThisOne.Tag Is Nothing Then
        Exit Sub
      End If
      If Not mvarQueryInternalBase Is Nothing Then
        mvarQueryInternalBase = Nothing
      End If
      ' The previous base history entry is replaced unconditionally before the Tag type is known.
      mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.Base)
      Dim blnIsMember As Boolean = True
      If blnIsMember = (mnuThisOne.Tag.GetType Is GetType(QueryTableParserMember)) Then
        Dim qtpm As QueryTableParserMember = DirectCast(mnuThisOne.Tag, QueryTableParserMember)
        strMDX = qtHold2.QueryDrillDown.GetDrillDownSetExtendedMDX(New TableMember(qtpm))
        mvarQueryInternalBase.ShortName = qtpm.Caption
        mvarQueryInternalBase.ItemUniqueName = qtpm.UniqueName
        ' The label adds the localized extended word after the set word. For a caption "Europe" it
        ' reads "DD (+) ", the set word, a space, the extended word, then "(Europe )".
        mvarQueryInternalBase.FriendlyName = "DD (+) " & My.Resources.CubePlayerLocalization.Z0007_SET & " " & My.Resources.CubePlayerLocalization.EXTENDED & "(" & qtpm.Caption & " )"
      ElseIf blnIsMember = (mnuThisOne.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
        Dim mem As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(mnuThisOne.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
        ' As above, a member that is on neither table axis stops the command.
        If GetTableAxisIndex(mem) = TableAxisIndexEnum.Unknown Then
          Exit Sub
        End If
        strMDX = qtHold2.QueryDrillDown.GetDrillDownSetExtendedMDX(New TableMember(mem, mvarCurrentCube.GetParentLevel(mem), GetTableAxisIndex(mem)))
        mvarQueryInternalBase.ShortName = mem.Caption
        mvarQueryInternalBase.ItemUniqueName = mem.UniqueName
        mvarQueryInternalBase.FriendlyName = "DD (+) " & My.Resources.CubePlayerLocalization.Z0007_SET & " " & My.Resources.CubePlayerLocalization.EXTENDED & "(" & mem.Caption & " )"
      End If

      ' Base MDX is saved before the sum and average rows and columns are added, matching the
      ' order in the handler above.
      If TestingMod_SumAndAverage Then
        If qtHold2.TableOperationsList.Count > 0 Then
          IQueryTableStyle.SetValue("TableOperationsBaseMDX", strMDX)
          Me.TableOperationsBaseMDX = strMDX

          strMDX = Me.AdditionalRowsAndColumnsCalculation(sender, e, qtHold2, strMDX)
        End If
      End If
      ' Executes the extended drill, with any added rows and columns.
      Me.LetsExecute(strMDX)
    End Sub

#End Region

#Region "Property Interface"

#End Region

  End Class

End Namespace
