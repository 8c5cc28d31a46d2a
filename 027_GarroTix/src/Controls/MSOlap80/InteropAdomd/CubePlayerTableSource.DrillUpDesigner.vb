' Handles the drill-up commands of the cube player table's context menu. Each handler reads the
' clicked ToolStripMenuItem's Tag, which holds either a parsed grid member or an ADOMD member, and
' finds that member's axis and hierarchy. It then asks QueryTableResult for drill-up MDX fragments
' for that axis and passes the member name, level and axis token to DesignerCommandClick as
' "DUMember" or "DUSet". The set handler also leaves a new QueryHistory in mvarQueryInternalBase,
' while the member handler clears that field first.
Imports C1.Win.C1FlexGrid

Imports GarroTix.CP3.Expressions
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Strings
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Designers.Formatters

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerDimensions

Namespace Controls.MSOlap80.InteropAdomd
#Region " tableolapsource "

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region " Drill Events "

    ''' <summary>
    ''' Drills up one member. The Tag's runtime type picks how the hierarchy and axis are found, and
    ''' the member's unique name becomes previousName for DesignerCommandClick. Any Tag that is not
    ''' one of the two handled types still reaches DesignerCommandClick, with an empty name, a
    ''' Nothing level and an empty axis token.
    ''' </summary>
    Private Sub DrillUpMemberDesigner(ByVal sender As Object, ByVal e As EventArgs)
        Dim previousName As String = ""
        Dim moqlString As String = ""
        Dim currentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        ' "GetType Is" compares exact types, so a subclass of ToolStripMenuItem makes the handler
        ' do nothing. A Nothing Tag is rejected here too.
        If (Not sender Is Nothing) AndAlso sender.GetType Is GetType(ToolStripMenuItem) Then
            Dim tmi As ToolStripMenuItem = sender
            If Not tmi Is Nothing AndAlso Not tmi.Tag Is Nothing Then

                Dim aryString As String = ""

                ' Clears any pending internal history, so DesignerCommandClick runs for this
                ' command with no QueryHistory attached.
                If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                Dim parserMember As QueryTableParserMember = Nothing
                Dim querygraphcommand As String = ""
                ' Select Case True runs the first branch whose type test is true. The tests
                ' compare exact runtime types of the Tag.
                Select Case True
                    Case tmi.Tag.GetType Is GetType(QueryTableParserMember)
                        parserMember = tmi.Tag
                        ' On this path currentLevel is never assigned, so DesignerCommandClick
                        ' receives Nothing as the level. The hierarchy comes from
                        ' parserMember.Level instead.
                        previousName = parserMember.UniqueName
                        If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                        ' An axis value other than Row or Column matches no case and leaves
                        ' moqlString, aryString and querygraphcommand empty.
                        Select Case parserMember.TableAxisIndex
                            Case TableAxisIndexEnum.Row

                                Dim stringList As New CPStrings
                                ' Passes True when collecting the hierarchy names already placed
                                ' on the row axis. The same list is then handed to
                                ' GetInsertDimensionMdx.
                                Me.QueryTableResult.ExtractRowDimensions(stringList, True)
                                ' Looks up the row axis object by the enum's integer value and
                                ' asks it for the drill-up set expression. It passes the hierarchy
                                ' and member unique names plus a fixed argument of 2.
                                moqlString = Me.QueryTableResult.QueryAxisObjects.Item(CInt(TableAxisIndexEnum.Row)).GetDrillUpMemberString(parserMember.HierarchyUniqueName, parserMember.UniqueName, 2)
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(parserMember.Level.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Row, True, True)
                                ' "Row" and "Col" are the axis tokens that DesignerCommandClick
                                ' receives as its querygraphcommand argument.
                                querygraphcommand = "Row"

                            Case TableAxisIndexEnum.Column

                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractColumnDimensions(stringList, True)
                                moqlString = Me.QueryTableResult.QueryAxisObjects.Item(CInt(TableAxisIndexEnum.Column)).GetDrillUpMemberString(parserMember.HierarchyUniqueName, parserMember.UniqueName, 2)
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(parserMember.Level.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Column, True, True)
                                querygraphcommand = "Col"

                        End Select

                    ' An ADOMD member carries no axis or level of its own, so both are looked up
                    ' from the current cube and the grid.
                    Case tmi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                        Dim mbr As Microsoft.AnalysisServices.AdomdClient.Member = tmi.Tag
                        previousName = mbr.UniqueName
                        If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                        currentLevel = Nothing
                        ' Looks up the level by the member's LevelName. If the lookup fails, the
                        ' handler returns before any command is issued.
                        currentLevel = Me.mvarCurrentCube.LevelFromUniqueName(mbr.LevelName)
                        If currentLevel Is Nothing Then
                            Return
                        End If

                        ' The axis is found by GetTableAxisIndex from the member itself rather
                        ' than read from the Tag.
                        Select Case Me.GetTableAxisIndex(mbr)
                            Case TableAxisIndexEnum.Row

                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractRowDimensions(stringList, True)
                                moqlString = Me.QueryTableResult.QueryAxisObjects.Item(CInt(TableAxisIndexEnum.Row)).GetDrillUpMemberString(currentLevel.Heirarchy.UniqueName, mbr.UniqueName, 2)
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(currentLevel.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Row, True, True)
                                querygraphcommand = "Row"

                            Case TableAxisIndexEnum.Column

                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractColumnDimensions(stringList, True)
                                moqlString = Me.QueryTableResult.QueryAxisObjects.Item(CInt(TableAxisIndexEnum.Column)).GetDrillUpMemberString(currentLevel.Heirarchy.UniqueName, mbr.UniqueName, 2)
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(currentLevel.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Column, True, True)
                                querygraphcommand = "Col"

                        End Select

                End Select

                ' Only exceptions raised inside DesignerCommandClick are caught here and sent to
                ' Orion.Utility.E. Failures while building the strings above are not caught.
                Try
                    ' "10" is passed through unchanged as a fixed argument. previousName carries
                    ' the member's unique name, and currentLevel is Nothing unless the ADOMD
                    ' branch found a level.
                    Me.DesignerCommandClick(sender, Nothing, "DUMember", True, previousName, currentLevel, "10", querygraphcommand, Nothing, Nothing)
                Catch ex As Exception
                    Orion.Utility.E(ex)
                End Try

            End If
        End If
    End Sub


    ''' <summary>
    ''' Drills up to the member's parent as a set. It builds a QueryHistory labelled with the member
    ''' before issuing the "DUSet" command.
    ''' </summary>
    Private Sub DrillUpSetDesigner(ByVal sender As Object, ByVal e As EventArgs)
        Dim aryString As String = ""
        Dim moqlString As String = ""
        ' Starts as "Row", so an unmatched axis still sends "Row". Only the Column branches change
        ' it to "Col".
        Dim querygraphcommand As String = "Row"
        Dim currentLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        Dim previousName As String = ""
        If (Not sender Is Nothing) AndAlso sender.GetType Is GetType(ToolStripMenuItem) Then
            Dim tmi As ToolStripMenuItem = sender
            If Not tmi Is Nothing AndAlso Not tmi.Tag Is Nothing Then

                Select Case True
                    Case tmi.Tag.GetType Is GetType(QueryTableParserMember)

                        Dim mbr As QueryTableParserMember = tmi.Tag
                        previousName = mbr.UniqueName
                        If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing

                        ' The new history hangs off the parent of mvarQueryHistories and is typed
                        ' DrillDownUpSet. FriendlyName wraps the caption, so a caption of
                        ' "Seattle" gives "DU Set ( Seattle )".
                        Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownUpSet)
                        Me.mvarQueryInternalBase.ShortName = mbr.Caption
                        Me.mvarQueryInternalBase.ItemUniqueName = mbr.UniqueName
                        Me.mvarQueryInternalBase.FriendlyName = "DU Set ( " + Me.mvarQueryInternalBase.ShortName + " )"


                        Select Case mbr.TableAxisIndex
                            Case TableAxisIndexEnum.Row
                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractRowDimensions(stringList, True)
                                ' The set is the parent of the member, written as a plain MDX
                                ' suffix. For example, "[Geo].[USA].[WA]" becomes
                                ' "[Geo].[USA].[WA].Parent".
                                moqlString = mbr.UniqueName + ".Parent"
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(mbr.Level.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Row, True, True)
                            Case TableAxisIndexEnum.Column
                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractColumnDimensions(stringList, True)
                                moqlString = mbr.UniqueName + ".Parent"
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(mbr.Level.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Column, True, True)
                                querygraphcommand = "Col"
                        End Select

                    Case tmi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Dim mbr As Microsoft.AnalysisServices.AdomdClient.Member = tmi.Tag
                        previousName = mbr.UniqueName
                        If Not Me.mvarQueryInternalBase Is Nothing Then Me.mvarQueryInternalBase = Nothing
                        ' The history is created before the level lookup below. If that lookup
                        ' returns Nothing, the method exits but mvarQueryInternalBase still holds
                        ' this new history.
                        Me.mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownUpSet)
                        Me.mvarQueryInternalBase.ShortName = mbr.Caption
                        Me.mvarQueryInternalBase.ItemUniqueName = mbr.UniqueName
                        Me.mvarQueryInternalBase.FriendlyName = "DU Set ( " + Me.mvarQueryInternalBase.ShortName + " )"



                        currentLevel = Me.mvarCurrentCube.LevelFromUniqueName(mbr.LevelName)
                        If currentLevel Is Nothing Then
                            Return
                        End If

                        Select Case Me.GetTableAxisIndex(mbr)
                            Case TableAxisIndexEnum.Row
                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractRowDimensions(stringList, True)
                                moqlString = mbr.UniqueName + ".Parent"
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(currentLevel.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Row, True, True)
                            Case TableAxisIndexEnum.Column
                                Dim stringList As New CPStrings
                                Me.QueryTableResult.ExtractColumnDimensions(stringList, True)
                                moqlString = mbr.UniqueName + ".Parent"
                                aryString = Me.QueryTableResult.GetInsertDimensionMdx(currentLevel.Heirarchy, stringList, moqlString, "", TableAxisIndexEnum.Column, True, True)
                                querygraphcommand = "Col"
                        End Select
                End Select

                Try
                    ' Uses the same argument layout as the member handler, with "DUSet" as the
                    ' command name. The history built above stays in mvarQueryInternalBase during
                    ' the call.
                    Me.DesignerCommandClick(sender, Nothing, "DUSet", True, previousName, currentLevel, "10", querygraphcommand, Nothing, Nothing)
                Catch ex As Exception
                    Orion.Utility.E(ex)
                End Try
            End If
        End If
    End Sub

#End Region

End Class


#End Region

End Namespace
