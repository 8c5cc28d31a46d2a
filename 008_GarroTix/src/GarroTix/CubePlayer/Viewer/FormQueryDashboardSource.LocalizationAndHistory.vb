' Localizes the dashboard viewer's menus, keeps a query history for each panel, and writes copies
' of the dashboard to disk. Each dashboard panel's history lives in a CPInternalPanel keyed by the
' panel's ObjectID, inside a CPInternalPanels collection that is created on first use. Reading
' CPInternalPanel finds or creates the current panel's entry and, while it has no queries, seeds
' it with one query built from the results table's source MDX and the panel's exception settings.
' The history wrappers and Move methods all go through that property, so each call can trigger the
' seeding and does nothing when no panel is current. OnNewDashboard and ChangeOrientation
' serialize the tagged dashboard into a new file under a GUID-named folder, reload it, and
' register it in the dashboard explorer; ChangeOrientation also swaps its direction.
Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Type
Imports System.Management
Imports System.Data
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Imports C1.Win.C1FlexGrid
Imports C1.C1Preview
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Preview.Export
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1Input
Imports C1.Win.C1Chart

Imports Microsoft.ReportingServices.RdceMap.Common

Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Interfaces.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd.KPIDesigner
Imports GarroTix.Forms.MSOLAP80.AnalysisServerExplorer
Imports GarroTix.FileLib.FileLib
Imports GarroTix.Common.ExcelExport
Imports GarroTix.Common.ExcelExport.Application
Imports GarroTix.WinForms
Imports GarroTix.Common.ExcelExport.BusinessObjects
Imports GarroTix.Controls.MSOlap80.InteropAdomd.FormatCells
Imports GarroTix.ABCAnalysis
Imports GarroTix.CommonDefinitions.GlobalVariables
Imports GarroTix.Forms.MSOlap80.InteropAdomd.CommonDefinitions
Imports GarroTix.CubePlayer.Common.Keys
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Styling
Imports GarroTix.Connectors.MSOLAP80.AdomdInterop.Dimensions
Imports GarroTix.Connectors.MSOLAP80.AdomdInterop.QueryContext

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd.NamedSets
Imports GarroTix.Controls.MSOlap80.InteropAdomd.GraphType
Imports GarroTix.OrionCommon.SolutionsTree
Imports Microsoft.ReportViewer.WinForms
Imports MdxEditorControl.Forms
Imports GarroTix.Windows.Forms
Imports GarroTix.FileLib.FileLib.FileLib
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Functions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Imports FileSystem = Microsoft.VisualBasic.FileIO.FileSystem
Imports GarroTix.ProcessExplorerHelper
Imports C1.Win.C1Chart3D
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames



Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
	Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
	Implements GarroTix.Utility.Documents.ISavableDocument

