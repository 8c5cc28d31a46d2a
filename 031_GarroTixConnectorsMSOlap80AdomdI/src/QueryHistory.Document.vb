' Binds one history step to its own QueryInternalQuery element inside the parent query's XML
' document. Setting ItemRoot runs InitialiseDocument, which does four things in order: it caches
' each known child element in its own field, makes sure an MdxCommand element with a CDATA child
' exists, calls ReadQueryConfiguration, and then copies three string values from the parent
' through this step's setters. The AkString, TableOperationsListPacked and TableOperationsBaseMDX
' properties keep their text in a "value" attribute of the cached element. Each setter writes the
' whole document back to the parent's ItemFile. Those setters append to the item root, so ItemRoot
' must be set before they are used.
#Region " Imports "

Imports Microsoft.AnalysisServices.AdomdClient

Imports System
Imports System.Data.OleDb
Imports System.Xml
Imports System.Windows.Forms

Imports GarroTix.Common.Licensing
Imports GarroTix.Utility
Imports GarroTix.MiniGraph
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Move

#End Region




Partial Public Class QueryHistory
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, ILocalization

#Region " Variables "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Stores the new display time and also clears the short tooltip text held by this step.
    ''' </summary>
    Public Sub SetHistoryDisplayTime(ByVal DisplayTime As Double)

        Me.mvarQueryDisplayTime = DisplayTime

        Me.mvarShortTooltip = ""

    End Sub

#End Region

#Region " Properties "

#Region " General "

    ''' <summary>
    ''' Solution, Project and Client below all pass through to this parent, so each throws when the
    ''' parent is Nothing.
    ''' </summary>
    Public ReadOnly Property Parent() As QueryBase
        Get
            Return mvarParent
        End Get
    End Property

    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarParent.Solution
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            Return mvarParent.Project
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarParent.Client
        End Get
    End Property

    ''' <summary>
    ''' All Nothing checks come before the Trim checks, so Trim is never called on a missing name.
    ''' For example, a CubeName of "   " trims to length 0 and gives False. A query is executable
    ''' only with a parent and non-blank server, database and cube names.
    ''' </summary>
    Public Overrides ReadOnly Property IsExecutable() As Boolean
        Get

            If Parent Is Nothing Then
                Return False
            End If

            If Parent.ServerName Is Nothing Then
                Return False
            End If

            If Parent.DatabaseName Is Nothing Then
                Return False
            End If

            If Parent.CubeName Is Nothing Then
                Return False
            End If

            If Parent.ServerName.Trim.Length <= 0 Then
                Return False
            End If

            If Parent.DatabaseName.Trim.Length <= 0 Then
                Return False
            End If

            If Parent.CubeName.Trim.Length <= 0 Then
                Return False
            End If

            Return True

        End Get
    End Property

#End Region

