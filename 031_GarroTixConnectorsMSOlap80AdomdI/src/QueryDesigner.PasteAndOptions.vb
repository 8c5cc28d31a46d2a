' Copies, re-targets and exposes the settings of a saved query definition held as XML. SetInnerXML
' and Paste overwrite this definition with another designer's content, either the whole root XML
' or a chosen set of display, graph, option and panel values. ChangeConnection rewrites the
' server, database and cube names, and also the cube inside the MDX command. The boolean and
' string properties read and write a "value" attribute on single XML elements. Each writer
' persists by saving QueryDocument to mvarItemFile, and failures inside the Try blocks are caught
' and dropped, leaving whatever was already written.
Imports System
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FileLibrary
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Exceptions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Obsolete
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utility
Partial Public Class QueryDesigner
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region "Delegates and Events"

    ''' <summary>
    ''' Replaces all child content of the root element with the given XML, saves it, then rebuilds
    ''' state through InitialiseDocument so the cached element references match the new content. If
    ''' assigning the XML throws, the exception is caught and nothing after it runs, so the file is
    ''' neither saved nor reinitialised.
    ''' </summary>
    Public Sub SetInnerXML(ByVal MyInnerXML As String)
        Try
            ' InnerXml keeps the root element itself, with its attributes, and swaps only its
            ' children.
            mvarItemRoot.InnerXml = MyInnerXML
            QueryDocument.Save(mvarItemFile)
            InitialiseDocument()
        Catch ex As Exception
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Copies settings from another designer into this one. With MyIncludeDef the source's whole
    ''' root XML replaces this definition. Otherwise only the listed display, style, graph, option
    ''' and panel values are copied property by property, and each setter saves the file as it goes.
    ''' IncludeExceptions only matters in the property-by-property path.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryDesigner, Optional ByVal MyIncludeDef As Boolean = False, Optional ByVal IncludeExceptions As Boolean = True)
        If MyIncludeDef Then
            Try
                'Additional Properties
                If MySource Is Nothing Then Exit Sub
                ' Whole-definition copy: the source's root XML is taken verbatim and saved before
                ' anything is reloaded.
                mvarItemRoot.InnerXml = MySource.GetInnerXML()
                QueryDocument.Save(mvarItemFile)
                ' On this path state is reloaded through the base class Init, after the save.
                MyBase.Init()
            Catch ex As Exception
            Finally
            End Try
        Else
            ' Table display settings. These assignments sit outside any Try, so an exception here
            ' propagates to the caller and stops all the later groups.
            QueryDisplayMode = MySource.QueryDisplayMode
            QueryTableResultsMode = MySource.QueryTableResultsMode
            QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
            QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
            QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
            QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
            QueryTableDataStyle = MySource.QueryTableDataStyle
            QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
            QuerySumsRightStyle = MySource.QuerySumsRightStyle
            QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
            QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
            QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
            QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
            QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
            QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
            QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
            QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
            QueryMaxStyle = MySource.QueryMaxStyle
            QueryMinStyle = MySource.QueryMinStyle
            QueryAverageRightStyle = MySource.QueryAverageRightStyle
            QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
            QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
            QueryRankRightStyle = MySource.QueryRankRightStyle
            QueryRankBottomStyle = MySource.QueryRankBottomStyle
            QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
            QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
            QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
            QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
            QuerySubtotalStyle = MySource.QuerySubtotalStyle
            QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
            QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
            QueryStyleType_Table = MySource.QueryStyleType_Table
            ' Graph settings share one Try. If one assignment throws, the rest of this group is
            ' skipped, but the later groups still run.
            Try
                QueryStyleType_Graph = MySource.QueryStyleType_Graph
                QueryGraph2DType = MySource.QueryGraph2DType
                ShowLegend = MySource.ShowLegend
                ShowLabels = MySource.ShowLabels
                ShowInverted = MySource.ShowInverted
                ShowOutline = MySource.ShowOutline
                ShowStacked = MySource.ShowStacked
                DrawGradient = MySource.DrawGradient
                DrawHatched = MySource.DrawHatched
                GridLinesAxisX = MySource.GridLinesAxisX
                GridLinesAxisY = MySource.GridLinesAxisY
                AxisXReversed = MySource.AxisXReversed
                AxisXVisible = MySource.AxisXVisible
                AxisYReversed = MySource.AxisYReversed
                AxisYVisible = MySource.AxisYVisible
                Show3D = MySource.Show3D
                Show3DDepth = MySource.Show3DDepth
                Show3DElevation = MySource.Show3DElevation
                Show3DRotation = MySource.Show3DRotation
                Show3DShading = MySource.Show3DShading
                ClusterOverlap = MySource.ClusterOverlap
                ClusterWidth = MySource.ClusterWidth
                Offset = MySource.Offset
                ' LastMeasure and SchemaName are copied inside the graph group, so a failure
                ' earlier in the group also skips them.
                LastMeasure = MySource.LastMeasure
                SchemaName = MySource.SchemaName
                ShowLabelsX = MySource.ShowLabelsX
                ShowLabelsY = MySource.ShowLabelsY
            Catch ex As Exception
            Finally
            End Try
            'Additional functional properties
            If IncludeExceptions Then
                ' The exceptions XML is copied only when IncludeExceptions is True, which is the
                ' default.
                SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML())
            End If
            Try
                ' Comments are read and written through the QueryBase type, so the base class
                ' member is used on both sides.
                CType(Me, QueryBase).ItemComments = CType(MySource, QueryBase).ItemComments
                'Always replace measure styles and 2D graph style
                SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML())
                SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML())
            Catch ex As Exception
            Finally
            End Try
            Try
                ' Each of these option setters saves the file. A failure stops the rest of this
                ' group, including the hierarchy and inner query copies.
                AllowDistinctMembers = MySource.AllowDistinctMembers
                DiscardEmptyRows = MySource.DiscardEmptyRows
                DiscardEmptyColumns = MySource.DiscardEmptyColumns
                IsMeasureInColumn = MySource.IsMeasureInColumn
                IsAutoExecution = MySource.IsAutoExecution
                ' Each hierarchy list and the inner queries are passed together with the source's
                ' matching generate-function or inner-query flag, so each list arrives with its
                ' switch.
                AddColumnCPHeirarchies(MySource.GetColumnCPHeirarchies(), MySource.UseColumnGenerateFunction)
                AddRowCPHeirarchies(MySource.GetRowCPHeirarchies(), MySource.UseRowGenerateFunction)
                AddDesignerInnerQueries(MySource.GetDesignerInnerQueries(), MySource.UseInnerQuery)
            Catch ex As Exception
            Finally
            End Try
            ' Panel settings have their own Try, so a failure in the option group above does not
            ' prevent them from being copied.
            Try
                PanelDirection = MySource.PanelDirection
                PanelLag = MySource.PanelLag
            Catch ex As Exception
            Finally
            End Try
        End If
    End Sub


#End Region
    ''' <summary>
    ''' Shows a fixed message box with the text QueryDesigner and the caption CP; it reads no state.
    ''' </summary>
    Public Sub ShowTestMessage()
        MessageBox.Show("QueryDesigner", _
            "CP", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Question)
    End Sub
    ''' <summary>
    ''' Re-targets the query to another server, database or cube. A name is applied only when it is
    ''' neither "*" nor empty, differs from the current name ignoring case, and the element's first
    ''' attribute is named "name". The Find parameters are not read here. Example: MyServerName "*"
    ''' with MyCubeName "Sales2" leaves the server as is and renames only the cube.
    ''' </summary>
    Public Overrides Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "", Optional ByRef FindServerName As String = "", Optional ByRef FindDatabaseName As String = "", Optional ByRef FindCubeName As String = "")
        ' All three connection elements must be present; otherwise the method returns without
        ' changing anything.
        If mvarItemServer Is Nothing Then Exit Sub
        If mvarItemDatabase Is Nothing Then Exit Sub
        If mvarItemCube Is Nothing Then Exit Sub

        ' Tracks whether any name was written, so that the file is saved at most once, at the end.
        Dim IsChanged As Boolean = False
        Dim NewCommand As String
        Dim MyMDXQueryParser As QueryMDXParser
        Try
            If Not MyServerName.Equals("*") AndAlso Not MyServerName = "" Then
                ' The comparison ignores case: a current "SRV1" and a new "srv1" count as equal,
                ' and nothing is written.
                If Not MyServerName.ToUpper.Equals(mvarServerName.ToUpper) Then
                    ' The name goes into the first attribute only when that attribute is "name".
                    ' An element whose first attribute is something else is left alone, and this
                    ' branch does not set IsChanged.
                    If Not mvarItemServer Is Nothing AndAlso mvarItemServer.Attributes.Count > 0 AndAlso mvarItemServer.Attributes(0).Name.Equals("name") Then
                        mvarItemServer.Attributes(0).Value = MyServerName
                        mvarServerName = MyServerName
                        IsChanged = True
                    End If
                End If
            End If

            ' A database rename follows the same rules as the server: "*" or empty means keep, and
            ' the comparison ignores case.
            If Not MyDatabaseName.Equals("*") AndAlso Not MyDatabaseName = "" Then
                If Not MyDatabaseName.ToUpper.Equals(mvarDatabaseName.ToUpper) Then
                    If Not mvarItemDatabase Is Nothing AndAlso mvarItemDatabase.Attributes.Count > 0 AndAlso mvarItemDatabase.Attributes(0).Name.Equals("name") Then
                        mvarItemDatabase.Attributes(0).Value = MyDatabaseName
                        mvarDatabaseName = MyDatabaseName
                        IsChanged = True
                    End If
                End If
            End If

            ' A cube rename also rewrites the cube reference inside the stored MDX command.
            If Not MyCubeName.Equals("*") AndAlso Not MyCubeName = "" Then
                If Not MyCubeName.ToUpper.Equals(mvarCubeName.ToUpper) Then
                    If Not mvarItemCube Is Nothing AndAlso mvarItemCube.Attributes.Count > 0 AndAlso mvarItemCube.Attributes(0).Name.Equals("name") Then
                        mvarItemCube.Attributes(0).Value = MyCubeName
                        mvarCubeName = MyCubeName
                        Select Case MdxCommand
                            ' In Visual Basic a Nothing string compares equal to "", so an empty
                            ' or missing command skips the rewrite while the cube attribute is
                            ' still updated.
                            Case Is = "", Is = Nothing
                            Case Else
                                If Not mvarItemMdxCommandCData Is Nothing Then
                                    ' The parser is built over the current command and returns it
                                    ' with the cube name replaced; an empty result keeps the old
                                    ' command.
                                    MyMDXQueryParser = New QueryMDXParser(MdxCommand)
                                    NewCommand = MyMDXQueryParser.ChangeCubeName(MyCubeName)
                                    If Not NewCommand = "" Then
                                        ' Both the base class MdxCommand and the CDATA node in the
                                        ' document are updated, so memory and file agree.
                                        MyBase.MdxCommand = NewCommand
                                        mvarItemMdxCommandCData.Value = NewCommand
                                    End If
                                Else
                                    'Error Case
                                End If
                        End Select
                        ' Set even when the command was not rewritten, since the cube attribute
                        ' itself changed.
                        IsChanged = True
                    End If
                End If
            End If

            ' One save covers all three renames. When nothing differed, the file is not touched.
            If IsChanged Then QueryDocument.Save(mvarItemFile)
        Catch ex As Exception
        Finally
        End Try
    End Sub


