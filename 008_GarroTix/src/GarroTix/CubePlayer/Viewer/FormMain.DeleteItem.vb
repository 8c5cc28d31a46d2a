' Closes the docked document windows that belong to a solution item being removed, with one
' DeleteItem overload per item type. Each overload walks DockingManager.Documents, takes the
' object stored in each window's Tag and derives a key from it: its own ObjectID, the ObjectID of
' its Project, Solution or Parent, or item names for dashboards and parameters. The key is
' compared with the item passed in. Matches are gathered in a first loop and closed through
' DeleteDocument in a second, so the Documents collection is not changed while it is enumerated.
' IsDocumentOpenend reuses the editor matching but only reports a match, and the dashboard-group
' overload edits a dashboard window instead of closing it.
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility.Xml
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Utility.Documents
Imports GarroTix.Connectors.MSOlap80.Definitions
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart3D
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Connectors.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Connectors.Orion.Controls
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Controls
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Orion
Imports GarroTix.Utility
Imports GarroTix.Common
Imports GarroTix.Common.Diagnostic
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.HTML
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.EmbeddedExceptions
Imports GarroTix.Portal

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization
    Implements IApplication
    Implements IParticle

    ''' <summary>
    ''' The QueryDashBoard overload sets this to True just before each of its DeleteDocument calls.
    ''' </summary>
    Friend FireEvents As Boolean

    ''' <summary>
    ''' Closes every window whose tagged QueryDesigner, QueryEditor, QueryHistory or QueryParameter
    ''' belongs to this project, compared by the project's ObjectID.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.Project)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        ' The overload stops before the loop when there is no item, no active document or no
        ' documents. If windows are open but none is active, nothing is closed.
        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                Dim CurrentClass As Type = myForm.Tag.GetType
                ' Each Case uses an exact type test (GetType Is), so a Tag whose type derives from
                ' one of these classes takes no branch and its window is not matched.
                Select Case True
                    Case CurrentClass Is GetType(Solutions.QueryDesigner)
                        ' Project is cast to BaseObject to read ObjectID, so the ID compared is
                        ' the owning project's, not the designer's.
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryDesigner).Project, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryEditor)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryEditor).Project, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryHistory)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Project, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryParameter)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryParameter).Project, Solutions.BaseObject).ObjectID
                End Select
            End If
            ' Equals is called on MyItem.ObjectID, so the item's ObjectID must not be Nothing or
            ' this line throws.
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If
        Next


        ' Closing happens in this second pass over the collected windows, after enumeration of
        ' DockingManager.Documents has finished.
        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            ' Refresh runs once after all matching windows are closed, and only when at least one
            ' window was closed.
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Same as the Project overload, but the key is the Solution each tagged item belongs to.
    ''' Closing a solution therefore closes the designer, editor, history and parameter windows of
    ''' all of its projects.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.Solution)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                Dim CurrentClass As Type = myForm.Tag.GetType
                Select Case True
                    Case CurrentClass Is GetType(Solutions.QueryDesigner)
                        ' The Solution member of the tagged object is cast to BaseObject to reach
                        ' ObjectID.
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryDesigner).Solution, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryEditor)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryEditor).Solution, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryHistory)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Solution, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryParameter)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryParameter).Solution, Solutions.BaseObject).ObjectID
                End Select
            End If
            ' Matching is by ObjectID only, so a window from another solution that happens to
            ' share the ID would also be closed.
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If
        Next

        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Closes the designer's own window, matched by the designer's ObjectID, plus every history and
    ''' parameter window whose Parent is this designer. QueryEditor windows are not considered here.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryDesigner)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                Dim CurrentClass As Type = myForm.Tag.GetType
                Select Case True
                    Case CurrentClass Is GetType(Solutions.QueryDesigner)
                        ' A designer window matches on its own ObjectID, while the two cases below
                        ' match children through their Parent.
                        myBaseItemID = CType(myForm.Tag, Solutions.QueryDesigner).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryHistory)
                        ' Parent is cast to BaseObject to read ObjectID. A history tagged under a
                        ' different designer yields that designer's ID and is skipped.
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Parent, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryParameter)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryParameter).Parent, Solutions.BaseObject).ObjectID
                End Select

            End If
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If

        Next


        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Uses the same matching as the QueryEditor DeleteItem overload but closes nothing. It returns
    ''' True when the editor's own window or any of its history or parameter windows is open.
    ''' </summary>
    Friend Function IsDocumentOpenend(ByRef MyItem As Solutions.QueryEditor) As Boolean

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Return False
        End If
        ' False is returned when no document is active, even if windows for the editor exist.
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Return False
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Return False
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then

                Dim CurrentClass As Type = myForm.Tag.GetType
                Select Case True
                    Case CurrentClass Is GetType(Solutions.QueryEditor)
                        myBaseItemID = CType(myForm.Tag, Solutions.QueryEditor).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryHistory)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Parent, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryParameter)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryParameter).Parent, Solutions.BaseObject).ObjectID
                End Select

            End If
            ' The loop collects every match rather than stopping at the first, so the result
            ' depends only on whether the count is above zero.
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If

        Next

        ' For example, one open history window whose Parent is the editor gives a count of 1 and a
        ' result of True.
        Return (myList.Count > 0)

    End Function

    ''' <summary>
    ''' Closes the editor's own window plus every history and parameter window whose Parent has the
    ''' editor's ObjectID.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryEditor)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                Dim CurrentClass As Type = myForm.Tag.GetType
                Select Case True
                    Case CurrentClass Is GetType(Solutions.QueryEditor)
                        myBaseItemID = CType(myForm.Tag, Solutions.QueryEditor).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryHistory)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Parent, Solutions.BaseObject).ObjectID
                    Case CurrentClass Is GetType(Solutions.QueryParameter)
                        myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryParameter).Parent, Solutions.BaseObject).ObjectID
                End Select

            End If
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If

        Next


        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Closes only windows tagged with exactly this QueryHistory, compared by its own ObjectID.
    ''' Parameter windows and other histories of the same parent stay open.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryHistory)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                If myForm.Tag.GetType Is GetType(Solutions.QueryHistory) = True Then
                    myBaseItemID = CType(myForm.Tag, Solutions.QueryHistory).ObjectID
                End If
            End If
            If MyItem.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If

        Next


        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Closes every history window whose parent matches the parent of this collection, so all
    ''' histories of one query close together.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryHistories)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        If MyItem Is Nothing Then
            Exit Sub
        End If
        ' MyItem.Parent is read in the loop below, so a collection without a parent exits here.
        If MyItem.Parent Is Nothing Then
            Exit Sub
        End If
        ' An empty collection closes nothing, even if history windows for that parent are open.
        If MyItem.Count <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                If myForm.Tag.GetType Is GetType(Solutions.QueryHistory) = True Then
                    ' The key is the tagged history's Parent ID, not the history's own ID, so it
                    ' is compared against MyItem.Parent rather than MyItem.
                    myBaseItemID = CType(CType(myForm.Tag, Solutions.QueryHistory).Parent, Solutions.BaseObject).ObjectID
                End If
            End If
            If MyItem.Parent.ObjectID.Equals(myBaseItemID) = True Then
                myList.Add(myForm)
            End If

        Next


        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Parameters are matched by names instead of ObjectID. All four names must match: project,
    ''' solution, parent and the parameter itself.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryParameter)

        Dim myList As New ArrayList
        Dim myForm As DockContent
        Dim myParameter As Solutions.QueryParameter

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            ' myParameter is reset on each pass so a window without a QueryParameter tag does not
            ' reuse the previous window's parameter.
            myParameter = Nothing

            If myForm.Tag IsNot Nothing Then
                If myForm.Tag.GetType Is GetType(Solutions.QueryParameter) = True Then
                    myParameter = CType(myForm.Tag, Solutions.QueryParameter)
                End If
            End If

            If myParameter IsNot Nothing Then
                ' For example, parameter P1 under query Q in project A of solution S closes only a
                ' window whose parameter has those same four names. A P1 in project B stays open.
                ' String.Equals is case-sensitive, and MyItem's Project, Solution and Parent must
                ' all be set.
                If myParameter.Project.ItemName.Equals(MyItem.Project.ItemName) = True AndAlso myParameter.Solution.ItemName.Equals(MyItem.Solution.ItemName) = True AndAlso myParameter.Parent.ItemName.Equals(MyItem.Parent.ItemName) = True AndAlso myParameter.ItemName.Equals(MyItem.ItemName) = True Then
                    myList.Add(myForm)
                End If
            End If
        Next

        If myList.Count > 0 Then

            For Each myForm In myList
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Closes dashboard windows matched by ItemName rather than ObjectID, so every open dashboard
    ''' with the same name is closed.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryDashBoard, Optional ByVal MyFireEvents As Boolean = True)

        Dim myList As New ArrayList
        Dim myForm As DockContent
        Dim myQueryDashBoard As Solutions.QueryDashBoard

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing AndAlso myForm.Tag.GetType Is GetType(Solutions.QueryDashBoard) Then
                ' The Tag is assigned through late-bound conversion, which works here because the
                ' type test above has already matched.
                myQueryDashBoard = myForm.Tag
                myBaseItemID = myQueryDashBoard.ItemName
            End If

            ' MyItem.ItemName is the instance Equals is called on, so it must not be Nothing.
            If MyItem.ItemName.Equals(myBaseItemID) Then myList.Add(myForm)
        Next


        If myList.Count > 0 Then

            For Each myForm In myList
                ' The shared field is set again before each window is closed, so every
                ' DeleteDocument call sees True.
                FireEvents = True
                Me.DeleteDocument(myForm)
            Next

            If Not myList Is Nothing Then
                If myList.Count > 0 Then
                    myList.Clear()
                End If
                myList = Nothing
            End If
            Me.DockingManager.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Does not close anything. It finds the open window for the group's dashboard by ObjectID and
    ''' removes the group's layout from that window.
    ''' </summary>
    Friend Sub DeleteItem(ByRef MyItem As Solutions.QueryDashBoardGroup)

        Dim myList As New ArrayList
        Dim myForm As DockContent

        If MyItem Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        If Me.DockingManager.DocumentsCount <= 0 Then
            Exit Sub
        End If

        For Each myForm In Me.DockingManager.Documents
            Dim myBaseItemID As String = ""

            If myForm.Tag IsNot Nothing Then
                If myForm.Tag.GetType Is GetType(Solutions.QueryDashBoard) = True Then
                    ' Only QueryDashBoard tags yield an ID, so windows tagged with other types are
                    ' compared using an empty key.
                    myBaseItemID = CType(myForm.Tag, Solutions.QueryDashBoard).ObjectID
                End If
            End If

            ' MyItem.QueryDashBoard is dereferenced for every window, so a group with no dashboard
            ' throws here.
            If MyItem.QueryDashBoard.ObjectID.Equals(myBaseItemID) = True Then
                ' The form's exact type must be FormQueryDashboardSource. A matching window of
                ' another form type is skipped and the search continues.
                If myForm.GetType Is GetType(FormQueryDashboardSource) Then
                    CType(myForm, FormQueryDashboardSource).RemoveQueryLayoutGroup(MyItem)
                    ' The method returns after the first window is updated, so any later windows
                    ' for the same dashboard are left unchanged, and no Refresh is done.
                    Return
                End If
            End If

        Next
    End Sub

End Class

End Namespace