#Region "Metode koje definiraju lokalizaciju forme"

	''' <summary>
	''' Calls the base first so its texts are set before these menu captions are applied from
	''' CubePlayerLocalization resources. The union, intersect and difference items are checked for
	''' Nothing before use. Any exception ends the remaining assignments silently, leaving the later
	''' menus with their previous text.
	''' </summary>
	Public Overrides Sub ResetLocalization()

		MyBase.ResetLocalization()
		Try

			'//Menu Grid
			Me.mvarMenuGrid.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_TABLE
			'//Menu Graph
			Me.mvarMenuGraph.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_TOP_GRAPH
			'//Menu Refresh
			Me.mvarMenuRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH
			'//Mmenu Properties
			Me.mvarMenuProperties.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_PROPERTIES
			'//Menu New Window
			Me.mvarMenuNewWindow.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOWS_NEW_WINDOW
			'//Menu Add to document
			Me.mvarMenuAddToDocument.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_DOCUMENT_GENERATOR
			'//Menu Add To Static Report
			Me.mvarMenuAddToStaticReport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_STATIC_GENERATOR
			'//Menu Export To Excel
			Me.mvarMenuExportToExcel.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT_TO_EXCEL

			'//Menu Copy
			Me.mvarMenuCopy.Text = My.Resources.CubePlayerLocalization.ELEMENT_COPY_PANEL
			'//Menu Paste
			Me.mvarMenuPaste.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_PANEL
			'//Menu Paste Member
			Me.mvarMenuPasteMember.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_MEMBER
			'//Menu PasteSpecial

			Me.mvarMenuPasteSpecial.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_SPECIAL


			'//menu Paste Special complement
			Me.mvarMenuPasteSpecialComplete.Text = My.Resources.CubePlayerLocalization.ELEMENT_ISOLATE
			'//Menu Paste column
			Me.mvarMenuPasteSpecialColumn.Text = My.Resources.CubePlayerLocalization.ELEMENT_COLUMN

			'//Menu Paste Row
			Me.mvarMenuPasteSpecialRow.Text = My.Resources.CubePlayerLocalization.ELEMENT_ROW

			'//Menu Paste Filter
			Me.mvarMenuPasteSpecialFilter.Text = My.Resources.CubePlayerLocalization.ELEMENT_FILTER

			'//Menu Union
			If Me.mvarMenuUnion IsNot Nothing Then
				Me.mvarMenuUnion.Text = My.Resources.CubePlayerLocalization.ELEMENT_AS_UNION
			End If

			'//Menu Intersect
			If Me.mvarMenuIntersect IsNot Nothing Then
				Me.mvarMenuIntersect.Text = My.Resources.CubePlayerLocalization.ELEMENT_AS_INTERSECT
			End If

			'//Menu Difference
			If Me.mvarMenuDifference IsNot Nothing Then
				Me.mvarMenuDifference.Text = My.Resources.CubePlayerLocalization.ELEMENT_AS_DIFFERENCE
			End If


		Catch ex As Exception

		End Try


	End Sub


