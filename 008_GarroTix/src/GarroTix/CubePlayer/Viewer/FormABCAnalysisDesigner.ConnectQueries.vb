' Opens the current ABC analysis as MDX query editor windows, one window per segment. OnConnectABC
' works from the summary of the ABC table source and handles segments A to C; OnConnectABCExpected
' and OnConnectABCFound work from the current simulation of the expected or found table source and
' handle segments A to F. Each method first checks the table panel, its source object and the
' current solution, and returns without doing anything if one is missing. For each segment it
' builds an MDX string from the same seven values on ABCAnalysisTree and skips the segment if that
' string is empty. Otherwise it passes the text through CommonRoutines.OptimizeMdxCommand, writes
' it to a config file in the solution's Editors folder via CreateQueryFile, and opens the returned
' editor with CreateNewWindow. Segments run in a fixed order, so windows open in that order, and a
' skipped segment or a failed editor does not stop the segments after it.
Imports GarroTix.BIAnalysis.ABC

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormABCAnalysisDesigner
    Inherits ABCAnalysisResultSource
    Implements Utility.Documents.ISavableDocument


    ''' <summary>
    ''' Opens up to three editors, named A, B and C, for the ABC summary. The guards run from the
    ''' panel down to the summary, so each later check can safely dereference what the earlier one
    ''' confirmed is present.
    ''' </summary>
    Protected Overrides Sub OnConnectABC()
        ' Without the table panel there is nothing to connect, so the method returns before
        ' touching any table source.
        If Not Me.IsABCTablePanelPresent() Then
            Return
        End If

        If Me.ABCAnalysisTableSource Is Nothing Then
            Return
        End If

        ' ABCAnalysisSummary supplies every segment query below; the check here means the three
        ' later calls never dereference Nothing.
        If Me.ABCAnalysisTableSource.ABCAnalysisSummary Is Nothing Then
            Return
        End If

        ' The solution supplies the project location and item name for the Editors folder path, so
        ' no editor can be created without it.
        Dim currentSolution As Solution = Me.GetSolution("")
        If currentSolution Is Nothing Then
            Return
        End If

        ' These locals are reused by all three segments, and each block assigns them again before
        ' use, so no segment picks up a path or name left over from the one before it.
        Dim mdx As String = String.Empty
        Dim VirtualError As VirtualErrorInfoBase = Nothing
        Dim EditorCfgPath As String
        Dim EditorCfgFolder As String
        Dim EditorName As String

        mdx = String.Empty
        ' Every argument is read from ABCAnalysisTree at the moment of the call, so all segments
        ' in one run share the same column clause, filter, drilldown, measure, cube and member
        ' limit.
        mdx = Me.ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_A_ABC( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        ' Equals is called on the returned string, so the segment method must return a string: a
        ' Nothing result would raise NullReferenceException, and only an empty string makes the
        ' code skip the segment quietly.
        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            ' The optimized text, not the raw segment text, is what CreateQueryFile stores and the
            ' editor shows.
            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            ' For example, with ItemLocation "X" and ItemName "S", the folder is "X\S\Editors" and
            ' the path built on the next line is "X\S\Editors\A.editor-cfg".
            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "A"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            ' Resetting the error holder before each call means no error object from an earlier
            ' segment is passed into this one.
            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            ' A Nothing editor opens no window, and the method still goes on to segment B.
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment B repeats the A block with the same tree values; only the summary method and the
        ' editor name "B" change.
        mdx = Me.ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_B_ABC( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            ' The bare letter marks the summary family; the expected and found methods add "e" or
            ' "f", so their config paths in the shared Editors folder never match these.
            EditorName = "B"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If


        mdx = String.Empty
        ' Segment C is the last one for the summary, so a Nothing editor here simply ends the
        ' method.
        mdx = Me.ABCAnalysisTableSource.ABCAnalysisSummary.GetMdxSegement_C_ABC( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)


        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "C"
            ' For the summary, the path works out to the Editors folder plus "\C.editor-cfg".
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens up to six editors, Ae to Fe, from the current expected simulation. It uses the same
    ''' guard order, tree arguments and path scheme as OnConnectABC, and adds segments D, E and F.
    ''' </summary>
    Protected Overrides Sub OnConnectABCExpected()
        If Not Me.IsABCTablePanelPresent() Then
            Return
        End If

        ' ABCAnalysisTableExpectedSource is checked on its own, so an expected source can be
        ' missing while the summary source is present, and the reverse.
        If Me.ABCAnalysisTableExpectedSource Is Nothing Then
            Return
        End If

        ' The segment queries come from CurrentABCAnalysisSimulation, not from a summary, so this
        ' object must be present before any of the six calls below.
        If Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation Is Nothing Then
            Return
        End If


        ' The solution is fetched only after the simulation check passes, so a missing simulation
        ' returns before GetSolution is called.
        Dim currentSolution As Solution = Me.GetSolution("")
        If currentSolution Is Nothing Then
            Return
        End If

        Dim mdx As String = String.Empty
        Dim VirtualError As VirtualErrorInfoBase = Nothing
        Dim EditorCfgPath As String
        Dim EditorCfgFolder As String
        Dim EditorName As String

        mdx = String.Empty
        ' Same seven ABCAnalysisTree arguments as the summary's segment A; only the object that
        ' builds the MDX is different.
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        ' An empty string skips Ae only; segments Be to Fe are still tried.
        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            ' The "e" suffix gives the file "Ae.editor-cfg", which sits beside the summary's
            ' "A.editor-cfg" in the same Editors folder without sharing its name.
            EditorName = "Ae"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If


        mdx = String.Empty
        ' Segment B for the expected simulation follows the same steps under the name "Be".
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Be"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If


        mdx = String.Empty
        ' Segment C for the expected simulation, saved as "Ce".
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)


        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Ce"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment D has no summary counterpart; it exists only for the simulation sources and
        ' follows the same build, optimize, save and open steps.
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            ' Gives "De.editor-cfg" under the same Editors folder.
            EditorName = "De"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment E for the expected simulation, saved as "Ee".
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Ee"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment F is the last expected segment, so "Fe" is the final window that can open in
        ' this method.
        mdx = Me.ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Expected( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Fe"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            ' Whether or not this editor opens, the method ends after this block.
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens up to six editors, Af to Ff, from the current found simulation. It mirrors
    ''' OnConnectABCExpected step for step but reads from ABCAnalysisTableFoundSource and uses the
    ''' "f" suffix.
    ''' </summary>
    Protected Overrides Sub OnConnectABCFound()
        If Not Me.IsABCTablePanelPresent() Then
            Return
        End If

        ' The found source is checked separately from the expected one, so either method can run
        ' while the other returns at its guard.
        If Me.ABCAnalysisTableFoundSource Is Nothing Then
            Return
        End If

        ' Every found segment query comes from this simulation, so a missing one stops the method
        ' before any editor is created.
        If Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation Is Nothing Then
            Return
        End If


        ' The project location and item name of the solution root the Editors folder for all six
        ' found editors.
        Dim currentSolution As Solution = Me.GetSolution("")
        If currentSolution Is Nothing Then
            Return
        End If

        Dim mdx As String = String.Empty
        Dim VirtualError As VirtualErrorInfoBase = Nothing
        Dim EditorCfgPath As String
        Dim EditorCfgFolder As String
        Dim EditorName As String

        mdx = String.Empty
        ' The found simulation gets the same tree values as the expected and summary calls, so the
        ' queries differ only in how each builder forms them.
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        ' Only a non-empty result goes on to optimization and file creation; an empty one skips
        ' straight to segment B.
        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            ' "Af.editor-cfg" shares the Editors folder with "A.editor-cfg" and "Ae.editor-cfg",
            ' and all three names are distinct.
            EditorName = "Af"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If


        mdx = String.Empty
        ' Segment B for the found simulation, saved as "Bf".
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Bf"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If


        mdx = String.Empty
        ' Segment C for the found simulation, saved as "Cf".
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)


        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Cf"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment D, like the expected method's D, has no summary counterpart.
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Df"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment E for the found simulation, saved as "Ef".
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            EditorName = "Ef"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

        mdx = String.Empty
        ' Segment F is the last block of the file; after it, all opened windows stay open whether
        ' or not this one succeeds.
        mdx = Me.ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Found( _
                Me.ABCAnalysisTree.ColumnClause, _
                Me.ABCAnalysisTree.WhereClause, _
                Me.ABCAnalysisTree.DrilldownMember, _
                Me.ABCAnalysisTree.DrilldownLevel, _
                Me.ABCAnalysisTree.MeasureName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName, _
                Me.ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)

        If Not mdx.Equals(String.Empty) Then
            Dim queryEditor As QueryEditor

            EditorCfgFolder = String.Empty
            EditorCfgPath = ""
            EditorName = ""

            mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            EditorCfgFolder = currentSolution.Project.ItemLocation & "\" & currentSolution.ItemName & "\Editors"
            ' Gives the path Editors folder plus "\Ff.editor-cfg".
            EditorName = "Ff"
            EditorCfgPath = EditorCfgFolder & "\" & EditorName & ".editor-cfg"

            VirtualError = Nothing
            queryEditor = Me.CreateQueryFile(currentSolution, EditorCfgPath, EditorName, mdx, VirtualError)
            If Not queryEditor Is Nothing Then
                Me.CreateNewWindow(queryEditor)
            End If
        End If

    End Sub

End Class
End Namespace