#Region "Properties"
#Region "Query Document Properties"
    ''' <summary>
    ''' Reads the element's first attribute and returns True only for "true" in any case. A missing
    ''' element, no attributes, a first attribute not named "value", or a blank value all give
    ''' False. Any other text also gives False, so "yes" reads as False.
    ''' </summary>
    Public Property AllowDistinctMembers() As Boolean
        Get
            If mvarItemAllowOnlyDistinctMembers Is Nothing Then
                Return False
            ElseIf mvarItemAllowOnlyDistinctMembers.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemAllowOnlyDistinctMembers.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemAllowOnlyDistinctMembers.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemAllowOnlyDistinctMembers.Attributes(0).Value.Trim = "" Then
                Return False
            Else

                Select Case mvarItemAllowOnlyDistinctMembers.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else
                        Return False
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' XmlConvert writes "true" or "false" in lower case, which the getter upper-cases
            ' before matching. Each set saves the whole document at once.
            mvarItemAllowOnlyDistinctMembers.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True: a missing element, no attributes, a first attribute other than "value",
    ''' blank text or unrecognised text all read as True. Only "false", in any case, gives False.
    ''' </summary>
    Public Property DiscardEmptyRows() As Boolean
        Get
            If mvarItemDiscardEmptyRows Is Nothing Then
                Return True
            ElseIf mvarItemDiscardEmptyRows.Attributes.Count <= 0 Then
                Return True
            ElseIf Not mvarItemDiscardEmptyRows.Attributes(0).Name = "value" Then
                Return True
            ElseIf mvarItemDiscardEmptyRows.Attributes(0).Value Is Nothing Then
                Return True
            ElseIf mvarItemDiscardEmptyRows.Attributes(0).Value.Trim = "" Then
                Return True
            Else
                Select Case mvarItemDiscardEmptyRows.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' SetAttribute adds the attribute when it is absent. If the element already has a
            ' different first attribute, the new "value" is not first, and the getter still
            ' returns its default.
            mvarItemDiscardEmptyRows.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    Public Property DiscardEmptyColumns() As Boolean
        Get
            If mvarItemDiscardEmptyColumns Is Nothing Then
                Return True
            ElseIf mvarItemDiscardEmptyColumns.Attributes.Count <= 0 Then
                Return True
            ElseIf Not mvarItemDiscardEmptyColumns.Attributes(0).Name = "value" Then
                Return True
            ElseIf mvarItemDiscardEmptyColumns.Attributes(0).Value Is Nothing Then
                Return True
            ElseIf mvarItemDiscardEmptyColumns.Attributes(0).Value.Trim = "" Then
                Return True
            Else
                Select Case mvarItemDiscardEmptyColumns.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemDiscardEmptyColumns.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same True default as DiscardEmptyRows: only a stored "false" turns it off.
    ''' </summary>
    Public Property IsMeasureInColumn() As Boolean
        Get
            If mvarItemMeasureInColumn Is Nothing Then
                Return True
            ElseIf mvarItemMeasureInColumn.Attributes.Count <= 0 Then
                Return True
            ElseIf Not mvarItemMeasureInColumn.Attributes(0).Name = "value" Then
                Return True
            ElseIf mvarItemMeasureInColumn.Attributes(0).Value Is Nothing Then
                Return True
            ElseIf mvarItemMeasureInColumn.Attributes(0).Value.Trim = "" Then
                Return True
            Else
                Select Case mvarItemMeasureInColumn.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else
                        Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Each set saves the file, so copying many properties, as Paste does, writes the file
            ' once per property.
            mvarItemMeasureInColumn.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True. Only "false" in any case, such as "False" or "FALSE", disables it.
    ''' </summary>
    Public Property IsAutoExecution() As Boolean
        Get
            If mvarItemAutoExecution Is Nothing Then
                Return True
            ElseIf mvarItemAutoExecution.Attributes.Count <= 0 Then
                Return True
            ElseIf Not mvarItemAutoExecution.Attributes(0).Name = "value" Then
                Return True
            ElseIf mvarItemAutoExecution.Attributes(0).Value Is Nothing Then
                Return True
            ElseIf mvarItemAutoExecution.Attributes(0).Value.Trim = "" Then
                Return True
            Else
                Select Case mvarItemAutoExecution.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemAutoExecution.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same reading rules and True default as IsAutoExecution.
    ''' </summary>
    Public Property NonEmptyCrossJoin() As Boolean
        Get
            If mvarItemNonEmptyCrossJoin Is Nothing Then
                Return True
            ElseIf mvarItemNonEmptyCrossJoin.Attributes.Count <= 0 Then
                Return True
            ElseIf Not mvarItemNonEmptyCrossJoin.Attributes(0).Name = "value" Then
                Return True
            ElseIf mvarItemNonEmptyCrossJoin.Attributes(0).Value Is Nothing Then
                Return True
            ElseIf mvarItemNonEmptyCrossJoin.Attributes(0).Value.Trim = "" Then
                Return True
            Else
                Select Case mvarItemNonEmptyCrossJoin.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemNonEmptyCrossJoin.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Mixed default: a missing or blank value reads False, but any non-empty text other than
    ''' "false" reads True. So "yes" or "1" gives True here, while AllowDistinctMembers would give
    ''' False.
    ''' </summary>
    Public Property IsUseCell_Properties() As Boolean
        Get
            If mvarItemUseCellProperties Is Nothing Then
                Return False
            ElseIf mvarItemUseCellProperties.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemUseCellProperties.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemUseCellProperties.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemUseCellProperties.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarItemUseCellProperties.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemUseCellProperties.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same mixed rule as IsUseCell_Properties: absent means False, and unrecognised text means
    ''' True.
    ''' </summary>
    Public Property IsShortNames() As Boolean
        Get
            If mvarItemShortNames Is Nothing Then
                Return False
            ElseIf mvarItemShortNames.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemShortNames.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemShortNames.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemShortNames.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarItemShortNames.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemShortNames.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same mixed rule: False when the attribute is missing or blank, and True for any text except
    ''' "false".
    ''' </summary>
    Public Property IsAllMembers() As Boolean
        Get
            If mvarItemAllMembers Is Nothing Then
                Return False
            ElseIf mvarItemAllMembers.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemAllMembers.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemAllMembers.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemAllMembers.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarItemAllMembers.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemAllMembers.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' String counterpart of the boolean readers. It returns the first attribute's text unchanged,
    ''' or "" when the element, a first attribute named "value", or non-blank text is missing.
    ''' Whitespace-only text reads as "".
    ''' </summary>
    Public Property MeasurePosition() As String
        Get
            If mvarItemMeasurePosition Is Nothing Then
                Return ""
            ElseIf mvarItemMeasurePosition.Attributes.Count <= 0 Then
                Return ""
            ElseIf Not mvarItemMeasurePosition.Attributes(0).Name = "value" Then
                Return ""
            ElseIf mvarItemMeasurePosition.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarItemMeasurePosition.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarItemMeasurePosition.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            ' Writes the text as given, with no check of its content, and saves.
            mvarItemMeasurePosition.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same mixed rule: absent or blank gives False, and any text but "false" gives True.
    ''' </summary>
    Public Property IsMGDefault() As Boolean
        Get
            If mvarItemIsMGDefault Is Nothing Then
                Return False
            ElseIf mvarItemIsMGDefault.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemIsMGDefault.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemIsMGDefault.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemIsMGDefault.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarItemIsMGDefault.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemIsMGDefault.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Follows the same mixed rule as IsMGDefault.
    ''' </summary>
    Public Property IsAkBool() As Boolean
        Get
            If mvarItemAkBool Is Nothing Then
                Return False
            ElseIf mvarItemAkBool.Attributes.Count <= 0 Then
                Return False
            ElseIf Not mvarItemAkBool.Attributes(0).Name = "value" Then
                Return False
            ElseIf mvarItemAkBool.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemAkBool.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Select Case mvarItemAkBool.Attributes(0).Value.ToUpper
                    Case Is = "TRUE" : Return True
                    Case Is = "FALSE" : Return False
                    Case Else : Return True
                End Select
            End If
        End Get
        Set(ByVal Value As Boolean)
            mvarItemAkBool.SetAttribute("value", XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored text verbatim, surrounding whitespace included, when it is non-blank;
    ''' otherwise it returns "".
    ''' </summary>
    Public Property TableOperationsBaseMDX() As String
        Get
            If mvarTableOperationsBaseMDX Is Nothing Then
                Return ""
            ElseIf mvarTableOperationsBaseMDX.Attributes.Count <= 0 Then
                Return ""
            ElseIf Not mvarTableOperationsBaseMDX.Attributes(0).Name = "value" Then
                Return ""
            ElseIf mvarTableOperationsBaseMDX.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarTableOperationsBaseMDX.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarTableOperationsBaseMDX.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            ' Assigning "" stores an empty attribute, which the getter reports as "". The file is
            ' saved right away.
            mvarTableOperationsBaseMDX.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same text reader as TableOperationsBaseMDX, for the packed operations list. The packed
    ''' format is not interpreted here.
    ''' </summary>
    Public Property TableOperationsListPacked() As String
        Get
            If mvarTableOperationsListPacked Is Nothing Then
                Return ""
            ElseIf mvarTableOperationsListPacked.Attributes.Count <= 0 Then
                Return ""
            ElseIf Not mvarTableOperationsListPacked.Attributes(0).Name = "value" Then
                Return ""
            ElseIf mvarTableOperationsListPacked.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarTableOperationsListPacked.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Return mvarTableOperationsListPacked.Attributes(0).Value
            End If
        End Get
        Set(ByVal Value As String)
            ' Stored as given and saved immediately, like the other setters.
            mvarTableOperationsListPacked.SetAttribute("value", Value)
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

#End Region
#End Region
End Class
