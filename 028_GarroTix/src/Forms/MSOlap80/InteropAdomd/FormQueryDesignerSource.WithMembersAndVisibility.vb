Option Strict On
Option Explicit On


Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports MSOlap = Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Strings

Namespace Forms.MSOlap80.InteropAdomd


#If BetaVersion Or DebugVersion Then
    Partial Public Class FormQueryDesignerSource
#Else
    Partial Public Class FormQueryDesignerSource
#End If
        Inherits FormQueryResultsSource



#Region "With Member Extraction"

        Protected Sub ExtractWithMembers(ByRef MyWithMembers As QueryWithMembers, ByVal MyWithMdx As String)
            Dim i As Integer
            Dim bNextLine As Boolean
            Dim objOlapWith As QueryWithMember
            Dim strMdxArray() As String
            Dim TokenArr() As String
            Dim TokenStr As String
            Dim strMdxLine As String = ""
            TokenStr = ""
            Dim strWithMember As String
            Dim strWithSet As String

            Dim objException As Exception
            Dim lngArrayLimit As Integer

            If MyWithMembers Is Nothing Then
                MyWithMembers = New QueryWithMembers
            Else
                MyWithMembers.Clear()
            End If

            If MyWithMdx = "" Then

            Else
                Try
                    strMdxLine = MyWithMdx
                    strMdxLine = CommonRoutines.OptimizeMdxCommand(strMdxLine)
                    strMdxLine = Trim(Replace(strMdxLine, vbTab, "   "))
                    strMdxLine = CommonRoutines.OptimizeMdxCommand(strMdxLine)
                    TokenArr = New String() {"SET", "MEMBER", "CACHE", "CELL CALCULATION"}
                    strMdxArray = CommonRoutines.SplitStringByTokens(strMdxLine, TokenArr)
                    If Not strMdxArray Is Nothing Then

                        If strMdxArray.Length > 0 Then
                            lngArrayLimit = strMdxArray.GetUpperBound(0)

                            For i = strMdxArray.GetLowerBound(0) To lngArrayLimit

                                strMdxArray(i) = Replace(strMdxArray(i), "|", "")
                                strMdxArray(i) = CommonRoutines.OptimizeMdxCommand(strMdxArray(i))
                                bNextLine = False
                                If Not strMdxArray(i).Length > 0 Then
                                ElseIf InStr(strMdxArray(i), "MEMBER", vbTextCompare) = 1 Then
                                    TokenStr = String.Empty
                                    If (InStr(strMdxArray(i), "'", vbTextCompare)) > 0 Then
                                        TokenStr = strMdxArray(i).Substring(1, InStr(strMdxArray(i), "'", vbTextCompare))
                                        If TokenStr <> "" Then
                                            strWithMember = String.Empty
                                            strWithMember = If(InStr(TokenStr, "[") > 1, Mid(TokenStr, (InStr(TokenStr, "[") - 1), ((InStrRev(TokenStr, "]")) + 2 - InStr(TokenStr, "["))), m_GetUnbracketedWithName(TokenStr))
                                            If TokenStr.Contains("[Measures]") Then
                                                objOlapWith = New QueryWithMember
                                                objOlapWith.QueryWithType = QueryWithTypeEnum.Measure
                                                objOlapWith.Name = strWithMember.Trim
                                                objOlapWith.UniqueName = strWithMember.Trim
                                                objOlapWith.Expression = strMdxArray(i).Trim
                                                If Not InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) = 1 Then
                                                    objOlapWith.Expression = Mid(strMdxArray(i), 1, strMdxArray(i).Length - (InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) - 1))
                                                End If

                                                MyWithMembers.Add(objOlapWith, True)
                                            Else
                                                objOlapWith = New QueryWithMember
                                                objOlapWith.QueryWithType = QueryWithTypeEnum.CalculatedMember
                                                objOlapWith.Name = strWithMember.Trim
                                                objOlapWith.UniqueName = strWithMember.Trim
                                                objOlapWith.Expression = strMdxArray(i).Trim
                                                If Not InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) = 1 Then
                                                    objOlapWith.Expression = Mid(strMdxArray(i), 1, strMdxArray(i).Length - (InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) - 1))
                                                End If
                                                MyWithMembers.Add(objOlapWith, True)

                                            End If

                                        End If
                                    End If

                                ElseIf InStr(strMdxArray(i), "SET", vbTextCompare) = 1 Then
                                    TokenStr = String.Empty
                                    If (InStr(strMdxArray(i), "'", vbTextCompare)) > 0 Then
                                        TokenStr = strMdxArray(i).Substring(1, InStr(strMdxArray(i), "'", vbTextCompare))
                                        If TokenStr <> "" Then
                                            strWithSet = String.Empty
                                            strWithSet = If(InStr(TokenStr, "[") > 1, Mid(TokenStr, (InStr(TokenStr, "[") - 1), ((InStrRev(TokenStr, "]")) + 2 - InStr(TokenStr, "["))), m_GetUnbracketedWithName(TokenStr))
                                            objOlapWith = New QueryWithMember
                                            objOlapWith.QueryWithType = QueryWithTypeEnum.NamedSet
                                            objOlapWith.Name = strWithSet.Trim
                                            objOlapWith.UniqueName = strWithSet.Trim
                                            objOlapWith.Expression = strMdxArray(i).Trim
                                            If Not InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) = 1 Then
                                                objOlapWith.Expression = Mid(strMdxArray(i), 1, strMdxArray(i).Length - (InStr(StrReverse(strMdxArray(i).Trim), "'", vbTextCompare) - 1))
                                            End If
                                            MyWithMembers.Add(objOlapWith, True)
                                        End If
                                    End If

                                ElseIf InStr(strMdxArray(i), "CACHE", vbTextCompare) = 1 Then
                                    objOlapWith = New QueryWithMember
                                    objOlapWith.QueryWithType = QueryWithTypeEnum.Cache
                                    objOlapWith.Name = GuidHelper.GetGUID(False, True)
                                    objOlapWith.UniqueName = objOlapWith.Name
                                    objOlapWith.Expression = strMdxArray(i)
                                    MyWithMembers.Add(objOlapWith, True)

                                ElseIf InStr(strMdxArray(i), "CELL CALCULATION", vbTextCompare) = 1 Then
                                    objOlapWith = New QueryWithMember
                                    objOlapWith.QueryWithType = QueryWithTypeEnum.Cell
                                    objOlapWith.Name = GuidHelper.GetGUID(False, True)
                                    objOlapWith.UniqueName = objOlapWith.Name
                                    objOlapWith.Expression = strMdxArray(i)
                                    MyWithMembers.Add(objOlapWith, True)
                                End If


                            Next
                        End If
                    End If


                Catch ex As Exception
                    objException = ex
                End Try
            End If

        End Sub

        Private Function m_GetUnbracketedWithName(ByVal TokenStr As String) As String
            Dim strParts() As String = TokenStr.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If strParts.Length > 1 Then
                Return strParts(1)
            End If
            Return TokenStr.Trim
        End Function
