' Opens MDX query results in docked document tabs and keeps those tabs' captions in step with
' renamed items. RunItem builds a FormQueryResultsSource for a query history or parameter item,
' tags it with that item, docks it, updates the server, database and cube status panels, and then
' starts the query. The ExecuteItem overloads only forward to RunItem. Each RenameItem overload
' scans the docking manager's open documents, picks those whose Tag belongs to the renamed item,
' and rewrites Text and TabText with the same 35-character truncation RunItem uses. The Tag set in
' RunItem is what lets RenameItem find those tabs later.
#Region "   Imports   "

Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.Charting
Imports GarroTix.ReportingServices

Imports GarroTix.Connectors.MSOlap80.HelpTooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Filesystem

Imports GarroTix.Common.Errors
Imports GarroTix.Common.Extensions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.DockingManager
Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Parser

Imports C1.Win.C1Chart

Imports System
Imports System.ServiceProcess
Imports GarroTix.BIAnalysis.ABC

#End Region

Namespace GarroTix.CubePlayer.Viewer

#Region "   FormMain   "

    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region "   Variables   "

#End Region

#Region "   Properties   "

#Region "   Docks   "

#End Region

#End Region

#Region "   Methods   "

#Region "   Run Item   "

        ''' <summary>
        ''' Opens a new results tab for a query history entry and runs its MDX command in that tab.
        ''' </summary>
        Friend Sub RunItem(ByRef MyItem As QueryHistory)

            ' A blank command opens nothing: Nothing, empty, or whitespace only. The Nothing test
            ' comes first, so Trim is never called on a null reference.
            If MyItem.MdxCommand Is Nothing Then

            ElseIf MyItem.MdxCommand = "" Then
            ElseIf MyItem.MdxCommand.Trim.Length = 0 Then
            Else

                Dim MyForm As FormQueryResultsSource = _
                    New FormQueryResultsSource(MyItem)
                ' The flag stays raised while the tab is set up and docked and while
                ' HideAllDockingContents runs. It is lowered before the query starts.
                mvarTabCheck = True

                ' Captions are capped at 35 characters. A 40-character name becomes its first 35
                ' characters plus "...", 38 in all. A name of exactly 35 is kept whole.
                If MyItem.ItemName.Length > 35 Then
                    MyForm.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else : MyForm.Text = MyItem.ItemName
                End If

                ' A non-empty solution short name is put in front with an underscore, so "S1" and
                ' "Sales" give "S1_Sales". The prefix is added after truncation, so it does not
                ' count toward the 35.
                If MyItem.Solution.ShortName <> "" Then _
                    MyForm.Text = MyItem.Solution.ShortName & "_" & MyForm.Text
                MyForm.TabText = MyForm.Text
                MyForm.DockAreas = DockAreas.Document
                MyForm.DockPadding.All = 0
                MyForm.CloseButton = True
                MyForm.HideOnClose = False
                MyForm.DockPanel = DockingManager
                MyForm.Icon = GetIcon(GeneralIcons16.DocumentQueryResultsGreen)
                ' The Tag holds the item itself. The RenameItem overloads inspect this Tag to find
                ' the tab again.
                MyForm.Tag = MyItem
                MyForm.Show()

                ' The status panels show the connection of the item's Parent, so Parent must not
                ' be Nothing here.
                SBPanelServer.Text = MyItem.Parent.ServerName
                SBPanelDatabase.Text = MyItem.Parent.DatabaseName
                SBPanelCube.Text = MyItem.Parent.CubeName

                HideAllDockingContents()
                mvarTabCheck = False

                ' The new tab and status text are repainted and pending messages processed, so
                ' they are drawn before ExecuteQuery begins.
                Refresh()
                Application.DoEvents()

                ' The query runs in the new form, against the same item that was stored in its
                ' Tag.
                MyForm.ExecuteQuery(MyItem)
            End If

        End Sub

        ''' <summary>
        ''' Takes the same steps as the QueryHistory overload, for a parameter item. Its stored Tag
        ''' is the parameter, which RenameItem matches through the parameter's Parent.
        ''' </summary>
        Friend Sub RunItem(ByRef MyItem As QueryParameter)

            If MyItem.MdxCommand Is Nothing Then

            ElseIf MyItem.MdxCommand = "" Then
            ElseIf MyItem.MdxCommand.Trim.Length = 0 Then
            Else

                Dim MyForm As FormQueryResultsSource = _
                    New FormQueryResultsSource(MyItem)
                mvarTabCheck = True

                If MyItem.ItemName.Length > 35 Then
                    MyForm.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else : MyForm.Text = MyItem.ItemName
                End If

                If MyItem.Solution.ShortName <> "" Then _
                    MyForm.Text = MyItem.Solution.ShortName & "_" & MyForm.Text
                MyForm.TabText = MyForm.Text
                MyForm.DockAreas = DockAreas.Document
                MyForm.DockPadding.All = 0
                MyForm.CloseButton = True
                MyForm.HideOnClose = False
                MyForm.DockPanel = DockingManager
                MyForm.Icon = GetIcon(GeneralIcons16.DocumentQueryResultsGreen)
                MyForm.Tag = MyItem
                MyForm.Show()

                SBPanelServer.Text = MyItem.Parent.ServerName
                SBPanelDatabase.Text = MyItem.Parent.DatabaseName
                SBPanelCube.Text = MyItem.Parent.CubeName

                HideAllDockingContents()
                mvarTabCheck = False

                Refresh()
                Application.DoEvents()

                MyForm.ExecuteQuery(MyItem)
            End If

        End Sub

#End Region

#Region "   Execute Item   "

        ''' <summary>
        ''' Each ExecuteItem overload passes its item, still ByRef, to RunItem. The RunItem overload
        ''' is chosen from the argument's declared type.
        ''' </summary>
        Friend Sub ExecuteItem(ByRef MyItem As QueryDesigner)
            RunItem(MyItem)
        End Sub

        Friend Sub ExecuteItem(ByRef MyQueryHistory As QueryHistory)
            RunItem(MyQueryHistory)
        End Sub

        Friend Sub ExecuteItem(ByRef MyQueryParameter As QueryParameter)
            RunItem(MyQueryParameter)
        End Sub

        Friend Sub ExecuteItem(ByRef MyItem As QueryEditor)
            RunItem(MyItem)
        End Sub

#End Region

#Region "   Rename Item   "

        ''' <summary>
        ''' Retitles every open document belonging to a designer. These are the designer's own tab
        ''' and any result tab whose QueryHistory or QueryParameter Tag has this designer as Parent,
        ''' all matched by ObjectID.
        ''' </summary>
        Friend Sub RenameItem(ByRef MyItem As QueryDesigner)

            Dim MyDockingDocuments As ArrayList = New ArrayList
            Dim MyPrimaryKey As String

            If MyItem Is Nothing Then Exit Sub
            ' Nothing is done when no document is active or none are open.
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each MyDockContent As DockContent In DockingManager.Documents
                ' The key is reset for each document, so a tab with no Tag, or a Tag of another
                ' type, does not reuse the previous tab's key.
                MyPrimaryKey = ""
                If Not MyDockContent.Tag Is Nothing Then
                    ' GetType Is compares exact types, so a Tag whose type only derives from one
                    ' of these is not matched.
                    If MyDockContent.Tag.GetType Is GetType(QueryDesigner) Then
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryDesigner).ObjectID
                    ElseIf MyDockContent.Tag.GetType Is GetType(QueryHistory) Then
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryHistory).Parent.ObjectID
                    ElseIf MyDockContent.Tag.GetType Is GetType(QueryParameter) Then
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryParameter).Parent.ObjectID
                    End If
                End If
                ' Matching tabs are gathered in this first pass and retitled in the second.
                If MyItem.ObjectID.Equals(MyPrimaryKey) Then MyDockingDocuments.Add(MyDockContent)
            Next
            If MyDockingDocuments.Count <= 0 Then Exit Sub
            For Each MyDockContent As DockContent In MyDockingDocuments
                ' MyItem.ItemName and MyItem.Solution are dereferenced without checks, so both
                ' must be set.
                If MyItem.ItemName.Length > 35 Then
                    MyDockContent.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else
                    MyDockContent.Text = MyItem.ItemName
                End If
                ' Designer captions get a "D_" marker before the solution name, so solution "Fin"
                ' and name "Cash" give "D_Fin_Cash". This uses Solution.ItemName, not the
                ' ShortName that RunItem uses.
                If MyItem.Solution.ItemName <> "" Then
                    MyDockContent.Text = "D_" & MyItem.Solution.ItemName & "_" & MyDockContent.Text
                End If
                ' TabText is copied from the final Text, so the tab strip and the caption agree.
                MyDockContent.TabText = MyDockContent.Text
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Editors are matched by name rather than by ObjectID. A document matches when project,
        ''' solution and item names all agree, ignoring case through ToUpper. The names are read
        ''' from the editor itself, or from the Parent of a history or parameter tab.
        ''' </summary>
        Friend Sub RenameItem(ByRef MyItem As QueryEditor)

            Dim MyDockingDocuments As ArrayList = New ArrayList
            Dim MyPrimaryKey As String
            Dim MyQueryEditor As QueryEditor
            Dim MyQueryHistory As QueryHistory
            Dim MyQueryParameter As QueryParameter

            If MyItem Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each MyDockContent As DockContent In DockingManager.Documents

                MyPrimaryKey = ""
                If Not MyDockContent.Tag Is Nothing Then

                    If MyDockContent.Tag.GetType Is GetType(QueryEditor) Then
                        MyQueryEditor = CType(MyDockContent.Tag, QueryEditor)
                        ' All three name pairs must match. Two editors with the same item name in
                        ' different projects or solutions stay separate.
                        If _
                            MyQueryEditor.Project.ItemName.ToUpper.Equals(MyItem.Project.ItemName.ToUpper) AndAlso _
                            MyQueryEditor.Solution.ItemName.ToUpper.Equals(MyItem.Solution.ItemName.ToUpper) AndAlso _
                            MyQueryEditor.ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) Then
                            MyDockingDocuments.Add(MyDockContent)
                        End If

                    ElseIf MyDockContent.Tag.GetType Is GetType(QueryHistory) Then
                        MyQueryHistory = CType(MyDockContent.Tag, QueryHistory)
                        ' History and parameter tabs without a Parent are skipped, not compared.
                        If Not MyQueryHistory.Parent Is Nothing Then
                            If MyQueryHistory.Parent.Project.ItemName.ToUpper.Equals(MyItem.Project.ItemName.ToUpper) AndAlso _
                                MyQueryHistory.Parent.Solution.ItemName.ToUpper.Equals(MyItem.Solution.ItemName.ToUpper) AndAlso _
                                MyQueryHistory.Parent.ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) Then
                                MyDockingDocuments.Add(MyDockContent)
                            End If
                        End If

                    ElseIf MyDockContent.Tag.GetType Is GetType(QueryParameter) Then
                        MyQueryParameter = CType(MyDockContent.Tag, QueryParameter)
                        If Not MyQueryParameter.Parent Is Nothing Then
                            If MyQueryParameter.Parent.Project.ItemName.ToUpper.Equals(MyItem.Project.ItemName.ToUpper) AndAlso _
                                MyQueryParameter.Parent.Solution.ItemName.ToUpper.Equals(MyItem.Solution.ItemName.ToUpper) AndAlso _
                                MyQueryParameter.Parent.ItemName.ToUpper.Equals(MyItem.ItemName.ToUpper) Then
                                MyDockingDocuments.Add(MyDockContent)
                            End If
                        End If

                    End If

                End If

            Next
            If MyDockingDocuments.Count <= 0 Then Exit Sub
            For Each MyDockContent As DockContent In MyDockingDocuments
                ' Truncation follows the same 35-character rule as RunItem.
                If MyItem.ItemName.Length > 35 Then
                    MyDockContent.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else
                    MyDockContent.Text = MyItem.ItemName
                End If
                If MyItem.Solution.ItemName <> "" Then
                    ' Unlike the designer overload, no "D_" marker is added, only the solution
                    ' name and an underscore.
                    MyDockContent.Text = MyItem.Solution.ItemName & "_" & MyDockContent.Text
                End If
                MyDockContent.TabText = MyDockContent.Text
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Retitles only tabs tagged with a QueryHistory whose ObjectID equals this item's.
        ''' Parameter and designer tabs are left as they are.
        ''' </summary>
        Friend Sub RenameItem(ByRef MyItem As QueryHistory)

            Dim MyDockingDocuments As ArrayList = New ArrayList
            Dim MyPrimaryKey As String

            If MyItem Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each MyDockContent As DockContent In DockingManager.Documents
                MyPrimaryKey = ""
                If Not MyDockContent.Tag Is Nothing Then
                    If MyDockContent.Tag.GetType Is GetType(QueryHistory) Then
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryHistory).ObjectID
                    End If
                End If
                If MyItem.ObjectID.Equals(MyPrimaryKey) Then MyDockingDocuments.Add(MyDockContent)
            Next
            If MyDockingDocuments.Count <= 0 Then Exit Sub
            For Each MyDockContent As DockContent In MyDockingDocuments
                If MyItem.ItemName.Length > 35 Then
                    MyDockContent.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else : MyDockContent.Text = MyItem.ItemName
                End If
                ' The solution name is added after truncation, as in RunItem.
                If MyItem.Solution.ItemName <> "" Then _
                    MyDockContent.Text = MyItem.Solution.ItemName & "_" & MyDockContent.Text
                MyDockContent.TabText = MyDockContent.Text
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Matches a static report on its own tab and on any QueryStaticReportPanel tab whose
        ''' QueryStaticReport has the same ObjectID. No solution prefix is added to the caption.
        ''' </summary>
        Friend Sub RenameItem(ByRef MyItem As QueryStaticReport)

            Dim MyDockingDocuments As ArrayList = New ArrayList
            Dim MyPrimaryKey As String

            If MyItem Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each MyDockContent As DockContent In DockingManager.Documents
                MyPrimaryKey = ""
                If Not MyDockContent.Tag Is Nothing Then
                    If MyDockContent.Tag.GetType Is GetType(QueryStaticReport) Then
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryStaticReport).ObjectID
                    ElseIf MyDockContent.Tag.GetType Is GetType(QueryStaticReportPanel) Then
                        ' A panel tab is matched through its owning report's ObjectID, so renaming
                        ' the report retitles its panels too.
                        MyPrimaryKey = CType(MyDockContent.Tag, QueryStaticReportPanel).QueryStaticReport.ObjectID
                    End If
                End If
                If MyItem.ObjectID.Equals(MyPrimaryKey) Then MyDockingDocuments.Add(MyDockContent)
            Next
            If MyDockingDocuments.Count <= 0 Then Exit Sub
            For Each MyDockContent As DockContent In MyDockingDocuments
                If MyItem.ItemName.Length > 35 Then
                    MyDockContent.Text = MyItem.ItemName.Substring(0, System.Math.Min(35, MyItem.ItemName.Length)) & "..."
                Else
                    MyDockContent.Text = MyItem.ItemName
                End If
                MyDockContent.TabText = MyDockContent.Text
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Matches an ABC analysis parameter by ObjectID and titles its tab from Name rather than
        ''' ItemName.
        ''' </summary>
        Friend Sub RenameItem(ByRef MyItem As ABCAnalysisParameter)

            Dim MyDockingDocuments As ArrayList = New ArrayList
            Dim MyPrimaryKey As String

            If MyItem Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.DocumentsCount <= 0 Then Exit Sub

            For Each MyDockContent As DockContent In DockingManager.Documents
                MyPrimaryKey = ""
                ' AndAlso short-circuits, so GetType is never called on a Nothing Tag.
                If MyDockContent.Tag IsNot Nothing AndAlso MyDockContent.Tag.GetType Is GetType(ABCAnalysisParameter) Then
                    MyPrimaryKey = CType(MyDockContent.Tag, ABCAnalysisParameter).ObjectID
                End If
                If MyItem.ObjectID.Equals(MyPrimaryKey) Then MyDockingDocuments.Add(MyDockContent)
            Next
            If MyDockingDocuments.Count <= 0 Then Exit Sub
            For Each MyDockContent As DockContent In MyDockingDocuments
                ' The caption uses the same 35-character cap and "..." suffix as the other
                ' overloads, without any solution prefix.
                If MyItem.Name.Length > 35 Then
                    MyDockContent.Text = MyItem.Name.Substring(0, System.Math.Min(35, MyItem.Name.Length)) & "..."
                Else
                    MyDockContent.Text = MyItem.Name
                End If
                MyDockContent.TabText = MyDockContent.Text
            Next
            Exit Sub
        End Sub

#End Region

#End Region

#Region "   Auto generated code   "

#End Region

    End Class

#End Region

End Namespace
