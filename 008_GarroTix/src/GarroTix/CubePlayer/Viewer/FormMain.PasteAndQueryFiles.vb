' Copies the display, table and chart settings of a dashboard panel into qedd, makes sure a target
' folder exists, and picks an unused .editor-cfg file name in that folder. It also writes a
' minimal QueryEditor XML file to a given path, then loads it as a Solutions.QueryEditor and
' registers it with a Solution. The two create functions differ only in where the server,
' database, cube and MDX come from: the current results table's selected cube, or a
' QueryDashBoardPanel. Both swallow any exception and return Nothing. A file they have written
' stays on disk even when validation or registration fails.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer On

#End Region

#Region "Imports Statements"

Imports System.Xml
Imports GarroTix.Strings
Imports GarroTix.CubePlayer.Viewer.Localization.CubePlayerCommon
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.MSOlap80.Designers.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.KPIDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Error
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.Exceptions
Imports GarroTix.Connectors.MSOlap80.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Designers
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.GridFile.GridFileManager
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.CP3.Expressions.Matching
Imports GarroTix.CP3.Expressions.Nodes
Imports GarroTix.Orion.ReportingServices
Imports GarroTix.CP3.Expressions.Evaluators
Imports GarroTix.Orion.Core

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Variables "

        ''' <summary>
        ''' Copies every setting from MySource into qedd one property at a time. MySource is passed
        ''' ByRef but is never reassigned. The copy is split into guarded and unguarded parts, so a
        ''' failure can leave qedd partly updated.
        ''' </summary>
        Private Sub Paste(ByRef MySource As QueryDashBoardPanel, Optional ByVal MyIncludeDef As Boolean = False, Optional ByVal IncludeExceptions As Boolean = True)
            ' The table modes, styles and header lengths are copied outside any Try, so an
            ' exception here ends the whole paste before any chart settings are applied.
            qedd.QueryDisplayMode = MySource.QueryDisplayMode
            qedd.QueryTableResultsMode = MySource.QueryTableResultsMode

            qedd.QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
            qedd.QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
            qedd.QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
            qedd.QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
            qedd.QueryTableDataStyle = MySource.QueryTableDataStyle
            qedd.QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

            qedd.QuerySumsRightStyle = MySource.QuerySumsRightStyle
            qedd.QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
            qedd.QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle

            qedd.QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
            qedd.QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
            qedd.QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle

            qedd.QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
            qedd.QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
            qedd.QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle

            qedd.QueryMaxStyle = MySource.QueryMaxStyle
            qedd.QueryMinStyle = MySource.QueryMinStyle

            qedd.QueryAverageRightStyle = MySource.QueryAverageRightStyle
            qedd.QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
            qedd.QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle

            qedd.QueryRankRightStyle = MySource.QueryRankRightStyle
            qedd.QueryRankBottomStyle = MySource.QueryRankBottomStyle
            qedd.QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle

            qedd.QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
            qedd.QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
            qedd.QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle

            qedd.QuerySubtotalStyle = MySource.QuerySubtotalStyle

            qedd.QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
            qedd.QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength

            ' Inside this block, a property that throws skips every assignment after it. For
            ' example, if ShowOutline throws, ShowStacked through ShowLabelsX keep their old
            ' values in qedd, but the later blocks still run.
            Try
                qedd.QueryGraph2DType = MySource.QueryGraph2DType
                qedd.ShowLegend = MySource.ShowLegend
                qedd.ShowLabels = MySource.ShowLabels
                qedd.ShowInverted = MySource.ShowInverted
                qedd.ShowOutline = MySource.ShowOutline
                qedd.ShowStacked = MySource.ShowStacked
                qedd.DrawGradient = MySource.DrawGradient
                qedd.DrawHatched = MySource.DrawHatched
                qedd.GridLinesAxisX = MySource.GridLinesAxisX
                qedd.GridLinesAxisY = MySource.GridLinesAxisY
                qedd.AxisXReversed = MySource.AxisXReversed
                qedd.AxisXVisible = MySource.AxisXVisible
                qedd.AxisYReversed = MySource.AxisYReversed
                qedd.AxisYVisible = MySource.AxisYVisible
                qedd.Show3D = MySource.Show3D
                qedd.Show3DDepth = MySource.Show3DDepth
                qedd.Show3DElevation = MySource.Show3DElevation
                qedd.Show3DRotation = MySource.Show3DRotation
                qedd.Show3DShading = MySource.Show3DShading
                qedd.ClusterOverlap = MySource.ClusterOverlap
                qedd.ClusterWidth = MySource.ClusterWidth
                qedd.Offset = MySource.Offset
                qedd.LastMeasure = MySource.LastMeasure
                qedd.SchemaName = MySource.SchemaName
                qedd.ShowLabelsX = MySource.ShowLabelsX
                qedd.ShowLabelsY = MySource.ShowLabelsY
            Catch ex As Exception

            End Try

            ' The exceptions XML is copied only when IncludeExceptions is True, which is the
            ' default. It sits outside a Try, so a failure here propagates to the caller.
            If IncludeExceptions Then
                qedd.SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
            End If
            ' Comments, measure styles and graph styles share one guard, so a failure in an
            ' earlier copy skips the later ones.
            Try
                qedd.ItemComments = MySource.ItemComments
                qedd.SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
                qedd.SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML())
            Catch ex As Exception

            End Try

            ' Direction and lag have their own guard, so they are still applied when the style
            ' copies above fail.
            Try
                qedd.PanelDirection = MySource.PanelDirection
                qedd.PanelLag = MySource.PanelLag
            Catch ex As Exception

            End Try


        End Sub

#End Region

#Region "Folders"

        ''' <summary>
        ''' Returns True when the folder already exists or was just created; DirectoryInfo.Create
        ''' also creates any missing parent folders. Any failure, such as an empty or invalid path
        ''' or denied access, shows a localized warning naming the path and returns False. The
        ''' caller then gets no exception.
        ''' </summary>
        Friend Function CheckFolderExists(ByVal MyItemLocation As String) As Boolean
            Try
                Dim di As New System.IO.DirectoryInfo(MyItemLocation)
                If di.Exists = True Then
                    Return True
                Else
                    di.Create()
                    Return True
                End If

            Catch ex As Exception
                ' The message has three lines: the first localized text with a colon, the path in
                ' single quotes, and the second localized text ending in a period.
                Dim strMessage As String = My.Resources.CubePlayerLocalization.Z00104_FOLDER & ":" & ControlChars.NewLine
                strMessage &= "'" & MyItemLocation & "'" & ControlChars.NewLine
                strMessage &= My.Resources.CubePlayerLocalization.Z00104_FOLDER_1 & "."

                MessageBox.Show(strMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the full path of the first .editor-cfg file in MyItemLocation that does not
        ''' exist yet, and writes the chosen name back through the ByRef MyItemName. A Nothing or
        ''' empty name falls back to "Query". Example: for "Sales", when Sales.editor-cfg and
        ''' Sales_1.editor-cfg already exist, it returns MyItemLocation\Sales_2.editor-cfg and sets
        ''' MyItemName to "Sales_2".
        ''' </summary>
        Friend Function CheckFileExists(ByVal MyItemLocation As String, ByRef MyItemName As String) As String
            Dim i As Integer
            Dim flname As String
            Dim baseFileName As String = "Query"
            If MyItemName IsNot Nothing AndAlso MyItemName.Equals(String.Empty) = False Then
                baseFileName = MyItemName
            End If

            ' Tries 100001 candidates. Index 0 uses the bare base name, and every later index
            ' appends an underscore and the index.
            For i = 0 To 100000
                If i > 0 Then
                    MyItemName = baseFileName & "_" & i.ToString
                Else
                    MyItemName = baseFileName
                End If
                ' The path is joined with a literal backslash, so MyItemLocation is used exactly
                ' as given.
                flname = MyItemLocation & "\" & MyItemName & ".editor-cfg"
                ' This only checks for existence, so another process could still create the same
                ' file before the caller writes it.
                If Not IO.File.Exists(flname) Then
                    Return flname
                End If
                ' On the last candidate, MyItemName is switched to the base name plus a dot and a
                ' GUID, and the loop then ends.
                If i = 100000 Then
                    MyItemName = baseFileName & "." & GuidHelper.GetGUID(False, False)
                End If
            Next

            ' Reached only when all 100001 candidates exist. The return value is just the base
            ' name plus a GUID from a separate call, with no folder and no extension, unlike the
            ' path returned inside the loop.
            Return baseFileName & "." & GuidHelper.GetGUID(False, False)
        End Function

