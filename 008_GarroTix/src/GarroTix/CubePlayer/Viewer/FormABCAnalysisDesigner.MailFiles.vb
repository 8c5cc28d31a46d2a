' Builds mail attachment files for the ABC analysis designer. Each of the two functions exports
' one table source: the expected one or the found one. The steps run in a fixed order. First the
' guard checks run. Then a new folder is made under the workspace explorer's mail directory. Up to
' six MDX segments (A to F) are taken from the current simulation, and each becomes a query editor
' whose XML is collected. Last, that XML goes into a QueryDynamicDocument saved as a .dyndoc-cfg
' file. Both functions return the saved file's path, or an empty string when no file was produced.
#Region " Imports "

Imports System.IO
Imports System.ComponentModel
Imports System.Xml

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart

Imports GarroTix
Imports GarroTix.Strings
Imports GarroTix.Windows
Imports GarroTix.Windows.Ribbon
Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Common.Licensing
Imports GarroTix.ReportingServices

Imports GarroTix.BIAnalysis
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.BIAnalysis.ABC.XmlObjects

Imports GarroTix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.QueryContext
Imports GarroTix.Connectors.MSOlap80.DimensionTree
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Imports GarroTix.Connectors.MSOlap80.CubesPlayerAdomdMdxEditor
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormABCAnalysisDesigner

        Inherits ABCAnalysisResultSource
        Implements ISavableDocument

#Region " Mail Methods "

