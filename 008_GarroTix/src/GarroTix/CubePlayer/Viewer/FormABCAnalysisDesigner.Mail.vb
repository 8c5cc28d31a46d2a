' Builds mail attachments from the ABC analysis designer: the analysis parameter as its own XML
' file, the ABC table's A, B and C segment queries wrapped in a dynamic document, and the table as
' an Excel file. Each attachment goes into a folder from MailAttachments.NewMailFolder, and the
' method returns the written path. The parameter is read from the form's Tag. The query document
' also needs the solution from GetSolution("") and the table's summary, and it saves one editor
' file per segment into the solution's Editors folder before it assembles the document. The two
' XML methods return "" on a failed guard or on any exception.
Imports System.IO
Imports System.Xml
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormABCAnalysisDesigner

        ''' <summary>
        ''' The ABC analysis parameter as an .abcAnalysis-cfg file in a new mail folder, in the form
        ''' the ABC import reads back; MyItemName receives the parameter's name. "" without a
        ''' parameter or when writing fails.
        ''' </summary>
        Friend Function GetMailFile(ByRef MyItemName As String) As String
            ' TryCast gives Nothing for any Tag that is not a parameter, but unlike the exact type
            ' check in GetMailFileABCExpected it accepts subclasses.
            Dim MyParameter As ABCAnalysisParameter = TryCast(Me.Tag, ABCAnalysisParameter)
            If MyParameter Is Nothing Then Return ""
            Try
                Dim MyXml As String = MyParameter.GetOuterXML
                ' In Visual Basic a Nothing result also equals "" here, so both cases return
                ' before MyItemName is touched.
                If MyXml = "" Then Return ""
                MyItemName = MyParameter.Name
                ' A parameter named "Sales" gives "Sales.abcAnalysis-cfg". If the write below
                ' throws, the caller already holds the new name even though the method returns "".
                Dim MyFileName As String = MailAttachments.NewMailFolder() & "\" & MyItemName & ".abcAnalysis-cfg"
                Dim MyDocument As New GarroTix.Orion.Core.CubePlayerXmlDocument
                ' Reloading the XML lets a declaration go in front of the root element. Malformed
                ' XML throws here and the method returns "".
                MyDocument.LoadXml(MyXml)
                MyDocument.InsertBefore(MyDocument.CreateXmlDeclaration("1.0", "UTF-16", ""), MyDocument.DocumentElement)
                Using MyWriter As New StreamWriter(MyFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                    MyDocument.Save(MyWriter)
                End Using
                Return MyFileName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' The ABC table's segment queries A, B and C as a dynamic document in a new mail folder, as
        ''' GetMailFileABCExpected writes the expected ones; the editors are saved in the solution
        ''' under the names A, B and C, as the ABC table's own connect command names them. "" without
        ''' an ABC table or when writing fails.
        ''' </summary>
        Friend Function GetMailFileABC(ByRef MyItemName As String) As String
            Try
                If Not IsABCTablePanelPresent() Then Return ""
                If ABCAnalysisTableSource Is Nothing OrElse ABCAnalysisTableSource.ABCAnalysisSummary Is Nothing Then Return ""
                Dim MyParameter As ABCAnalysisParameter = TryCast(Me.Tag, ABCAnalysisParameter)
                If MyParameter Is Nothing Then Return ""
                Dim MySolution As Solution = GetSolution("")
                If MySolution Is Nothing Then Return ""
                MyItemName = MyParameter.Name

                Dim MyEditors As String = ""
                ' This is the same Editors folder the expected and found variants use, so each
                ' call writes to the same three paths.
                Dim MyFolder As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Editors"
                Dim MySummary As ABCAnalysisSummary = ABCAnalysisTableSource.ABCAnalysisSummary
                For Each MySegment As String In New String() {"A", "B", "C"}
                    Dim MyMdx As String = String.Empty
                    Select Case MySegment
                        Case "A" : MyMdx = MySummary.GetMdxSegement_A_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                        Case "B" : MyMdx = MySummary.GetMdxSegement_B_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                        Case "C" : MyMdx = MySummary.GetMdxSegement_C_ABC(ABCAnalysisTree.ColumnClause, ABCAnalysisTree.WhereClause, ABCAnalysisTree.DrilldownMember, ABCAnalysisTree.DrilldownLevel, ABCAnalysisTree.MeasureName, ABCAnalysisTree.ABCAnalysisParameter.CubeName, ABCAnalysisTree.ABCAnalysisParameter.MaxMembers)
                    End Select
                    ' IsNullOrEmpty skips both empty and Nothing segments, so a Nothing segment
                    ' does not throw here as it does in the expected variant.
                    If String.IsNullOrEmpty(MyMdx) Then Continue For
                    MyMdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MyMdx)
                    Dim MyError As VirtualErrorInfoBase = Nothing
                    ' MyError is not read afterwards. A Nothing editor only leaves that segment
                    ' out of the document.
                    Dim MyEditor As QueryEditor = CreateQueryFile(MySolution, MyFolder & "\" & MySegment & ".editor-cfg", MySegment, MyMdx, MyError)
                    ' The fragments are collected in the order A, B, C, and that order becomes
                    ' their element order under Editors.
                    If MyEditor IsNot Nothing Then MyEditors += MyEditor.GetOuterXML
                Next

                Dim MyDocument As New GarroTix.Orion.Core.CubePlayerXmlDocument
                Dim MyRoot As XmlElement = MyDocument.CreateElement("QueryDynamicDocument")
                MyRoot.SetAttribute("name", MyItemName)
                MyRoot.SetAttribute("description", "")
                MyDocument.AppendChild(MyRoot)
                ' The root is appended first, so the declaration is inserted ahead of it and
                ' becomes the first node.
                MyDocument.InsertBefore(MyDocument.CreateXmlDeclaration("1.0", "UTF-16", ""), MyRoot)
                MyRoot.AppendChild(MyDocument.CreateElement("Designers"))
                Dim MyEditorsNode As XmlElement = MyDocument.CreateElement("Editors")
                MyRoot.AppendChild(MyEditorsNode)
                MyRoot.AppendChild(MyDocument.CreateElement("Documents"))
                ' The fragments are parsed as one XML fragment, and malformed input ends in the
                ' catch. With no fragments, an empty Editors element is still written.
                If MyEditors <> "" Then MyEditorsNode.InnerXml = MyEditors

                ' A parameter named "Sales" gives "SalesABC.dyndoc-cfg".
                Dim MyFileName As String = MailAttachments.NewMailFolder() & "\" & MyItemName & "ABC.dyndoc-cfg"
                Using MyWriter As New StreamWriter(MyFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                    MyDocument.Save(MyWriter)
                End Using
                Return MyFileName
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' The ABC table, as shown, in an Excel file in a new mail folder; "" without an ABC table.
        ''' </summary>
        Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
            ' This method has no Try block, so exceptions from MailAttachments.ExcelFile reach the
            ' caller.
            If Not IsABCTablePanelPresent() OrElse ABCAnalysisTableSource Is Nothing Then Return ""
            Dim MyParameter As ABCAnalysisParameter = TryCast(Me.Tag, ABCAnalysisParameter)
            ' Without a parameter in Tag, the form's Text is used, so MyItemName is always set
            ' once the table check passes.
            MyItemName = If(MyParameter Is Nothing, Me.Text, MyParameter.Name)
            Return MailAttachments.ExcelFile(ABCAnalysisTableSource.GridQueryControl, MyItemName)
        End Function

    End Class
End Namespace