#End Region '--------------------------------------------------------------------------------------------------------

#Region "Query Editors"

        ''' <summary>
        ''' Builds the XML from the cube selected in CubePlayerResultsTableSource and overwrites
        ''' MyFilename with it. It then constructs a Solutions.QueryEditor from that file and
        ''' returns it only when the document is valid and MySolution.RegisterEditorQuery succeeds;
        ''' otherwise it returns Nothing. MyErrorInfo is passed straight to the registration call.
        ''' </summary>
        Private Function CreateQueryFile(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As QueryEditor

            'Here, we are using the QueryEditor Solution object that is create the File and do
            '      the verifications because a simple xml file doesn't achieve to do the necessary verifications
            '      that are necessary to create a valid file of QueryEditor Solution Object

            Try

                ' With no results source there is nothing to take the server, database, cube or
                ' MDX from, so Nothing is returned before any file is written.
                If CubePlayerResultsTableSource Is Nothing Then
                    Return Nothing
                End If


                ' First, create QueryEditor Xml file, with a basic and minimum xml structure.
                ' (Servers, Database, Cubes and Mdx are always required.
                ' Then, create and register the QueryEditor Solution

                'Try to create the xml file
                Dim xmlDoc As New CubePlayerXmlDocument
                Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                ' Create the root element
                Dim root As XmlElement = xmlDoc.CreateElement("QueryEditor")
                ' The item name is stored as given, and the description always starts out empty.
                root.SetAttribute("name", MyItemName)
                root.SetAttribute("description", "")
                xmlDoc.AppendChild(root)
                ' The declaration is created first but inserted in front of the root after the
                ' root is appended, so it ends up as the document's first node.
                xmlDoc.InsertBefore(xmlDeclaration, root)

                ' Create Servers element
                Dim element As XmlElement = xmlDoc.CreateElement("Server")
                ' This reads through QueryTableResult and SelectedCube, so if either is Nothing a
                ' NullReferenceException is caught below and Nothing is returned with no file
                ' written.
                element.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Server.DisplayName)
                root.AppendChild(element)

                ' Create Database element
                element = xmlDoc.CreateElement("Database")
                element.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Database.Name)
                root.AppendChild(element)

                ' Create cubes element
                element = xmlDoc.CreateElement("Cube")
                element.SetAttribute("name", CubePlayerResultsTableSource.QueryTableResult.SelectedCube.Name)
                root.AppendChild(element)

                ' Create query element
                element = xmlDoc.CreateElement("QueryCommand")
                root.AppendChild(element)
                ' The MDX goes into a CDATA section, so characters such as < and & in the query
                ' are stored without entity escaping.
                Dim node As XmlCDataSection = xmlDoc.CreateCDataSection(CubePlayerResultsTableSource.QueryTableResult.SourceMdx)
                element.AppendChild(node)

                ' Create the InternalQueries element
                element = xmlDoc.CreateElement("QueryInternalQueries")
                root.AppendChild(element)

                ' Create the QueryParameters element
                element = xmlDoc.CreateElement("QueryParameters")
                root.AppendChild(element)

                ' Create the QueryLayouts element
                element = xmlDoc.CreateElement("QueryLayouts")
                root.AppendChild(element)

                ' Create the QueryProperties element
                element = xmlDoc.CreateElement("QueryProperties")
                root.AppendChild(element)

                ' Passing False for append truncates any existing file at MyFilename. The Finally
                ' block closes the writer even when Save throws, so the file handle is released
                ' before the outer Catch runs.
                Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                Try
                    xmlDoc.Save(sw)
                Finally
                    If sw IsNot Nothing Then sw.Close()
                End Try

                'Now to use the Solution Query Editor to create, verify and complete the new xml file
                Dim querySolution As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor(MySolution, MyFilename)
                ' The QueryEditor constructor reads the file just saved. When the document is
                ' invalid, Nothing is returned and the file is left in place.
                If querySolution.IsValidDocument Then
                    ' Registration can fail independently of validation, in which case Nothing is
                    ' returned while MyErrorInfo holds whatever the registration call set.
                    If MySolution.RegisterEditorQuery(querySolution, MyErrorInfo) Then
                        Return querySolution
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Catch Ex As Exception

            End Try

            ' Reached only after an exception was swallowed above; every other path has already
            ' returned.
            Return Nothing

        End Function

        ''' <summary>
        ''' Follows the same steps as CreateQueryFile, but the server, database and cube names and
        ''' the MDX come from qd, and there is no guard on the source. A Nothing qd therefore throws
        ''' inside the Try and yields Nothing.
        ''' </summary>
        Private Function CreateQueryFileFromDasboardPanel(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, ByVal qd As QueryDashBoardPanel) As QueryEditor


            'Here, we are using the QueryEditor Solution object that is create the File and do
            '      the verifications because a simple xml file doesn't achieve to do the necessary verifications
            '      that are necessary to create a valid file of QueryEditor Solution Object

            Try

                ' First, create QueryEditor Xml file, with a basic and minimum xml structure.
                ' (Servers, Database, Cubes and Mdx are always required.
                ' Then, create and register the QueryEditor Solution

                'Try to create the xml file
                Dim xmlDoc As New CubePlayerXmlDocument
                Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

                ' Create the root element
                Dim root As XmlElement = xmlDoc.CreateElement("QueryEditor")
                root.SetAttribute("name", MyItemName)
                root.SetAttribute("description", "")
                xmlDoc.AppendChild(root)
                xmlDoc.InsertBefore(xmlDeclaration, root)

                ' Create Servers element
                Dim element As XmlElement = xmlDoc.CreateElement("Server")
                ' The server name is qd.ServerName, whereas CreateQueryFile writes the server's
                ' DisplayName.
                element.SetAttribute("name", qd.ServerName)
                root.AppendChild(element)

                ' Create Database element
                element = xmlDoc.CreateElement("Database")
                element.SetAttribute("name", qd.DatabaseName)
                root.AppendChild(element)

                ' Create cubes element
                element = xmlDoc.CreateElement("Cube")
                element.SetAttribute("name", qd.CubeName)
                root.AppendChild(element)

                ' Create query element
                element = xmlDoc.CreateElement("QueryCommand")
                root.AppendChild(element)
                ' The panel's MdxCommand is stored in CDATA, the same way as the results-table MDX
                ' in CreateQueryFile.
                Dim node As XmlCDataSection = xmlDoc.CreateCDataSection(qd.MdxCommand)
                element.AppendChild(node)

                ' Create the InternalQueries element
                element = xmlDoc.CreateElement("QueryInternalQueries")
                root.AppendChild(element)

                ' Create the QueryParameters element
                element = xmlDoc.CreateElement("QueryParameters")
                root.AppendChild(element)

                ' Create the QueryLayouts element
                element = xmlDoc.CreateElement("QueryLayouts")
                root.AppendChild(element)

                ' Create the QueryProperties element
                element = xmlDoc.CreateElement("QueryProperties")
                root.AppendChild(element)

                ' This also overwrites MyFilename, and the writer is closed in Finally before any
                ' exception reaches the outer Catch.
                Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                Try
                    xmlDoc.Save(sw)
                Finally
                    If sw IsNot Nothing Then sw.Close()
                End Try

                'Now to use the Solution Query Editor to create, verify and complete the new xml file
                Dim querySolution As New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor(MySolution, MyFilename)
                ' When validation fails, the file written above remains on disk and Nothing is
                ' returned.
                If querySolution.IsValidDocument Then
                    If MySolution.RegisterEditorQuery(querySolution, MyErrorInfo) Then
                        Return querySolution
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Catch Ex As Exception

            End Try

            ' Reached only after an exception was swallowed, including one from a Nothing qd or
            ' from the file write.
            Return Nothing

        End Function

#End Region

    End Class
End Namespace