#End Region
	

	''' <summary>
	''' CPInternalPanels je kolekcija internih CubePlayer panela koji stanje panela drže na CPInteralQuery objektima
	''' Ovi objekti su ustvari kao i History, i njihova svrha je da drže stanja panela . DODATAK, i ja mislim da ovo pokriva
	''' i potrebu oko BackForwarda i potrebu za mišljenje bez history
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CPInternalPanels() As CPInternalPanels
		Get
			' Created on first read, so callers never get Nothing from this property.
			If Me.mvarCPInternalPanels Is Nothing Then
				Me.mvarCPInternalPanels = New CPInternalPanels()
			End If
			Return Me.mvarCPInternalPanels
		End Get

	End Property

    ''' <summary>
    ''' Reading this property has side effects. It finds or creates the internal panel for the
    ''' current panel's ObjectID, registers it, and seeds a first history entry for it if it
    ''' has none. It returns Nothing only when there is no current panel source or dashboard panel.
    ''' </summary>
    Public ReadOnly Property CPInternalPanel() As CPInternalPanel
        Get
            If Me.CurrentPanelSource Is Nothing Then Return Nothing
            If Me.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Return Nothing
            Dim aCPInternalPanel As CPInternalPanel = Nothing

            If Me.CPInternalPanels.Count > 0 Then
                ' The lookup by ObjectID is skipped on an empty collection; when no panel is found
                ' the variable stays Nothing and a new panel is created below.
                aCPInternalPanel = Me.CPInternalPanels(Me.CurrentPanelSource.QueryDashBoardPanel.ObjectID)
            End If
            If aCPInternalPanel Is Nothing Then
                aCPInternalPanel = New CPInternalPanel(Me.CurrentPanelSource.QueryDashBoardPanel.ObjectID)
            End If


            If aCPInternalPanel IsNot Nothing Then
                Me.CPInternalPanels.Add(aCPInternalPanel, True)
                ' Seeding happens only while the panel has no queries, so a panel with history
                ' keeps it; a newly created panel that gets seeded ends up with one entry whose
                ' Index is 1.
                If aCPInternalPanel.CPInternalQueries.Count = 0 Then
                    ZabiljeziPrveMjere(aCPInternalPanel)
                End If
            End If


            ' Seeds only the current panel if it still has no queries; other panels are seeded
            ' when they become current. Errors are swallowed so the getter still returns the current panel.
            Try

                Dim apanel As CPInternalPanel
                For Each apanel In Me.CPInternalPanels
                    If apanel Is aCPInternalPanel AndAlso apanel.CPInternalQueries.Count = 0 Then
                        ZabiljeziPrveMjere(apanel)
                    End If
                Next

            Catch ex As Exception

            End Try


            Return aCPInternalPanel
        End Get
    End Property

    ''' <summary>
    ''' Adds the first history entry to a panel. Nothing is added unless a results table source
    ''' exists, it has a QueryTableResult, and that result's SourceMdx is non-empty. Otherwise the
    ''' panel stays empty and seeding is attempted again on the next read of CPInternalPanel.
    ''' </summary>
    Private Sub ZabiljeziPrveMjere(myCPInternalPanel As CPInternalPanel)
		Dim aCPInternalQuery As New CPInternalQuery

		' The entry gets fixed names here, not names taken from the query.
		aCPInternalQuery.UniqueName = "Tata"
		aCPInternalQuery.ShortName = "Tata"
		aCPInternalQuery.FriendlyName = "[tata]"


		If Me.CubePlayerResultsTableSource IsNot Nothing Then
			' The cast expects the results table source to be a CubePlayerTableSource.
			If CType(Me.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult IsNot Nothing Then
				aCPInternalQuery.MdxCommand = CType(Me.CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.SourceMdx



				Dim lMeasures As QueryContext.QueryMeasures = Nothing
                lMeasures = New QueryContext.QueryMeasures

                If aCPInternalQuery.MdxCommand <> "" Then

                    If CurrentPanelSource.QueryDashBoardPanel.IsExceptionDefined Then
                    End If

                    ' The panel's exception flag is copied to the entry; when it is set, each
                    ' QueryException becomes a QueryMeasure with its limits and two back colors.
                    aCPInternalQuery.IsExceptionDefined = CurrentPanelSource.QueryDashBoardPanel.IsExceptionDefined

                    If (CurrentPanelSource.QueryDashBoardPanel.IsExceptionDefined) Then
                        Dim myMaxStyle As String
                        Dim myMinStyle As String


                        Dim tmpMaxStyle As String = ""
                        Dim tmpMinStyle As String = ""


                        Dim aQueryException As QueryException
                        Dim aQueryMeasure As QueryMeasure = Nothing

                        For Each aQueryException In CurrentPanelSource.QueryDashBoardPanel.QueryExceptions

                            aQueryMeasure = New QueryContext.QueryMeasure
                            aQueryMeasure.MeasureName = aQueryException.ItemUniqueName
                            aQueryMeasure.MeasureCaption = aQueryException.ItemName
                            aQueryMeasure.IsExceptionDefined = True
                            aQueryMeasure.ExcludeEmptyCells = aQueryException.ExcludeEmptyCells
                            ' If the MaxValue assignment throws, the MinValue assignment is
                            ' skipped as well. ResetExceptionsM below still receives the raw
                            ' values from the exception.
                            Try
                                aQueryMeasure.MaximumValue = aQueryException.MaxValue
                                aQueryMeasure.MinimumValue = aQueryException.MinValue
                            Catch ex As Exception

                            End Try
                            aQueryMeasure.ResetExceptionsM(aQueryException.MaxValue, aQueryException.MinValue, True, True, "", "")
                            myMaxStyle = aQueryException.MaxStyle
                            myMinStyle = aQueryException.MinStyle


                            If True Then
                                tmpMaxStyle = aQueryException.MaxStyle
                                tmpMinStyle = aQueryException.MinStyle

                                ' Styles are separated by ';'. With more than two parts only the
                                ' second part is kept, and if that part has fewer than three comma
                                ' parts its BackColor: prefix is dropped. For example
                                ' 'A;BackColor:Red;B' becomes 'Red', while 'A;BackColor: 255, 0,
                                ' 0;B' stays 'BackColor: 255, 0, 0' for the RGB branch below. With
                                ' two or fewer parts the whole string is used.
                                Dim iArray() As String = Split(tmpMaxStyle, ";")
                                Dim aArray() As String = Split(tmpMinStyle, ";")

                                If iArray.Length > 2 Then
                                    tmpMaxStyle = iArray(1)

                                    Dim zArray As String() = Split(tmpMaxStyle, ",")
                                    If zArray.Length < 3 Then
                                        tmpMaxStyle = Replace(tmpMaxStyle, "BackColor:", "")
                                    End If


                                End If
                                If aArray.Length > 2 Then


                                    tmpMinStyle = aArray(1)

                                    Dim zArray As String() = Split(tmpMinStyle, ",")
                                    If zArray.Length < 3 Then
                                        tmpMinStyle = Replace(tmpMinStyle, "BackColor:", "")
                                    End If

                                End If
                            End If


                            If True Then
                                Dim maxColor As Color = Color.FromName(tmpMaxStyle)
                                Dim minColor As Color = Color.FromName(tmpMinStyle)
                                Dim iArray() As String

                                ' A value that still starts with BackColor is read as an RGB
                                ' triple: the prefix and spaces are removed and the rest is split
                                ' on commas, so '255,0,0' gives opaque red. Anything but three
                                ' parts, a part that does not convert to Integer, or a component
                                ' outside 0 to 255 gives opaque black (255,0,0,0). Any other value
                                ' is treated as a color name.
                                If Not tmpMaxStyle.StartsWith("BackColor") Then
                                    maxColor = Color.FromName(tmpMaxStyle)
                                Else
                                    tmpMaxStyle = Replace(tmpMaxStyle, "BackColor:", "")
                                    tmpMaxStyle = Replace(tmpMaxStyle, " ", "")
                                    iArray = Split(tmpMaxStyle, ",")
                                    If iArray.Length = 3 Then
                                        Try
                                            maxColor = Color.FromArgb(255, CType(iArray(0), Integer), CType(iArray(1), Integer), CType(iArray(2), Integer))
                                        Catch ex As Exception
                                            maxColor = Color.FromArgb(255, 0, 0, 0)
                                        End Try
                                    Else
                                        maxColor = Color.FromArgb(255, 0, 0, 0)
                                    End If
                                End If


                                ' Same parsing as above, applied to the minimum style.
                                If Not tmpMinStyle.StartsWith("BackColor") Then
                                    minColor = Color.FromName(tmpMinStyle)
                                Else
                                    tmpMinStyle = Replace(tmpMinStyle, "BackColor:", "")
                                    tmpMinStyle = Replace(tmpMinStyle, " ", "")
                                    iArray = Split(tmpMinStyle, ",")
                                    If iArray.Length = 3 Then
                                        Try
                                            minColor = Color.FromArgb(255, CType(iArray(0), Integer), CType(iArray(1), Integer), CType(iArray(2), Integer))
                                        Catch ex As Exception
                                            minColor = Color.FromArgb(255, 0, 0, 0)
                                        End Try
                                    Else
                                        minColor = Color.FromArgb(255, 0, 0, 0)
                                    End If
                                End If


                                aQueryMeasure.MaximumBackColor = maxColor
                                aQueryMeasure.MinimumBackColor = minColor

                                ' Only measures built from exceptions are collected; with no
                                ' exceptions defined the list stays empty.
                                lMeasures.Add(aQueryMeasure)

                            End If

                        Next

                    End If

                    ' Tag and QueryMeasures share one handler: if reading QueryHistories.Parent
                    ' throws, the measures are not assigned either, but the entry is still added
                    ' below.
                    Try
                        aCPInternalQuery.Tag = CurrentPanelSource.QueryDashBoardPanel.QueryHistories.Parent
                        aCPInternalQuery.QueryMeasures = lMeasures.Clone
                    Catch ex As Exception

                    End Try


                    ' Index is assigned after Add so it equals the new count, which makes the
                    ' indexes 1-based. CurrentHistoryIndex is set to the same value, so the
                    ' current position is this newest entry.
                    myCPInternalPanel.CPInternalQueries.Add(aCPInternalQuery, True)
                    aCPInternalQuery.Index = myCPInternalPanel.CPInternalQueries.Count


                    myCPInternalPanel.CurrentHistoryIndex = myCPInternalPanel.CPInternalQueries.Count
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the current panel's history and does nothing without a current panel. The
    ''' property is read twice, so its lookup, registration and seeding check run on each read.
    ''' </summary>
    Private Sub UpdateHistory(ByRef MyHistory As QueryHistory)
        If Me.CPInternalPanel Is Nothing Then
            Exit Sub
        End If
        Me.CPInternalPanel.UpdateHistory(MyHistory)

    End Sub

    ''' <summary>
    ''' Same forwarding as UpdateHistory, but to the panel's UpdateHistory1.
    ''' </summary>
    Private Sub UpdateHistory1(ByRef MyHistory As QueryHistory)
        If Me.CPInternalPanel Is Nothing Then
            Exit Sub
        End If
        Me.CPInternalPanel.UpdateHistory1(MyHistory)

    End Sub


    ''' <summary>
    ''' Refreshes the history menus from the current panel only; other panels' histories are not
    ''' touched.
    ''' </summary>
    Friend Sub UpdateHistoryMenus()
        If Me.CPInternalPanel Is Nothing Then Exit Sub
        Me.CPInternalPanel.UpdateHistoryMenus()
    End Sub


    ''' <summary>
    ''' The Move methods navigate the current panel's history. They do nothing when no panel source
    ''' or dashboard panel is current.
    ''' </summary>
    Friend Sub MoveFirst()

        If Me.CPInternalPanel Is Nothing Then Exit Sub
        Me.CPInternalPanel.MoveFirst()

    End Sub

    Friend Sub MovePrevious()

        If Me.CPInternalPanel Is Nothing Then Exit Sub
        Me.CPInternalPanel.MovePrevious()

    End Sub

    Friend Sub MoveNext()
        If Me.CPInternalPanel Is Nothing Then Exit Sub
        Me.CPInternalPanel.MoveNext()

    End Sub


    Friend Sub MoveLast()
        If Me.CPInternalPanel Is Nothing Then Exit Sub
        Me.CPInternalPanel.MoveLast()

    End Sub


    ''' <summary>
    ''' Copies the dashboard held in Tag to a new file and registers it. Tag must be exactly a
    ''' QueryDashBoard, since the GetType comparison rejects derived types. The project explorer and
    ''' its dashboard control must also exist; otherwise nothing happens.
    ''' </summary>
    Friend Sub OnNewDashboard()
        If Me.QueryDashBoard Is Nothing Then Exit Sub
        Dim myCurrentDashBoard As QueryDashBoard

        Dim myCommand As String = ""
        Dim myFullPath As String = ""
        Dim myDescription As String = ""
        Dim myXmlContent As String = ""
        Dim myBaseName As String = ""
        If Me.Tag Is Nothing Then
            Exit Sub
        End If
        If Not Me.Tag.GetType Is GetType(QueryDashBoard) Then
            Exit Sub
        End If
        If FormMain.MainForm.DCProjectExplorer Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then Exit Sub
        myCurrentDashBoard = CType(Me.Tag, QueryDashBoard)
        myBaseName = myCurrentDashBoard.ItemName
        Try

            ' Each call uses a fresh GUID-named folder under the mail directory, so the file goes
            ' to that folder as the dashboard's ItemName plus .dashboard-cfg.
            myFullPath = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            myCommand = myFullPath & "\" & myBaseName & ".dashboard-cfg"

            myXmlContent = myCurrentDashBoard.GetInnerXML()
            ' Empty inner XML ends the method here, before any folder is created.
            If myXmlContent = "" Then Exit Sub


            ' Creating the subfolder named after the dashboard also creates the GUID folder, which
            ' the save below needs. An existing subfolder is deleted with its contents first.
            Dim aDir As New IO.DirectoryInfo(myFullPath & "\" & myBaseName)

            If aDir.Exists Then aDir.Delete(True)

            aDir.Create()

            Dim aXmlDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument

            Dim XmlDeclaration As XmlDeclaration = aXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            ' The root carries the name, an empty location, the direction as its declared name and
            ' an empty description; the dashboard's inner XML becomes its children.
            Dim XmlNodeElement As XmlElement = aXmlDocument.CreateElement("QueryDashBoard")
            XmlNodeElement.SetAttribute("name", myBaseName)
            XmlNodeElement.SetAttribute("location", "")
            XmlNodeElement.SetAttribute("Direction", DeclaredName(myCurrentDashBoard.Direction))

            XmlNodeElement.SetAttribute("description", myDescription)


            aXmlDocument.AppendChild(XmlNodeElement)
            ' The declaration is inserted ahead of the root so it is the document's first node.
            aXmlDocument.InsertBefore(XmlDeclaration, XmlNodeElement)
            ' InnerXml is set after the root is attached; content that does not parse throws, and
            ' the method ends without writing.
            XmlNodeElement.InnerXml = myXmlContent

            aXmlDocument.Save(CStr(myCommand))


            ' The written file is loaded back. Only a valid document is passed to
            ' SaveQueryDashBoard together with the original and then added to the explorer. Any
            ' exception along the way is swallowed, so a failure just ends the method.
            Dim myDashboard As New QueryDashBoard(FormMain.MainForm.SolutionClient, myCommand)

            If myDashboard.IsValidDocument Then

                Me.SaveQueryDashBoard(myCurrentDashBoard, myDashboard)

                Dim myDashBoardInfo As System.IO.FileInfo = New FileInfo(myCommand)
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(myDashBoardInfo, False, False, True, True)

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Works like OnNewDashboard, except that the copy gets the opposite Direction: Horizontal
    ''' becomes Vertical and Vertical becomes Horizontal.
    ''' </summary>
    Friend Sub ChangeOrientation()
        If Me.QueryDashBoard Is Nothing Then Exit Sub
        Dim myCurrentDashBoard As QueryDashBoard

        Dim myCommand As String = ""
        Dim myFullPath As String = ""
        Dim myDescription As String = ""
        Dim myXmlContent As String = ""
        Dim myBaseName As String = ""
        If Me.Tag Is Nothing Then
            Exit Sub
        End If
        If Not Me.Tag.GetType Is GetType(QueryDashBoard) Then
            Exit Sub
        End If
        If FormMain.MainForm.DCProjectExplorer Is Nothing Then
            Exit Sub
        End If
        If FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl Is Nothing Then Exit Sub
        myCurrentDashBoard = CType(Me.Tag, QueryDashBoard)
        myBaseName = myCurrentDashBoard.ItemName
        Try

            myFullPath = FormMain.MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            myCommand = myFullPath & "\" & myBaseName & ".dashboard-cfg"

            myXmlContent = myCurrentDashBoard.GetInnerXML()
            If myXmlContent = "" Then Exit Sub


            Dim aDir As New IO.DirectoryInfo(myFullPath & "\" & myBaseName)

            If aDir.Exists Then aDir.Delete(True)

            aDir.Create()

            Dim aXmlDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument

            Dim XmlDeclaration As XmlDeclaration = aXmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim XmlNodeElement As XmlElement = aXmlDocument.CreateElement("QueryDashBoard")
            XmlNodeElement.SetAttribute("name", myBaseName)
            XmlNodeElement.SetAttribute("location", "")


            ' Only these two directions are swapped; any other value leaves the Direction
            ' attribute off the root.
            Select Case myCurrentDashBoard.Direction
                Case QueryDocumentDirection.Horizontal
                    XmlNodeElement.SetAttribute("Direction", NameOf(QueryDocumentDirection.Vertical))
                Case QueryDocumentDirection.Vertical
                    XmlNodeElement.SetAttribute("Direction", NameOf(QueryDocumentDirection.Horizontal))
            End Select


            XmlNodeElement.SetAttribute("description", myDescription)


            aXmlDocument.AppendChild(XmlNodeElement)
            aXmlDocument.InsertBefore(XmlDeclaration, XmlNodeElement)
            XmlNodeElement.InnerXml = myXmlContent

            ' This copy is written through a StreamWriter that uses the default CubePlayer
            ' encoding and overwrites any existing file, instead of being saved by path.
            Dim myStreamWriter As New System.IO.StreamWriter(CStr(myCommand), False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)


            aXmlDocument.Save(myStreamWriter)
            ' The writer is closed here so the file is flushed and released before QueryDashBoard
            ' reads it below.
            If Not myStreamWriter Is Nothing Then myStreamWriter.Close()

            Dim myDashboard As New QueryDashBoard(FormMain.MainForm.SolutionClient, myCommand)

            If myDashboard.IsValidDocument Then

                Me.SaveQueryDashBoard(myCurrentDashBoard, myDashboard)

                Dim myDashBoardInfo As System.IO.FileInfo = New FileInfo(myCommand)
                FormMain.MainForm.DCProjectExplorer.DashBoardExplorerControl.AddExistingDashBoard(myDashBoardInfo, False, False, True, True)

            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