#Region " QueryDefinition "

    ''' <summary>
    ''' Every assignment re-runs InitialiseDocument, even assigning the same element again or
    ''' Nothing. Nothing leaves the step marked invalid.
    ''' </summary>
    Friend Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
        Set(ByVal Value As XmlElement)

            mvarItemRoot = Value

            Me.InitialiseDocument()

        End Set
    End Property

    ''' <summary>
    ''' Any exception not caught by an inner Try ends here silently, and the document stays invalid.
    ''' </summary>
    Private Sub InitialiseDocument()

        Try

            ' Cleared first so that every early Exit Sub and every swallowed exception leaves the
            ' step invalid. Only the last step sets it back to True.
            mvarIsValidDocument = False

            If Me.mvarItemRoot Is Nothing Then
                Exit Sub
            End If

            If Not mvarItemRoot.Name = "QueryInternalQuery" Then
                Exit Sub
            End If

            If mvarItemRoot.Attributes.Count <= 0 Then
                Exit Sub
            End If

            If mvarItemRoot.ChildNodes.Count <= 0 Then
                Exit Sub
            End If

            ' The name attribute must be the first attribute. For example, <QueryInternalQuery
            ' id="1" name="Q"> is rejected even though it has a name.
            If Not mvarItemRoot.Attributes(0).Name.Equals("name") Then
                Exit Sub
            End If

            Me.mvarItemName = mvarItemRoot.Attributes("name").Value

            ' The name is already stored at this point, so a blank name still replaces the old
            ' ItemName while the step stays invalid.
            If mvarItemName.Trim.Equals("") Then
                Exit Sub
            End If

            'Grabe the new first level items

            If mvarItemRoot.ChildNodes.Count > 0 Then

                Dim xmlNode As XmlElement
                Dim xmlNodeName As String

                ' Each child is converted to XmlElement. A comment or text child makes the
                ' conversion throw, and the outer Catch then ends initialisation with the step
                ' invalid.
                For Each xmlNode In mvarItemRoot.ChildNodes

                    xmlNodeName = xmlNode.Name

                    ' Names must match exactly, and unknown elements are ignored. If a name
                    ' appears twice, the later element is the one kept.
                    If xmlNodeName = "DrillType" Then
                        Me.mvarItemDrillType = xmlNode
                    ElseIf xmlNodeName = "MdxCommand" Then
                        mvarItemMdxCommand = xmlNode
                        If Not mvarItemMdxCommand.ChildNodes Is Nothing AndAlso mvarItemMdxCommand.ChildNodes.Count > 0 Then
                            ' Whatever the first child is, it is cached as the command's CDATA
                            ' node.
                            mvarItemMdxCommandCData = mvarItemMdxCommand.ChildNodes(0)
                        End If
                    ElseIf xmlNodeName = "TableDisplayMode" Then
                        Me.mvarItemTableDisplayMode = xmlNode
                    ElseIf xmlNodeName = "TableResultsDisplay" Then
                        Me.mvarItemTableResultsDisplay = xmlNode
                    ElseIf xmlNodeName = "GraphType" Then
                        Me.mvarItemGraphType = xmlNode
                    ElseIf xmlNodeName = "TableRowHeaderStyle" Then
                        Me.mvarItemQueryTableRowHeaderStyle = xmlNode
                    ElseIf xmlNodeName = "TableColumnHeaderStyle" Then
                        Me.mvarItemQueryTableColumnHeaderStyle = xmlNode
                    ElseIf xmlNodeName = "TableExtraRowHeaderStyle" Then
                        Me.mvarItemQueryTableExtraRowHeaderStyle = xmlNode
                    ElseIf xmlNodeName = "TableExtraColumnHeaderStyle" Then
                        Me.mvarItemQueryTableExtraColumnHeaderStyle = xmlNode
                    ElseIf xmlNodeName = "DataStyle" Then
                        Me.mvarItemQueryTableDataStyle = xmlNode
                    ElseIf xmlNodeName = "EmptyArea" Then
                        Me.mvarItemQueryTableEmptyAreaStyle = xmlNode
                    ElseIf xmlNodeName = "QuerySumsRightStyle" Then
                        Me.mvarItemQuerySumsRightStyle = xmlNode
                    ElseIf xmlNodeName = "QuerySumsBottomStyle" Then
                        Me.mvarItemQuerySumsBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QuerySumsRightBottomStyle" Then
                        Me.mvarItemQuerySumsRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSetRightStyle" Then
                        Me.mvarItemQueryPercentInSetRightStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSetBottomStyle" Then
                        Me.mvarItemQueryPercentInSetBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSetRightBottomStyle" Then
                        Me.mvarItemQueryPercentInSetRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSeriesRightStyle" Then
                        Me.mvarItemQueryPercentInSeriesRightStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSeriesBottomStyle" Then
                        Me.mvarItemQueryPercentInSeriesBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryPercentInSeriesRightBottomStyle" Then
                        Me.mvarItemQueryPercentInSeriesRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryMaxStyle" Then
                        Me.mvarItemQueryMaxStyle = xmlNode
                    ElseIf xmlNodeName = "QueryMinStyle" Then
                        Me.mvarItemQueryMinStyle = xmlNode
                    ElseIf xmlNodeName = "QueryAverageRightStyle" Then
                        Me.mvarItemQueryAverageRightStyle = xmlNode
                    ElseIf xmlNodeName = "QueryAverageBottomStyle" Then
                        Me.mvarItemQueryAverageBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryAverageRightBottomStyle" Then
                        Me.mvarItemQueryAverageRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryRankRightStyle" Then
                        Me.mvarItemQueryRankRightStyle = xmlNode
                    ElseIf xmlNodeName = "QueryRankBottomStyle" Then
                        Me.mvarItemQueryRankBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryRankRightBottomStyle" Then
                        Me.mvarItemQueryRankRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryDifferenceRightStyle" Then
                        Me.mvarItemQueryDifferenceRightStyle = xmlNode
                    ElseIf xmlNodeName = "QueryDifferenceBottomStyle" Then
                        Me.mvarItemQueryDifferenceBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QueryDifferenceRightBottomStyle" Then
                        Me.mvarItemQueryDifferenceRightBottomStyle = xmlNode
                    ElseIf xmlNodeName = "QuerySubtotalStyle" Then
                        Me.mvarItemQuerySubtotalStyle = xmlNode

                    ElseIf xmlNodeName = "TableRowHeaderLength" Then
                        Me.mvarItemQueryTableRowHeaderLength = xmlNode
                    ElseIf xmlNodeName = "TableColumnHeaderLength" Then
                        Me.mvarItemQueryTableColumnHeaderLength = xmlNode
                    ElseIf xmlNodeName = "QueryMeasuresStyles" Then
                        Me.mvarItemQueryMeasuresStyle = xmlNode
                    ElseIf xmlNodeName = "QueryMembersStyles" Then
                        Me.mvarItemQueryMembersStyle = xmlNode

                    ElseIf xmlNodeName = "TableStyleType" Then
                        Me.mvarItemQueryStyleType_Table = xmlNode
                    ElseIf xmlNodeName = "GraphStyleType" Then
                        Me.mvarItemQueryStyleType_Graph = xmlNode

                    ElseIf xmlNodeName = "QueryExceptionsEx" Then
                        Try
                            ' The saved exceptions are rebuilt from Base64 text in the element. If
                            ' that fails, the error goes to Ostalo.E and the remaining children
                            ' are still read.
                            mvarQueryExceptions = GarroTix.Utility.Poly.ObjectFromBase64(xmlNode.InnerText)
                        Catch ex As Exception
                            GarroTix.Utility.Ostalo.E(ex)
                        End Try

                    ElseIf xmlNodeName = "MeasurePosition" Then
                        mvarItemMeasurePosition = xmlNode
                    ElseIf xmlNodeName = "AkBool" Then
                        mvarItemAkBool = xmlNode
                    ElseIf xmlNodeName = "TableOperationsListPacked" Then
                        Me.mvarItemTableOperationsListPacked = xmlNode
                    ElseIf xmlNodeName = "TableOperationsBaseMDX" Then
                        Me.mvarTableOperationsBaseMDX = xmlNode
                    ElseIf xmlNodeName = "IsPivotTable" Then
                        Me.mvarIsPivottable = xmlNode
                    ElseIf xmlNodeName = "AkString" Then
                        Me.mvarItemAkString = xmlNode
                    ElseIf xmlNodeName = "CellProperties" Then
                        Me.mvarItemUseCellProperties = xmlNode
                    End If

                Next

            End If

            ' Records whether the repair steps below changed the document, so it is saved only
            ' when something was added.
            Dim blnSave As Boolean = False

            ' Creates a missing MdxCommand in the parent's document. This lets the CDATA checks
            ' and ReadQueryConfiguration rely on the element being there.
            If mvarItemMdxCommand Is Nothing Then
                mvarItemMdxCommand = mvarParent.QueryDocument.CreateElement("MdxCommand")
                mvarItemRoot.AppendChild(Me.mvarItemMdxCommand)
                blnSave = True
            End If

            If mvarItemMdxCommand.ChildNodes Is Nothing Then
                mvarItemMdxCommandCData = mvarParent.QueryDocument.CreateCDataSection("")
                mvarItemMdxCommand.AppendChild(mvarItemMdxCommandCData)
                blnSave = True
            End If

            ' An empty MdxCommand, including one just created above, gets an empty CDATA section
            ' so the command text has a node to live in.
            If mvarItemMdxCommand.ChildNodes.Count <= 0 Then
                mvarItemMdxCommandCData = mvarParent.QueryDocument.CreateCDataSection("")
                mvarItemMdxCommand.AppendChild(mvarItemMdxCommandCData)
                blnSave = True
            End If

            ' A last guard in case the command had children but no cached CDATA node. It appends a
            ' further empty section rather than reusing an existing child.
            If mvarItemMdxCommandCData Is Nothing Then
                mvarItemMdxCommandCData = mvarParent.QueryDocument.CreateCDataSection("")
                mvarItemMdxCommand.AppendChild(mvarItemMdxCommandCData)
                blnSave = True
            End If

            ' Writes the repaired structure to the parent's ItemFile before the configuration is
            ' read.
            If blnSave Then
                mvarParent.QueryDocument.Save(mvarParent.ItemFile)
            End If

            ' Runs only after the command element is known to exist. The document is then saved
            ' again whether or not anything was repaired.
            Me.ReadQueryConfiguration()

            mvarParent.QueryDocument.Save(mvarParent.ItemFile)

            ' Each of the three copies has its own Try, so a failure shows a message box and the
            ' next copy still runs. All three show the same "History - AkString" text. Each
            ' assignment goes through a setter that saves the document again.
            Try
                ' A parent value of Nothing is stored as "". The setter still creates the element
                ' and writes an empty value attribute.
                If Not mvarParent.ItemAkString Is Nothing Then
                    AkString = mvarParent.ItemAkString
                Else
                    AkString = ""
                End If
            Catch ex As Exception
                MessageBox.Show("History - AkString", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Try
                If Not mvarParent.itemTableOperationsListPacked Is Nothing Then
                    TableOperationsListPacked = mvarParent.itemTableOperationsListPacked
                Else
                    TableOperationsListPacked = ""
                End If
            Catch ex As Exception
                MessageBox.Show("History - AkString", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            Try
                If Not mvarParent.itemTableOperationsBaseMDX Is Nothing Then
                    TableOperationsBaseMDX = mvarParent.itemTableOperationsBaseMDX
                Else
                    TableOperationsBaseMDX = ""
                End If
            Catch ex As Exception
                MessageBox.Show("History - AkString", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' Reached only if no step outside the three inner Try blocks threw.
            mvarIsValidDocument = True

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" unless the first attribute is named "value" and holds non-blank text. A padded
    ''' value comes back untrimmed: " x " returns " x ", while "  " returns "".
    ''' </summary>
    Public Property AkString() As String
        Get

            If mvarItemAkString Is Nothing Then
                Return ""
            End If

            If mvarItemAkString.Attributes.Count <= 0 Then
                Return ""
            End If

            If Not mvarItemAkString.Attributes(0).Name = "value" Then
                Return ""
            End If

            If mvarItemAkString.Attributes(0).Value Is Nothing Then
                Return ""
            End If

            If mvarItemAkString.Attributes(0).Value.Trim = "" Then
                Return ""
            End If

            Return mvarItemAkString.Attributes(0).Value

        End Get
        Set(ByVal value As String)

            ' The element is created lazily, which needs both the item root and the parent's
            ' document. A new element gets "value" as its first attribute, so the getter finds it.
            ' If an existing element has a different first attribute, the getter still returns ""
            ' after a set.
            If mvarItemAkString Is Nothing Then
                mvarItemAkString = mvarParent.QueryDocument.CreateElement("AkString")
                mvarItemRoot.AppendChild(mvarItemAkString)
            End If

            mvarItemAkString.SetAttribute("value", value)

            ' Every assignment saves the whole query document to disk, even when the value has not
            ' changed.
            Me.mvarParent.QueryDocument.Save(Me.mvarParent.ItemFile)

        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as AkString: the first attribute must be "value", blank reads as "",
    ''' and each set saves the document.
    ''' </summary>
    Public Property TableOperationsListPacked() As String
        Get

            If mvarItemTableOperationsListPacked Is Nothing Then
                Return ""
            End If

            If mvarItemTableOperationsListPacked.Attributes.Count <= 0 Then
                Return ""
            End If

            If Not mvarItemTableOperationsListPacked.Attributes(0).Name = "value" Then
                Return ""
            End If

            If mvarItemTableOperationsListPacked.Attributes(0).Value Is Nothing Then
                Return ""
            End If

            If mvarItemTableOperationsListPacked.Attributes(0).Value.Trim = "" Then
                Return ""
            End If

            Return mvarItemTableOperationsListPacked.Attributes(0).Value

        End Get
        Set(ByVal value As String)

            ' Created on the first set and appended under the item root, so it is found on the
            ' next InitialiseDocument.
            If mvarItemTableOperationsListPacked Is Nothing Then
                mvarItemTableOperationsListPacked = mvarParent.QueryDocument.CreateElement("TableOperationsListPacked")
                mvarItemRoot.AppendChild(mvarItemTableOperationsListPacked)
            End If

            mvarItemTableOperationsListPacked.SetAttribute("value", value)

            Me.mvarParent.QueryDocument.Save(Me.mvarParent.ItemFile)

        End Set
    End Property

    ''' <summary>
    ''' Same pattern again, backed by the TableOperationsBaseMDX element that InitialiseDocument
    ''' caches.
    ''' </summary>
    Public Property TableOperationsBaseMDX() As String
        Get

            If mvarTableOperationsBaseMDX Is Nothing Then
                Return ""
            End If

            If mvarTableOperationsBaseMDX.Attributes.Count <= 0 Then
                Return ""
            End If

            If Not mvarTableOperationsBaseMDX.Attributes(0).Name = "value" Then
                Return ""
            End If

            If mvarTableOperationsBaseMDX.Attributes(0).Value Is Nothing Then
                Return ""
            End If

            If mvarTableOperationsBaseMDX.Attributes(0).Value.Trim = "" Then
                Return ""
            End If

            Return mvarTableOperationsBaseMDX.Attributes(0).Value

        End Get
        Set(ByVal value As String)

            ' Like the other setters, a missing element is appended to the item root before the
            ' attribute is written and the file is saved.
            If mvarTableOperationsBaseMDX Is Nothing Then
                mvarTableOperationsBaseMDX = mvarParent.QueryDocument.CreateElement("TableOperationsBaseMDX")
                mvarItemRoot.AppendChild(mvarTableOperationsBaseMDX)
            End If

            mvarTableOperationsBaseMDX.SetAttribute("value", value)

            Me.mvarParent.QueryDocument.Save(Me.mvarParent.ItemFile)

        End Set
    End Property

#End Region

#End Region

End Class
