' Builds MDX set and tuple expressions from the items listed in the query designer's data source
' list view. CreateSetCommand walks the list for one hierarchy and turns each matching item into
' an MDX fragment. It joins the fragments, wraps them, and opens the calculated set editor with
' the result. UseTupleSetCommand needs at least two selected items across this list and the
' measure list. It calls CreateTupleSetCommand_UseTuple, which fills the shared TupleUn, TupleH,
' TupleMembers and TupleHierarchies fields, and then reads those fields to add a tuple-based
' CPMember to the list.
Imports System
Imports System.Math
Imports System.Collections
Imports GarroTix.Strings
Imports GarroTix.Common.Routines
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Windows.Forms
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region " Declares "
#End Region


#Region " Kreiranje Set komande "
    ''' <summary>
    ''' Collects one MDX fragment per list item belonging to MyHierarchy and joins them with ",|".
    ''' It wraps the result either in the hierarchy function MDX or in braces. It then optimises and
    ''' formats the text and opens DialogCalculatedSetEditor on it. MySource is not read here. Any
    ''' exception is caught by the outer Try and the method returns without opening the dialog.
    ''' </summary>
    Friend Sub CreateSetCommand(ByRef MySource As FormQueryDesignerSource, ByRef MyHierarchy As Heirarchy, Optional ByVal MyIncludeFunctionMdx As Boolean = True)

        Try

            Dim intCounter As Integer

            ' An empty list produces no set and no dialog.
            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

            Dim MyArrayList As New ArrayList

            Dim TmpSetCode As String = ""

            '########## Kreiranje Set-a
            For Each locLvi As ListViewItem In Me.ListViewControl.Items
                ' Each branch compares the tag's exact runtime type, so the first matching branch
                ' wins. A subclass of one of these types falls through to Case Else and is
                ' skipped.
                Select Case True
                    Case locLvi.Tag.GetType Is GetType(Level)
                        If DirectCast(locLvi.Tag, Level).HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            ' A level contributes all of its members, for example "[H].[L]"
                            ' becomes "[H].[L].AllMembers".
                            MyArrayList.Add(DirectCast(locLvi.Tag, Level).UniqueName & ".AllMembers")
                        End If
                    Case locLvi.Tag.GetType Is GetType(Member)
                        If DirectCast(locLvi.Tag, Member).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            MyArrayList.Add(DirectCast(locLvi.Tag, Member).UniqueName)
                        End If
                    Case locLvi.Tag.GetType Is GetType(CPMember)
                        ' A CPMember has no own level here, so its hierarchy is reached through
                        ' its parent member's level.
                        If DirectCast(locLvi.Tag, CPMember).Parent.Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            MyArrayList.Add(DirectCast(locLvi.Tag, CPMember).UniqueName)
                        End If
                    Case locLvi.Tag.GetType Is GetType(CPLevel)
                        If DirectCast(locLvi.Tag, CPLevel).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            MyArrayList.Add(DirectCast(locLvi.Tag, CPLevel).UniqueName)
                        End If
                    Case locLvi.Tag.GetType Is GetType(RangeMember)
                        If DirectCast(locLvi.Tag, RangeMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            Dim locRngMem As RangeMember = DirectCast(locLvi.Tag, RangeMember)
                            If locRngMem.CPParallelPeriods.Count > 0 Then
                                ' The parallel periods are cloned before any MDX is generated, so
                                ' the original set can be put back afterwards.
                                Dim _locTempCplTmp As CPParallelPeriods = locRngMem.CPParallelPeriods.Clone()
                                If locRngMem.CPParallelPeriodOption = CPParallelPeriod.CPOption.PPWithMemberExpressionOnly Then
                                    MyArrayList.Add(locRngMem.PPWithMemberExpression1Only)
                                Else
                                    MyArrayList.Add(locRngMem.GetParallelPeriodsMdx(True, True))
                                End If
                                ' If the count did not change while the MDX was built, the
                                ' member's collection is replaced by the snapshot taken before the
                                ' call.
                                If locRngMem.CPParallelPeriods.Count = _locTempCplTmp.Count Then locRngMem.CPParallelPeriods = _locTempCplTmp
                            Else
                                If locRngMem.DefaultAction = CPParallelPeriod.CPOption.PPWithMemberExpressionOnly Then
                                    MyArrayList.Add(locRngMem.WithMemberExpressionOnly)
                                Else
                                    MyArrayList.Add(locRngMem.UniqueName)
                                End If
                            End If
                        End If
                    Case locLvi.Tag.GetType Is GetType(TimeMember)
                        If DirectCast(locLvi.Tag, TimeMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            Dim locTimeMember As TimeMember = DirectCast(locLvi.Tag, TimeMember)

                            ' When both parallel periods and periods-to-date exist, one combined
                            ' expression comes from GetMdx. Otherwise each kind present adds its
                            ' own entry, so a time member can add zero, one or two fragments.
                            If locTimeMember.CPParallelPeriods.Count > 0 AndAlso locTimeMember.CPPeriodsToDates.Count > 0 Then
                                Dim _locTempCplTmp As CPParallelPeriods = locTimeMember.CPParallelPeriods.Clone
                                If locTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.PPWithMemberExpressionOnly Then
                                    MyArrayList.Add(locTimeMember.PPWithMemberExpression1Only)
                                Else
                                    MyArrayList.Add(locTimeMember.GetMdx(False, True))
                                End If
                                If locTimeMember.CPParallelPeriods.Count = _locTempCplTmp.Count Then locTimeMember.CPParallelPeriods = _locTempCplTmp
                            Else
                                If locTimeMember.CPParallelPeriods.Count > 0 Then
                                    Dim _locTempCplTmp As CPParallelPeriods = locTimeMember.CPParallelPeriods.Clone
                                    If locTimeMember.CPParallelPeriodOption = CPParallelPeriod.CPOption.PPWithMemberExpressionOnly Then
                                        MyArrayList.Add(locTimeMember.PPWithMemberExpression1Only)
                                    Else
                                        MyArrayList.Add(locTimeMember.GetParallelPeriodsMdx(True, True))
                                    End If
                                    If locTimeMember.CPParallelPeriods.Count = _locTempCplTmp.Count Then locTimeMember.CPParallelPeriods = _locTempCplTmp
                                End If

                                If locTimeMember.CPPeriodsToDates.Count > 0 Then
                                    If locTimeMember.DefaultAction = CPParallelPeriod.CPOption.PPWithMemberExpressionOnly Then
                                        MyArrayList.Add(locTimeMember.PTDWithMemberExpressionOnly)
                                    Else
                                        MyArrayList.Add(locTimeMember.GetPeriodsToDateMdx(False))
                                    End If
                                End If
                            End If
                        End If
                    Case locLvi.Tag.GetType Is GetType(LocalCalculatedMember)
                        If DirectCast(locLvi.Tag, LocalCalculatedMember).Level.HierarchyUniqueName.Equals(MyHierarchy.UniqueName) Then
                            Dim locLcm As LocalCalculatedMember = DirectCast(locLvi.Tag, LocalCalculatedMember)
                            ' Calculated members or sets with an empty expression add nothing.
                            If Not locLcm.Expression = "" Then
                                MyArrayList.Add(locLcm.Expression)
                            End If
                        End If
                    Case locLvi.Tag.GetType Is GetType(LocalCalculatedSet)
                        ' The set's hierarchy is cast to BaseObject to read its UniqueName for the
                        ' comparison.
                        If DirectCast(DirectCast(locLvi.Tag, LocalCalculatedSet).Heirarchy, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName.Equals(MyHierarchy.UniqueName) Then
                            Dim locLcs As LocalCalculatedSet = DirectCast(locLvi.Tag, LocalCalculatedSet)
                            If Not locLcs.Expression = "" Then
                                MyArrayList.Add(locLcs.Expression)
                            End If
                        End If
                    Case locLvi.Tag.GetType Is GetType(NamedSet)
                        Dim locNS As NamedSet = DirectCast(locLvi.Tag, NamedSet)
                        Dim blnFound As Boolean = False
                        Dim locSetCode As String = ""
                        If locNS.Heirarchies.Count > 0 Then
                            For Each locH As Heirarchy In locNS.Heirarchies
                                ' Unlike the other branches, this match ignores case and checks
                                ' every hierarchy the named set spans. A named set with no
                                ' hierarchies is never matched.
                                If locH.UniqueName.ToUpper.Equals(MyHierarchy.UniqueName.ToUpper) Then blnFound = True
                            Next

                        End If
                        If Not blnFound Then Continue For

                        Dim intHierarchyCount As Integer = locNS.Heirarchies.Count

                        ' A single-hierarchy set is used as it is, minus dimension properties. A
                        ' multi-hierarchy set is narrowed with Extract, giving
                        ' "Extract|(|<set>|,|<hierarchy>|)|".
                        If intHierarchyCount = 1 Then
                            locSetCode = NoDimensionPropertiesString(locNS.SetExpression)
                        ElseIf intHierarchyCount > 1 Then
                            locSetCode += "Extract|"
                            locSetCode += "(|"
                            locSetCode += NoDimensionPropertiesString(locNS.SetExpression) & "|"
                            locSetCode += ",|"
                            locSetCode += MyHierarchy.UniqueName & "|"
                            locSetCode += ")|"
                        End If

                        If locSetCode <> "" Then MyArrayList.Add(locSetCode)
                    ' Tags of any other type contribute nothing.
                    Case Else
                        Continue For
                End Select
            Next
            ' If no item belonged to the hierarchy, no dialog is shown.
            If MyArrayList.Count <= 0 Then Exit Sub

            ' Fragments are joined in list order. For example, "[H].[L].AllMembers" and "[H].[M]"
            ' give "[H].[L].AllMembers,|[H].[M]".
            For intCounter = 0 To MyArrayList.Count - 1
                If TmpSetCode <> "" Then TmpSetCode &= ",|"
                TmpSetCode &= MyArrayList(intCounter)
            Next

            Dim HFM As String = ""
            ' With MyIncludeFunctionMdx False, HFM stays empty and the brace rule below always
            ' applies.
            If MyIncludeFunctionMdx Then
                HFM = GetCPHierarchyFunctionMdx(MyHierarchy, TmpSetCode)
            End If
            ' Braces are added when no hierarchy function wraps the code and it has several items or
            ' does not already start with "{". For example, "A,|B" becomes "{|A,|B|}".
            If (InStr(TmpSetCode.Trim, "{") <> 1 OrElse MyArrayList.Count > 1) AndAlso HFM = "" Then
                TmpSetCode = "{|" & TmpSetCode & "|}"
            End If
            ' A non-empty hierarchy function result replaces the joined code entirely.
            If HFM <> "" Then TmpSetCode = HFM

            TmpSetCode = CommonRoutines.OptimizeMdxCommand(TmpSetCode)

            TmpSetCode = CommonRoutines.FormatMdxSyntax(TmpSetCode)

            ' If optimising and formatting leave nothing, the editor is not opened.
            If TmpSetCode = "" Then Exit Sub

            Dim rValue As LocalCalculatedSet = Nothing
            ' The editor starts with the name "<hierarchy name>.Set" and the formatted code.
            Dim rDialog As New DialogCalculatedSetEditor(MyHierarchy, MyHierarchy.Name & ".Set", TmpSetCode)
            rDialog.ImageList16 = Me.ImageList16
            rDialog.ImageList16Olap = Me.ImageList16Olap
            rDialog.InitialiseControlState()
#Region " Set Designer = True for special mdx sintax "
            rDialog.IsItDesignerCall = True
#End Region
            ' The dialog is modal under the parent form when one is set, and otherwise under this
            ' control. Afterwards the owner is brought back to the front.
            If Not Me.CPParentForm Is Nothing Then
                rDialog.ShowDialog(Me.CPParentForm)
                rDialog.SendToBack()
                Me.CPParentForm.BringToFront()
            Else
                rDialog.ShowDialog(Me)
                rDialog.SendToBack()
                Me.BringToFront()
            End If

            ' The edited set is read only when the user confirmed the dialog.
            If Not rDialog Is Nothing AndAlso rDialog.DialogOk Then
                rValue = rDialog.LocalCalculatedSet
            End If

            ' The dialog is closed and disposed here because ShowDialog does not dispose it.
            rDialog.Close()
            rDialog.Dispose()
            rDialog = Nothing


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Event handler that turns the current selection into a tuple set item. The sender must be a
    ''' FormQueryDesignerSource. If the cast fails, the exception is caught, locSource stays Nothing
    ''' and the handler returns.
    ''' </summary>
    Friend Sub UseTupleSetCommand(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim TmpSetCode As String = ""
        Dim TupleCaption As String = ""
        Dim locSource As FormQueryDesignerSource

        Try
            If sender Is Nothing Then Exit Sub
            locSource = DirectCast(sender, FormQueryDesignerSource)
        Catch ex As Exception
        End Try
        If locSource Is Nothing Then Exit Sub

        Dim MyTupleMembers As New CPStrings
        Dim MyTupleHierarchies As New CPStrings

        Dim IsMeasureInRow As Boolean = False
        If Not locSource Is Nothing AndAlso locSource.IsMeasureInRow Then IsMeasureInRow = True

        Dim _locTmpListView As ListView
        Dim _locTupleIsPossible As Boolean = False
        Dim _locTupleMembersCount As Boolean = False
        ' Measures selected in the source form's measure list count toward the selection alongside
        ' this list's items.
        _locTmpListView = locSource.MeasureDataSource.ListViewControl

        If Not Me.ListViewControl Is Nothing AndAlso _
            Not Me.ListViewControl.SelectedItems Is Nothing AndAlso _
            Not _locTmpListView.SelectedItems Is Nothing Then

            ' A tuple needs at least two selected items in total across both lists. For example,
            ' one member here plus one measure there passes.
            If (Me.ListViewControl.SelectedItems.Count + _locTmpListView.SelectedItems.Count) > 1 Then
                'ok
            Else
                Me.TupleError("MaloSelektiranihMembera")
                Exit Sub
            End If
        Else
            Me.TupleError("MaloSelektiranihMembera")
            Exit Sub
        End If


        ' This call fills TupleUn, TupleH, TupleMembers and TupleHierarchies. When it returns
        ' early, those fields stay empty and the check below skips the rest.
        Me.CreateTupleSetCommand_UseTuple(locSource)

        If Me.TupleH = "" Or Me.TupleUn = "" Or Me.TupleC = "" Then

        Else
            TupleCaption = "XE"
            ' The caption is TupleC without its last character, in parentheses. For example,
            ' "abc," becomes "(abc)".
            TupleCaption = "(" & Me.TupleC.Substring(0, Me.TupleC.Length - 1) & ")"
            Try
                Select Case True
                    ' Only a Member as the first selected item leads to an added tuple. A CPMember
                    ' selection matches the next branch, which does nothing.
                    Case Me.ListViewControl.SelectedItems(0).Tag.GetType Is GetType(Member)
                        Try
                            Dim BaseMember As Member = Me.ListViewControl.SelectedItems(0).Tag
                            ' Two CPMembers wrap the same base member. The first uses the
                            ' with-member expression option and the second the set expression
                            ' option. The second is attached as the first's MCPBaseElement.
                            Dim _locCPMember As New CPMember(BaseMember, True, True)
                            _locCPMember.CPMemberOption = CPMember.CPOption.PPWithMemberExpressionOnly
                            Dim _locCPMember_2 As New CPMember(BaseMember, True, True)
                            _locCPMember_2.CPMemberOption = CPMember.CPOption.PPWithSetExpressionOnly

                            ' This rewrites the shared TupleUn field itself, so it holds the
                            ' parenthesised form from here on.
                            Me.TupleUn = "(" & Me.TupleUn & ")"

                            _locCPMember.TupleMembersStrings = Me.TupleMembers
                            _locCPMember.TupleHierarchiesStrings = Me.TupleHierarchies
                            _locCPMember.TupleMembersUN = Me.TupleUn
                            _locCPMember.TupleHierarchiesCount = Me.TupleHierarchies.Count

                            _locCPMember.TupleCaption = TupleCaption
                            _locCPMember.TupleHierarchiesUN = Me.TupleH

                            ' ItemPresent starts True, so an empty or Nothing unique name also
                            ' stops the add. Otherwise a unique name already in the list prevents
                            ' a duplicate.
                            Dim ItemPresent As Boolean = True
                            If Not _locCPMember.UniqueName = "" AndAlso _
            Not _locCPMember.UniqueName Is Nothing Then
                                ItemPresent = Me.IsItemPresent("", _locCPMember.UniqueName)
                            End If

                            If ItemPresent Then Exit Sub

                            _locCPMember.MCPBaseElement = _locCPMember_2
                            Dim _locLVI As System.Windows.Forms.ListViewItem
                            ' Time-dimension tuples get the time set icon; all others get the
                            ' plain set icon.
                            If _locCPMember.Heirarchy.DimensionType = DimensionTypeEnum.TimeDimension Then
                                _locLVI = Me.AddListItem(_locCPMember.Caption, _locCPMember, UVdmViewImageIndex.TimeSet)
                            Else
                                _locLVI = Me.AddListItem(_locCPMember.Caption, _locCPMember, UVdmViewImageIndex.Set)
                            End If
                            Me.ListViewControl.Refresh()
                            ' Listeners are told the query code changed so the query can be
                            ' rebuilt with the new item.
                            RaiseEvent PropertyChanged(Me, PropertyEnum.QueryCode, Nothing)

                        Catch ex As Exception
                        End Try
                    Case Me.ListViewControl.SelectedItems(0).Tag.GetType Is GetType(CPMember)
                End Select
            Catch ex As Exception
            End Try
        End If

    End Sub

#Region "Temp"
    ''' <summary>
    ''' Resets the shared tuple fields and then visits the hierarchies in mvarOrganizeDimensions
    ''' order. For each one it asks GetTupleCommand_UseTuple for that hierarchy's part. Hierarchy
    ''' names are joined with "||" into TupleH and the parts with "," into TupleUn. For example,
    ''' parts "p1" and "p2" give "p1,p2".
    ''' </summary>
    Private Sub CreateTupleSetCommand_UseTuple(ByRef MySource As FormQueryDesignerSource)

        Try

            Dim intCounter As Integer

            TupleUn = ""
            TupleH = ""
            TupleC = ""
            TupleMembers = New CPStrings
            TupleHierarchies = New CPStrings

            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

            ' The tuple fields are reset above, so these two exits leave them empty.
            If mvarOrganizeDimensions.Count <= 0 Then Exit Sub

            Dim HeirarchiesString, MeasuresString As String
            HeirarchiesString = ""
            MeasuresString = ""
            Dim MyArrayList As New ArrayList

            Dim TmpSetCode As String = ""
            For intCounter = 0 To mvarOrganizeDimensions.Count - 1
                Dim MyHierarchy As Heirarchy = Nothing
                ' Names the cube cannot resolve are skipped rather than stopping the loop.
                MyHierarchy = Me.Cube.HeirarchyFromUniqueName(mvarOrganizeDimensions(intCounter))

                If Not MyHierarchy Is Nothing Then
                    TmpSetCode = ""
                    TmpSetCode = Me.GetTupleCommand_UseTuple(MySource, MyHierarchy)
                    If TmpSetCode <> "" Then
                        MyArrayList.Add(TmpSetCode)
                        If HeirarchiesString <> "" Then HeirarchiesString += "||"
                        HeirarchiesString += mvarOrganizeDimensions(intCounter)

                    Else
                        ' One hierarchy with no tuple part abandons the whole tuple, leaving
                        ' TupleH and TupleUn empty.
                        Exit Sub
                    End If
                End If
            Next

            Me.TupleH = HeirarchiesString
            Dim MeasuresSTR As String = ""

            For Each MyItem As String In MyArrayList
                MeasuresSTR = MeasuresSTR & MyItem & ","
            Next
            ' This drops the trailing comma. If no hierarchy resolved, the string is empty and
            ' Substring throws. The catch then leaves TupleUn empty, so the caller adds nothing.
            MeasuresSTR = MeasuresSTR.Substring(0, MeasuresSTR.Length - 1)
            Me.TupleUn = MeasuresSTR


        Catch ex As Exception
        End Try
    End Sub
#End Region


#End Region

End Class
End Namespace