#End Region
#Region "Overloaded Event Declarations"
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As Dimension)
        End Sub
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As Heirarchy)
        End Sub
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As LocalCalculatedMember)
        End Sub
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As LocalCalculatedSet)
        End Sub
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As Member)
        End Sub

        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As Level)
        End Sub
        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As CPMeasureGroup)
            If MyItem Is Nothing Then
            ElseIf MeasureDataSource.IsItemPresent(MyItem) Then
            Else
                MySender.menuOlapAddToMeasures.Enabled = True
                MySender.menuOlapAddToMeasures.Tag = MyItem
                MeasureDataSource.AllowDragDrop = True
            End If
        End Sub

        Protected Overridable Overloads Sub OnSelectedItem(ByVal MySender As QueryDesignerDimensionSource, ByRef MyItem As Measure)
            If MyItem Is Nothing Then
            ElseIf MeasureDataSource.IsItemPresent(MyItem) Then
            Else
                MySender.menuOlapAddToMeasures.Enabled = True
                MySender.menuOlapAddToMeasures.Tag = MyItem
                MeasureDataSource.AllowDragDrop = True
            End If
        End Sub
#End Region

        Private Sub mvarColumnDataSource_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarColumnDataSource.SizeChanged

        End Sub
        Private Sub m_RefreshFind()
            Dim objForm As Form
            For Each objForm In Application.OpenForms
                If TypeOf objForm Is FrmFind Then
                    CType(objForm, FrmFind).Find()
                End If
            Next
        End Sub

        Private Sub mvarStandardDimensionSource_UseDimensionMeasureCompatibilityChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarStandardDimensionSource.UseDimensionMeasureCompatibilityChanged, mvarTimeDimensionSource.UseDimensionMeasureCompatibilityChanged, mvarMeasureDimensionSource.UseDimensionMeasureCompatibilityChanged
            m_SetDimensionMeasureCompatibility()
        End Sub
        Public Sub m_SetDimensionMeasureCompatibility()
            If mvarQueryDesigner.UseDimensionMeasureCompatibility = True Then
                m_SetDimensionsVisibility(True)
                m_MakeMeasuresVisible(CType(mvarMeasureDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode))
                SetMeasureVisibilityByDimensionData()
                SetDimensionVisibilityByMeasureData()
            Else
                m_SetDimensionsVisibility(True)
                m_MakeMeasuresVisible(CType(mvarMeasureDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode))
            End If
            m_RefreshFind()
        End Sub
        Public Sub SetMeasureVisibilityByDimensionData()
            Dim ItmDimension As ListViewItem
            Dim ItmDimension2 As ListViewItem

            For Each ItmDimension In mvarRowDataSource.ListViewControl.Items
                SetMeasureVisibilityByDimension(CType(ItmDimension.Tag, IHierarchy).Heirarchy.Dimension)
            Next
            For Each ItmDimension2 In mvarColumnDataSource.ListViewControl.Items
                SetMeasureVisibilityByDimension(CType(ItmDimension2.Tag, IHierarchy).Heirarchy.Dimension)
            Next
        End Sub
        Public Sub SetDimensionVisibilityByMeasureData()
            Dim ItmMeasure As ListViewItem
            Dim ItmMeasure2 As ListViewItem
            Dim objCPMeasureGroup As CPMeasureGroup = Nothing
            Dim objMeasure As Measure
            Try
                For Each ItmMeasure In mvarMeasureDataSource.ListViewControl.Items
                    If TypeOf ItmMeasure.Tag Is CPMeasureGroup Then
                        objCPMeasureGroup = CType(ItmMeasure.Tag, CPMeasureGroup)
                    ElseIf TypeOf ItmMeasure.Tag Is Measure Then
                        objMeasure = CType(ItmMeasure.Tag, Measure)
                        If objMeasure.MeasureGroup.Name = "Default Group" Then
                            objCPMeasureGroup = objMeasure.Level.DefaultMeasureGroups(objMeasure.MeasureGroupName)
                        Else
                            objCPMeasureGroup = objMeasure.MeasureGroup
                        End If
                    End If
                    If objCPMeasureGroup Is Nothing = False Then
                        Me.SetDimensionVisibilityByMeasureGroup(CType(mvarStandardDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode), objCPMeasureGroup)
                        Me.SetDimensionVisibilityByMeasureGroup(CType(mvarTimeDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode), objCPMeasureGroup)
                    End If
                Next
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub
        Public Sub SetMeasureVisibilityByDimension(ByVal Dimension As Dimension)
            m_SetMeasureVisbilityByDimensionRecursive(CType(mvarMeasureDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode), Dimension)
            m_SetDimensionVisibilityByMeasureGroups()
            m_RefreshFind()
        End Sub
        Private Sub m_SetDimensionVisibilityByMeasureGroups()
            Dim objChildNode As System.Windows.Forms.TreeNode
            Dim objChildNode1 As System.Windows.Forms.TreeNode

            Dim objLst As New List(Of System.Windows.Forms.TreeNode)
            Dim objMeasureDimension As VisibilitySupportedNode
            Dim objLst1 As New List(Of System.Windows.Forms.TreeNode)
            Dim objMeasureDimension1 As VisibilitySupportedNode
            Dim objLocalName As String
            Dim objMeasure As Measure

            objMeasureDimension = CType(mvarStandardDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode)
            objMeasureDimension1 = CType(mvarTimeDimensionSource.TreeViewControl.Nodes(0), VisibilitySupportedNode)
            Try
                If Me.mvarMeasureDimensionSource.TreeViewControl.Nodes.Count > 0 Then
                    If Me.mvarMeasureDimensionSource.TreeViewControl.Nodes(0).Nodes.Count > 0 Then
                        Dim objMeasureGroup As CPMeasureGroup
                        For Each objChildNode In Me.mvarMeasureDimensionSource.TreeViewControl.Nodes(0).Nodes(0).Nodes
                            If (objChildNode.Tag) Is Nothing OrElse (objChildNode.Tag.GetType Is GetType(CPMeasureGroup)) = False Then
                                objLocalName = ""
                                If objChildNode.Tag IsNot Nothing AndAlso objChildNode.Tag.GetType Is GetType(Measure) Then
                                    objMeasure = CType(objChildNode.Tag, Measure)
                                    If objMeasure Is Nothing = False Then
                                        If objMeasure.MeasureGroup Is Nothing = False Then
                                            objMeasureGroup = objMeasure.MeasureGroup
                                        End If
                                    Else
                                        Exit For
                                    End If
                                Else
                                    Exit For
                                End If
                            Else
                                objMeasureGroup = CType(objChildNode.Tag, CPMeasureGroup)
                            End If
                            If objMeasureGroup Is Nothing OrElse objMeasureGroup.MeasureGroupType = MeasureGroupEnum.VirtualMeasureGroup Then
                            Else
                                If objMeasureGroup.Name <> "Default Group" Then
                                    For Each objChildNode1 In objMeasureDimension.AllNodes
                                        If CType(objChildNode1.Tag, Dimension).MeasureGroups.Contains(objMeasureGroup.Name) Then
                                            objLst.Add(objChildNode1)
                                        End If
                                    Next
                                    For Each objChildNode1 In objMeasureDimension1.AllNodes
                                        If CType(objChildNode1.Tag, Dimension).MeasureGroups.Contains(objMeasureGroup.Name) Then
                                            objLst1.Add(objChildNode1)
                                        End If
                                    Next


                                End If
                            End If

                        Next
                    End If
                End If
                For Each objChildNode In objMeasureDimension.AllNodes
                    objMeasureDimension.SetNodeVisibility(objChildNode, objLst.Contains(objChildNode))
                Next
                For Each objChildNode In objMeasureDimension1.AllNodes
                    objMeasureDimension1.SetNodeVisibility(objChildNode, objLst1.Contains(objChildNode))
                Next
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub
        Private Sub m_SetMeasureVisbilityByDimensionRecursive(ByVal Node As VisibilitySupportedNode, ByVal Dimension As Dimension)
            Me.mvarMeasureDimensionSource.TreeViewControl.BeginUpdate()
            Dim objLocalName As String
            Dim objMeasure As Measure
            For Each objChildNode As System.Windows.Forms.TreeNode In Node.AllNodes
                If TypeOf objChildNode.Tag Is Measure Then
                    objMeasure = CType(objChildNode.Tag, Measure)
                    If objMeasure.MeasureGroup.Name = "Default Group" Then
                        objLocalName = CType(objChildNode.Tag, Measure).MeasureGroupName
                    Else
                        objLocalName = objMeasure.MeasureGroup.Name
                    End If
                    If objLocalName <> "" Then
                        If objMeasure.IsCompatibileWithDimension(Dimension) = False Then
                            Node.SetNodeVisibility(objChildNode, False)
                        End If
                    End If
                ElseIf (TypeOf objChildNode Is VisibilitySupportedNode) Then
                    m_SetMeasureVisbilityByDimensionRecursive(CType(objChildNode, VisibilitySupportedNode), Dimension)
                End If
            Next
            Me.mvarMeasureDimensionSource.TreeViewControl.EndUpdate()
        End Sub
        Public Sub SetDimensionVisibilityByMeasureGroup(ByVal Node As VisibilitySupportedNode, ByVal MeasureGroup As CPMeasureGroup)
            Dim objListOfMeasuregroups As New List(Of MeasureGroup)
            Dim objMeasureGroup As MeasureGroup
            If MeasureGroup.Name = "Default Group" Then
                For Each objMeasureGroup In mvarQueryDesigner.Cube.MeasureGroups
                    objListOfMeasuregroups.Add(objMeasureGroup)
                Next
            Else
                objListOfMeasuregroups.Add(MeasureGroup.Cube.MeasureGroups(MeasureGroup.Name))
            End If
            Try
                For Each objChildNode As System.Windows.Forms.TreeNode In Node.AllNodes
                    For Each objMeasureGroup In objListOfMeasuregroups

                        If objMeasureGroup Is Nothing Then
                        ElseIf objMeasureGroup.Dimensions Is Nothing Then
                        Else
                            If objMeasureGroup.Dimensions.FindByDimensionName(CType(objChildNode.Tag, Dimension).Name) Is Nothing Then
                                Node.SetNodeVisibility(objChildNode, False)
                            End If
                        End If
                    Next
                Next
            Catch ex As Exception
                MessageBox.Show("Set dimension visibility" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            m_RefreshFind()
        End Sub

    End Class

End Namespace