#Region " General "

        ''' <summary>
        ''' Returns the full path of the saved expected-values document, or "" when any guard fails
        ''' or an exception occurs. MyItemName is an output: it is overwritten only after every
        ''' guard has passed, so on an early return the caller's value is unchanged.
        ''' </summary>
        Friend Function GetMailFileABCExpected(ByRef MyItemName As String) As String
            Dim aED As String = ""
            Dim aTmpFile As String = ""
            Dim aEditors As String = ""
            Dim Solution As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
            Dim TheQueryEditor As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim MailDirectory As DirectoryInfo
            Dim nDesigners As XmlElement
            Dim nEditors As XmlElement
            Dim nDocuments As XmlElement
            Dim XmlDoc As CubePlayerXmlDocument
            Dim nRoot As XmlElement
            Dim sw As StreamWriter
            Dim xmlDeclaration As XmlDeclaration

            Try

                ' All guards run before any filesystem work, so a call that is turned away creates
                ' no folder and no file.
                If Not IsABCTablePanelPresent Then

                    Return aTmpFile

                Else

                    If ABCAnalysisTableExpectedSource Is Nothing Then
                        Return aTmpFile
                    End If

                    If ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation Is Nothing Then
                        Return aTmpFile
                    End If

                    If Me.Tag Is Nothing Then Return aTmpFile
                    ' The check is for the exact type ABCAnalysisParameter, not a derived one; a
                    ' Tag of a subclass is turned away here.
                    If Me.Tag.GetType IsNot GetType(ABCAnalysisParameter) Then Return aTmpFile

                    ' The solution is needed later for the Editors path each query editor is
                    ' created under; without one nothing is exported.
                    Solution = GetSolution("")
                    If Solution Is Nothing Then Return aTmpFile

                    Dim aABCAnalysisParameter As ABCAnalysisParameter = CType(Me.Tag, ABCAnalysisParameter)
                    ' The parameter's Name becomes both the file name prefix and the root
                    ' element's name attribute.
                    MyItemName = aABCAnalysisParameter.Name

                    ' The working folder is the mail directory plus the string from
                    ' GuidHelper.GetGUID. For example, with a mail directory of C:\Mail this gives
                    ' C:\Mail\<guid>.
                    aEditors = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GuidHelper.GetGUID(False, True)

                    ' With item name "Sales", the target is C:\Mail\<guid>\SalesABCexp.dyndoc-cfg.
                    aTmpFile = aEditors & "\" & MyItemName & "ABCexp.dyndoc-cfg"

                    MailDirectory = New DirectoryInfo(aEditors)
                    ' If the folder already exists, it is deleted recursively and then recreated,
                    ' so the saved document is the only file this method places in it.
                    If MailDirectory.Exists Then
                        MailDirectory.Delete(True)
                    End If
                    MailDirectory.Create()

                    Dim MdxClause As String = String.Empty

                    'A
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    ' Only a non-empty segment is exported; an empty string skips segment A. A
                    ' Nothing result would throw on Equals and send the whole call to the catch,
                    ' returning "".
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        ' The stored query is the output of OptimizeMdxCommand, not the raw
                        ' segment text.
                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        ' The editor file path passed on points into the solution's Editors folder
                        ' under Project.ItemLocation, not into the mail folder. Only the editor's
                        ' XML text ends up in the mail document.
                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        ' Editor names follow a segment letter plus "e" for expected (Ae to Fe);
                        ' the found export uses "f" instead, which keeps the two sets apart.
                        EditorName = "Ae"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        ' Err is filled by CreateQueryFile but is not read afterwards. A Nothing
                        ' editor simply leaves this segment out of aED without stopping the
                        ' export.
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            ' Fragments are concatenated in call order, so the Editors element
                            ' lists the segments A, B, C, D, E, F, minus any that were skipped.
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'B
                    MdxClause = String.Empty
                    ' Segment B gets the same seven ABCAnalysisTree arguments as A; only the
                    ' getter and the editor name change.
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Be"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'C
                    MdxClause = String.Empty
                    ' Segment C follows the same pattern: skip if empty, optimise, create editor
                    ' "Ce", and append its XML.
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Ce"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'D
                    MdxClause = String.Empty
                    ' Segment D is exported as editor "De" under the same rules.
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "De"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'E
                    MdxClause = String.Empty
                    ' Segment E is exported as editor "Ee" under the same rules.
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Ee"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'F
                    MdxClause = String.Empty
                    ' Segment F is the last one collected; after it, aED holds every created
                    ' editor's outer XML.
                    MdxClause = ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Expected(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = String.Empty
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Fe"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If


                    ' The document is built even if every segment was skipped; in that case the
                    ' saved file has an empty Editors element.
                    XmlDoc = New CubePlayerXmlDocument()
                    ' The declaration is created here, but it can only be positioned once the root
                    ' exists in the document.
                    xmlDeclaration = XmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                    nRoot = XmlDoc.CreateElement("QueryDynamicDocument")
                    nRoot.SetAttribute("name", MyItemName)
                    nRoot.SetAttribute("description", "")

                    XmlDoc.AppendChild(nRoot)
                    ' InsertBefore requires nRoot to already be a child of XmlDoc, which is why
                    ' AppendChild must come first; the declaration then precedes the root.
                    XmlDoc.InsertBefore(xmlDeclaration, nRoot)

                    ' Designers and Documents are created as empty child elements; Designers,
                    ' Editors and Documents appear under the root in that order.
                    nDesigners = XmlDoc.CreateElement("Designers")
                    nRoot.AppendChild(nDesigners)
                    nEditors = XmlDoc.CreateElement("Editors")
                    nRoot.AppendChild(nEditors)
                    nDocuments = XmlDoc.CreateElement("Documents")
                    nRoot.AppendChild(nDocuments)

                    ' Assigning InnerXml parses the concatenated editor fragments into child
                    ' elements. Text that does not parse raises an XmlException, and the catch
                    ' then returns "".
                    If aED <> "" Then
                        nEditors.InnerXml = aED
                    End If

                    ' The second argument False makes the writer overwrite any existing file
                    ' rather than append. The text encoding comes from
                    ' EncodingUtility.GetDefaultCubePlayerEncoding.
                    sw = New StreamWriter(aTmpFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                    XmlDoc.Save(sw)

                    If sw IsNot Nothing Then
                        ' Closing the writer flushes the saved XML to disk before the path is
                        ' handed back.
                        sw.Close()
                    End If

                    ' The caller receives the full file path inside the new folder; the enclosing
                    ' folder name is the GUID segment.
                    Return aTmpFile

                End If

            Catch ex As Exception

                ' Any exception, from the segment getters, file creation, XML parsing or saving,
                ' ends in "". MyItemName may already have been set, and a folder created before
                ' the failure stays in place.
                Return ""

            End Try

        End Function

        ''' <summary>
        ''' Mirrors GetMailFileABCExpected, with three differences: it reads
        ''' ABCAnalysisTableFoundSource, calls the _Found segment getters, and writes an "ABCfound"
        ''' file whose editors are named Af to Ff. It returns the saved path, or "" under the same
        ''' guard and exception rules.
        ''' </summary>
        Friend Function GetMailFileABCFound(ByRef MyItemName As String) As String

            Dim aED As String = ""
            Dim aTmpFile As String = ""
            Dim aEditors As String = ""
            Dim Solution As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution
            Dim TheQueryEditor As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim MailDirectory As DirectoryInfo
            Dim nDesigners As XmlElement
            Dim nEditors As XmlElement
            Dim nDocuments As XmlElement
            Dim XmlDoc As Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim nRoot As XmlElement
            Dim sw As StreamWriter
            Dim xmlDeclaration As XmlDeclaration

            Try

                If Not IsABCTablePanelPresent Then

                    Return aTmpFile

                Else

                    ' This export depends only on the found table source; a missing expected
                    ' source does not block it.
                    If ABCAnalysisTableFoundSource Is Nothing Then
                        Return aTmpFile
                    End If

                    If ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation Is Nothing Then
                        Return aTmpFile
                    End If

                    If Me.Tag Is Nothing Then Return aTmpFile
                    ' The Tag must be exactly an ABCAnalysisParameter, as in the expected export.
                    If Me.Tag.GetType IsNot GetType(ABCAnalysisParameter) Then Return aTmpFile

                    Solution = GetSolution("")
                    ' Without a solution there is no Editors path to create query files under, so
                    ' nothing is exported.
                    If Solution Is Nothing Then Return aTmpFile

                    Dim aABCAnalysisParameter As ABCAnalysisParameter = CType(Me.Tag, ABCAnalysisParameter)
                    ' MyItemName is written here only, after all guards have passed.
                    MyItemName = aABCAnalysisParameter.Name

                    ' A new GUID-named folder is used for each call, so a found export and an
                    ' expected export made one after the other do not share a folder.
                    aEditors = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GuidHelper.GetGUID(False, True)

                    ' With item name "Sales", the target is <mail
                    ' directory>\<guid>\SalesABCfound.dyndoc-cfg.
                    aTmpFile = aEditors & "\" & MyItemName & "ABCfound.dyndoc-cfg"

                    MailDirectory = New DirectoryInfo(aEditors)
                    ' The folder is cleared and recreated so the new document starts in an empty
                    ' directory.
                    If MailDirectory.Exists Then
                        MailDirectory.Delete(True)
                    End If
                    MailDirectory.Create()

                    Dim MdxClause As String = String.Empty

                    'A
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_A_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    ' Segment A is skipped when its found MDX is empty; a Nothing value would
                    ' throw here and end in the catch.
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        ' "Af" marks segment A of the found export, as opposed to "Ae" in the
                        ' expected export.
                        EditorName = "Af"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        ' A Nothing editor leaves segment A out of aED; the export continues with
                        ' B.
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'B
                    MdxClause = String.Empty
                    ' Segment B uses the same ABCAnalysisTree arguments, passed to the _Found
                    ' getter.
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_B_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Bf"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'C
                    MdxClause = String.Empty
                    ' Segment C is exported as editor "Cf" under the same skip and append rules.
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_C_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Cf"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'D
                    MdxClause = String.Empty
                    ' Segment D is exported as editor "Df".
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_D_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Df"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'E
                    MdxClause = String.Empty
                    ' Segment E is exported as editor "Ef".
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_E_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Ef"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If

                    'F
                    MdxClause = String.Empty
                    ' Segment F is the last collected segment, after which aED is complete.
                    MdxClause = ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation.GetMdxSegement_F_Found(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    If MdxClause.Equals(String.Empty) = False Then
                        Dim PathEditors As String = ""
                        Dim EditorFile As String = ""
                        Dim EditorName As String = ""

                        MdxClause = QueryContext.CommonRoutines.OptimizeMdxCommand(MdxClause)

                        PathEditors = Solution.Project.ItemLocation & "\" & Solution.ItemName & "\Editors"
                        EditorName = "Ff"
                        EditorFile = PathEditors & "\" & EditorName & ".editor-cfg"

                        Dim Err As VirtualErrorInfoBase = Nothing
                        TheQueryEditor = CreateQueryFile(Solution, EditorFile, EditorName, MdxClause, Err)
                        If TheQueryEditor IsNot Nothing Then
                            aED += TheQueryEditor.GetOuterXML
                        End If

                    End If


                    ' The same QueryDynamicDocument layout as the expected export is produced,
                    ' differing only in the name attribute and in the editors it contains.
                    XmlDoc = New Garrotix.Orion.Core.CubePlayerXmlDocument()
                    xmlDeclaration = XmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                    nRoot = XmlDoc.CreateElement("QueryDynamicDocument")
                    nRoot.SetAttribute("name", MyItemName)
                    nRoot.SetAttribute("description", "")

                    XmlDoc.AppendChild(nRoot)
                    ' The declaration is inserted after the root is appended, because InsertBefore
                    ' needs an existing reference child.
                    XmlDoc.InsertBefore(xmlDeclaration, nRoot)

                    nDesigners = XmlDoc.CreateElement("Designers")
                    nRoot.AppendChild(nDesigners)
                    nEditors = XmlDoc.CreateElement("Editors")
                    nRoot.AppendChild(nEditors)
                    nDocuments = XmlDoc.CreateElement("Documents")
                    nRoot.AppendChild(nDocuments)

                    ' When no segment produced an editor, Editors stays empty rather than
                    ' receiving an empty InnerXml assignment.
                    If aED <> "" Then
                        nEditors.InnerXml = aED
                    End If

                    ' The file is overwritten, not appended, and written in the CubePlayer default
                    ' encoding.
                    sw = New StreamWriter(aTmpFile, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                    XmlDoc.Save(sw)

                    If sw IsNot Nothing Then
                        sw.Close()
                    End If

                    ' Returns the full path of the found document inside its new folder.
                    Return aTmpFile

                End If

            Catch ex As Exception

                ' Failures anywhere in the export return "", the same value a failed guard
                ' returns, so callers cannot tell the two cases apart.
                Return ""

            End Try

        End Function

#End Region

#End Region

    End Class
End Namespace
