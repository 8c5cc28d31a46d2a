' Decides which "move to rows / columns / filter" commands the context menu of a query designer
' grid offers for the selected item, and exposes the form's query designer state. When an item is
' selected, OnMdxDataItemSelected reads the list of the grid that raised the event and asks
' CheckMdxDataItems, once for each other area, whether the item may go there. It then sets the
' enabled state and image of the three menu entries from the answers. The remaining members wrap
' the form's mvar fields. Most option setters raise OnGeneralPropertyChanged with a
' GeneralPropertyEnum value so that the base form can react to the change.
Option Explicit On
Option Strict On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Strings
'
' Name: FormQueryDesigner
' Description:
'   Designer Generico per le interrogazioni
'   del server
' Status:
'   23/06/2003 Creato
'

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
    '
    '
    '

    '
    '
    ' Gestione tab dimension browser
    ' nuovo dimension browser ottimizzato
    '

    Protected Overridable Sub OnMdxDataItemSelected(ByVal sender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource, ByRef data As Object)
        ' Handles a selection in one of the data grids; sender is the grid and its DataType tells
        ' which area (rows, columns or filter) the item sits in, while data is wrapped into a
        ' ParserObject for the checks below.
        Dim ParserList As ParserObjects
        Dim dataType As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource.DataTypeEnum

        ' data type
        dataType = sender.DataType
        ' selected element
        Dim selElem As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = New ParserObject(data)
        ' One flag per destination area, filled per branch and copied to the Enabled state of the
        ' matching menu entry at the end; a DataType outside the three cases leaves all three at
        ' their default False.
        Dim CheckColumn As Boolean
        Dim CheckRow As Boolean
        Dim CheckFilter As Boolean
        Dim bm As Image
        Dim cm As Image
        Dim dm As Image
        'reset immagini
        bm = Nothing
        ' Images start empty so that the entry for the area the item already occupies, and every
        ' entry when no case matches, ends up with no image.
        cm = Nothing
        dm = Nothing
        'reset visibilita wrapper del select c 
        sender.MenuMoveDimensionToColumns.Visible = False
        ' The dimension-move entries are hidden on every selection, whatever the data type, before
        ' the item-move entries are configured.
        sender.MenuMoveDimensionToRows.Visible = False
        sender.MenuMoveDimensionToFilter.Visible = False

        ' Each branch takes the saved parser list of the grid the item came from, runs
        ' CheckMdxDataItems for the two other areas and forces the flag for the current area to
        ' False, since moving an item to where it already is makes no sense.
        Select Case sender.DataType
            Case QueryDesignerDataSource.DataTypeEnum.RowData
                ' Assegnazione lista corrente
                ParserList = Me.RowDataSource.GetParserObjects_forSave()
                ' Controlli 
                CheckRow = False
                ' Only the other two areas are checked here; CheckRow stays False because the
                ' selection already lives in the row grid.
                CheckColumn = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.ColumnData)
                CheckFilter = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.FilterData)
                'settaggio bottoni
                dm = ImageList16.Images.Item(160)
                cm = Nothing
                ' In the row case cm, which later becomes the rows entry image, stays Nothing, so
                ' only the columns and filter entries show an image.
                bm = ImageList16.Images.Item(159)
            Case QueryDesignerDataSource.DataTypeEnum.ColumnData
                ' Assegnazione lista corrente
                ParserList = Me.ColumnDataSource.GetParserObjects_forSave()
                ' Controlli 
                CheckRow = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.ColumnData)
                ' The column grid is the source here, so the columns entry is always disabled and,
                ' through bm left as Nothing, shown without an image.
                CheckColumn = False
                CheckFilter = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.FilterData)
                'settaggio bottoni
                dm = ImageList16.Images.Item(159)
                cm = ImageList16.Images.Item(158)
                bm = Nothing
            Case QueryDesignerDataSource.DataTypeEnum.FilterData
                ' Assegnazione lista corrente
                ParserList = Me.FilterDataSource.GetParserObjects_forSave()
                ' Controlli 
                CheckRow = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.ColumnData)
                CheckColumn = CheckMdxDataItems(sender, ParserList, selElem, QueryDesignerDataSource.DataTypeEnum.ColumnData)
                ' An item already in the filter grid is never offered a move back to the filter,
                ' and dm is left empty for the filter entry.
                CheckFilter = False
                'settaggio bottoni
                dm = Nothing
                cm = ImageList16.Images.Item(12)
                bm = ImageList16.Images.Item(158)

        End Select
        '
        sender.MenuMoveToRows.Enabled = CheckRow
        ' These assignments run after CheckMdxDataItems, which may already have set Enabled on the
        ' same entries itself, so the values returned by the checks decide the final state.
        sender.MenuMoveToColumns.Enabled = CheckColumn
        sender.MenuMoveToFilter.Enabled = CheckFilter
        '
        sender.MenuMoveToRows.Image = cm
        ' The letters are mapped crosswise: cm goes to rows, bm to columns and dm to filter,
        ' matching the per-branch assignments above.
        sender.MenuMoveToColumns.Image = bm
        sender.MenuMoveToFilter.Image = dm
        '
    End Sub

    '@@PROTECTED FUNCTION CheckMdxDataItems(sender,col,srcElement,dstListType)
    Protected Overridable Function CheckMdxDataItems(ByVal sender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource, ByVal elementInList As ParserObjects, ByVal srcElement As ParserObject, ByVal dstListType As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource.DataTypeEnum) As Boolean
        ' eseguire il movimento nella lista nel quale l'elemento puo essere spostato
        Dim mdxDataItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
        ' Counts time-dimension RangeMember items in the list; only a count above one triggers the
        ' second scan further down.
        Dim counter As Integer = 0
        ' Starts as True and is cleared by the key search when another item of the same dimension
        ' and hierarchy is found; it feeds c2m but is not the final answer on its own.
        Dim mPass As Boolean
        Dim compoundMember As CPMember
        Dim rmember As RangeMember
        Dim tmember As TimeMember
        Dim rmember2 As RangeMember

        'NEW CODE FOR CHEKCKING LRS AND TIME
        Try
            'Controllo unico
            mPass = True
            ' An item whose server object is exactly a DesignerInnerQuery may never move anywhere;
            ' the type test uses GetType Is, so derived types are not caught by it.
            If Not srcElement.ServerObject Is Nothing AndAlso srcElement.ServerObject.GetType Is GetType(DesignerInnerQuery) Then Return False
            'Controllo LRS
            If dstListType = QueryDesignerDataSource.DataTypeEnum.FilterData Then
                ' A NamedSet source can never go to the filter: both branches of the server-type
                ' test below return False.
                If Not srcElement.ServerObject Is Nothing AndAlso srcElement.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
                    If Not QueryDesigner.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.esType_AnalysisServices Then

                        Return False
                    Else

                        Return False
                    End If
                End If
                'Controllo member compound
                counter = 0
                ' Only for the filter destination, the items already in the source list are
                ' scanned for compound and time members, and several of these cases end the whole
                ' check early.
                For Each mdxDataItem In elementInList
                    If Not mdxDataItem.ServerObject Is Nothing Then
                        Select Case True
                            ' The first CPMember found decides the whole result at once, skipping
                            ' the remaining items and the key search below.
                            Case mdxDataItem.ServerObject.GetType Is GetType(CPMember)
                                compoundMember = CType(mdxDataItem.ServerObject, CPMember)
                                'Se compound e LRS -> non moviamo all'interno
                                If Not QueryDesigner.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.esType_AnalysisServices Then

                                    ' When the server reported by QueryDesigner.Server is not
                                    ' Analysis Services, a compound member in the list always
                                    ' allows the move.
                                    Return True
                                Else
                                    ' On Analysis Services, a compound member using the ToLag,
                                    ' toLead, AGO or FundamentalWAvg option blocks the move; any
                                    ' other option allows it.
                                    If compoundMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.ToLag Or compoundMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.toLead Or compoundMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.AGO Or compoundMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.FundamentalWAvg Then
                                        Return False
                                    End If
                                    'Se LRS e compound possiamo muoverci ovunque

                                    Return True
                                End If
                            ' A RangeMember on a time dimension is counted, and it blocks the move
                            ' at once when it carries any parallel periods.
                            Case mdxDataItem.ServerObject.GetType Is GetType(RangeMember)
                                    rmember = CType(mdxDataItem.ServerObject, RangeMember)
                                    If rmember.Dimension.IsTimeDimension Then
                                        ' se time dimension ma compound...non muovoo
                                        counter += 1
                                        If rmember.CPParallelPeriods.Count > 0 Then
                                            Return False
                                        End If
                                    End If
                            ' A TimeMember on a time dimension blocks the move when it has
                            ' parallel periods; it is not added to the counter.
                            Case mdxDataItem.ServerObject.GetType Is GetType(TimeMember)
                                    tmember = CType(mdxDataItem.ServerObject, TimeMember)
                                    If tmember.Dimension.IsTimeDimension Then
                                        If tmember.CPParallelPeriods.Count > 0 Then
                                            Return False
                                        End If
                                    End If
                        End Select
                    End If
                Next
                'Se piu' di uno..
                If counter > 1 Then
                    ' With two or more time-dimension range members in the list, any one of them
                    ' whose DefaultAction is ActionNone blocks the move to the filter.
                    For Each mdxDataItem In elementInList
                        If Not mdxDataItem.ServerObject Is Nothing Then
                            If mdxDataItem.ServerObject.GetType Is GetType(RangeMember) Then
                                rmember2 = CType(mdxDataItem.ServerObject, RangeMember)
                                If rmember2.Dimension.IsTimeDimension Then
                                    ' Example: two time RangeMember items without parallel periods
                                    ' give counter = 2, and if either has DefaultAction =
                                    ' ActionNone the function returns False.
                                    If rmember2.DefaultAction = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption.ActionNone Then
                                        '

                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            '
            ' ESTRARE LISTA E CERCARE CHIAVE
            mPass = True

            ' Stays True unless an Analysis Services cube has a member of the same hierarchy in
            ' the list; it is the only flag that can make the filter answer False after the key
            ' search.
            Dim bCheckFilter As Boolean = True

            ' An exception in this scan only shows a message and falls through, keeping whatever
            ' mPass and bCheckFilter had at that point.
            Try
                For Each mdxDataItem In elementInList

                    ' The source element itself is skipped by comparing ObjectID, so only other
                    ' items of the list are tested.
                    If Not mdxDataItem.ObjectID = srcElement.ObjectID Then

                        ' Two items clash when both their dimension and hierarchy unique names
                        ' match.
                        If mdxDataItem.DimensionUniqueName.Equals(srcElement.DimensionUniqueName) AndAlso _
                            mdxDataItem.HierarchyUniqueName.Equals(srcElement.HierarchyUniqueName) Then
                            ' controllo norsi modelli multidimensionali oppure dimensioni diverse
                            ' da filtri

                            If dstListType = QueryDesignerDataSource.DataTypeEnum.FilterData Then
                                ' This server-type test reads mvarQueryDesigner.Cube.ServerType,
                                ' unlike the compound check above, which reads
                                ' QueryDesigner.Server.ServerType.
                                If mvarQueryDesigner.Cube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.esType_AnalysisServices Then
                                    ' modello ROLAP                                    
                                    If mdxDataItem.ObjectType = ParserObjectEnum.pot_MEMBER Then
                                        ' On Analysis Services only a clashing item of type
                                        ' pot_MEMBER marks the filter as not allowed; clashing
                                        ' items of other types let the scan continue.
                                        mPass = False
                                        bCheckFilter = False
                                        Exit For
                                    End If
                                Else
                                    ' modello norsi
                                    mPass = False
                                    ' On any other server type a clash clears mPass but leaves
                                    ' bCheckFilter True.
                                    Exit For
                                End If
                            Else
                                ' For row and column destinations the first clash clears mPass and
                                ' stops the scan.
                                mPass = False
                                Exit For
                            End If

                        End If

                    End If
                Next
            Catch ex As Exception
                ' The message box reports the failing scan to the user; execution then continues
                ' with the flags gathered so far.
                MessageBox.Show("ChekMDXItem - FormQueryDesignerSource - List 1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' The answer equals mPass unless the adjustment below overrides it.
            Dim c2m As Boolean = mPass

            ' When a clash was found, rows and columns are still allowed and the matching menu
            ' entry is enabled here; the filter follows bCheckFilter. Example: destination Filter
            ' on an Analysis Services cube with another member of the same hierarchy gives False,
            ' the same list on another server type gives True, and destination Rows gives True
            ' either way.
            If Not mPass Then
                Select Case dstListType
                    Case QueryDesignerDataSource.DataTypeEnum.ColumnData
                        sender.MenuMoveToColumns.Enabled = True
                        c2m = True
                    Case QueryDesignerDataSource.DataTypeEnum.RowData
                        sender.MenuMoveToRows.Enabled = True
                        c2m = True
                    Case QueryDesignerDataSource.DataTypeEnum.FilterData
                        ' Enabled is set on the sender here as well, but OnMdxDataItemSelected
                        ' overwrites it afterwards with the returned value, which equals
                        ' bCheckFilter in this case.
                        sender.MenuMoveToFilter.Enabled = bCheckFilter
                        c2m = bCheckFilter
                End Select
            End If


            ' Reached only when none of the early returns above fired.
            Return c2m
        Catch ex As Exception
            ' Any failure in the checks above shows a message, and the function then returns
            ' False, so the move is refused.
            MessageBox.Show("ChekMDXItem - FormQueryDesignerSource", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return False
    End Function

    '@@PROTECTED EVENTHANDLER OnShowProperty


    Protected Overridable Sub OnShowProperty(ByRef MyData As Object)
    End Sub

    '@@PROTECTED EVENTHANDLER OnRecordChanges


    Protected Overridable Sub OnRecordChanges()
    End Sub
    ''' <summary>
    ''' Exposes mvarRecordChanges read-only; this file gives no way to set it.
    ''' </summary>
    Public Overridable ReadOnly Property RecordChanges() As Boolean
        Get
            Return mvarRecordChanges
        End Get
       
    End Property
    '
    Public Overridable ReadOnly Property IsMasterLicence() As Boolean
        Get
            ' Always False in this class; being Overridable, a derived form can supply its own
            ' answer.
            Return False
        End Get
    End Property
    '@@PROPERTY LastTab
    Public Property LastTab() As String
        Get
            Return mvarLastTab
        End Get
        Set(ByVal Value As String)
            mvarLastTab = Value
        End Set
    End Property

    '@@PROPERTY QueryDesigner

    ''' <summary>
    ''' oggetto controllo analysisServices (::GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryDesigner() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
        Get
            Return mvarQueryDesigner
        End Get
    End Property

    '@@PROPERTY SelectedCube
    ''' <summary>
    ''' metodo di accesso al base model selezionato (::GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedCube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            ' Returns Nothing instead of failing when no query designer is attached.
            If Not mvarQueryDesigner Is Nothing Then
                Return mvarQueryDesigner.Cube
            Else
                Return Nothing
            End If
        End Get
    End Property
    '
    Public ReadOnly Property StandardDimensionSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource
        Get
            Return mvarStandardDimensionSource
        End Get
    End Property

    Public ReadOnly Property TimeDimensionSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource
        Get
            Return mvarTimeDimensionSource
        End Get
    End Property
   
    Public ReadOnly Property MeasureDimensionSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource
        Get
            Return mvarMeasureDimensionSource
        End Get
    End Property

    Public ReadOnly Property NamedSetDimensionSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource
        Get
            Return mvarNamedSetDimensionSource
        End Get
    End Property


    Public ReadOnly Property KPIDimensionSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource
        Get
            Return mvarKPIDimensionSource
        End Get
    End Property

    '@@PROTECTED PROPERTY mvarMemberPropertyDimensionSource

    ''' <summary>
    ''' Accesso al dataSource delle proprieta di membro
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MemberPropertyDimensionSource() As QueryDesignerMemberPropertySource
        Get
            Return mvarMemberPropertyDimensionSource
        End Get
    End Property

    Public ReadOnly Property RowDataSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource
        Get
            Return mvarRowDataSource
        End Get
    End Property

    Public ReadOnly Property ColumnDataSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource
        Get
            Return mvarColumnDataSource
        End Get
    End Property

    Public ReadOnly Property MeasureDataSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource
        Get
            Return mvarMeasureDataSource
        End Get
    End Property

    Public ReadOnly Property FilterDataSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource
        Get
            Return mvarFilterDataSource
        End Get
    End Property

    Public ReadOnly Property MemberPropertyDataSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerMemberPropertyDataSource
        Get
            Return mvarMemberPropertyDataSource
        End Get
    End Property


    Public ReadOnly Property QueryEditorSource() As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerEditorSource
        Get
            Return mvarQueryEditorSource
        End Get
    End Property


    Public ReadOnly Property TabDimensionBrowser() As GarroTix.Controls.ControlBase.SuperTabStandard
        Get
            Return mvarTabDimensionBrowser
        End Get
    End Property


    '
    '@@PUBLIC PROPERTY mvarQueryRowFunctionSelector

    ''' <summary>
    ''' DEPRECATO! Remove() Gestione del selettore delle funzioni per le righe
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryRowFunctionSelector() As QueryDesignerFunctionSelector
        Get
            Return mvarQueryRowFunctionSelector
        End Get
    End Property

    '@@PUBLIC PROPERTY mvarQueryColumnFunctionSelector

    ''' <summary>
    '''  description of mvarQueryColumnFunctionSelector
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property QueryColumnFunctionSelector() As QueryDesignerFunctionSelector
        Get
            Return mvarQueryColumnFunctionSelector
        End Get
    End Property
    ''' <summary>
    ''' scorciatoia che astrae la gerarchia dimensionale (nella misura in cui unico livello fissato o implicito)
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property MeasuresByCaption() As CPStrings
        Get
            ' Builds a new list on every read, so callers get a snapshot; an absent designer, cube
            ' or measure dimension collection, or an empty collection, yields an empty list.
            Dim measureItem As Measure
            Dim MeasureGroup As CPMeasureGroup
            Dim MeasureGroups As CPMeasureGroups
            Dim Lvls As Levels
            Dim Lvl As Level
            '
            Dim results As New CPStrings
            '
            If mvarQueryDesigner Is Nothing Then
                ' The guards are ordered so that each one dereferences only what the previous one
                ' has already checked.
                Return results
            End If
            '
            If mvarQueryDesigner.Cube Is Nothing Then
                Return results
            End If
            ' Recupero la livelli nella dimensione measure
            If mvarQueryDesigner.Cube.MeasureDimensions Is Nothing Then
                Return results
            Else
                ' Verifica il count
                If mvarQueryDesigner.Cube.MeasureDimensions.Count <= 0 Then
                    Return results
                End If
            End If
            '
            Lvls = mvarQueryDesigner.Cube.MeasureDimensions(0).Heirarchies(0).Levels
            '
            If Not Lvls Is Nothing AndAlso Lvls.Count > 0 Then
                '
                For Each Lvl In Lvls
                    '
                    MeasureGroups = Lvl.DefaultMeasureGroups
                    '
                    If Not MeasureGroups Is Nothing AndAlso MeasureGroups.Count > 0 Then
                        ' Only the first measure dimension and its first hierarchy are read;
                        ' captions are added in level order, then measure-group order, then
                        ' measure order, skipping levels and groups whose collections are Nothing
                        ' or empty.
                        For Each MeasureGroup In MeasureGroups
                            '
                            If Not MeasureGroup.Measures Is Nothing AndAlso MeasureGroup.Measures.Count > 0 Then
                                ' MemberCaption values are added as they are, with no check for
                                ' repeats across levels or groups.
                                For Each measureItem In MeasureGroup.Measures
                                    '
                                    results.Add(measureItem.MemberCaption)
                                    '
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            '
            Return results
        End Get
    End Property

    '@@PUBLIC PROPERTY IsGenerateOnColumn

    ''' <summary>
    ''' oggetto generazione dati per colonne
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable Property IsGenerateOnColumn() As Boolean
        Get
            Return mvarIsGenerateOnColumn
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike most option properties, this setter raises no OnGeneralPropertyChanged, so a
            ' change is only stored.
            If Not mvarIsGenerateOnColumn = Value Then
                mvarIsGenerateOnColumn = Value
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsGenerateOnRow

    ''' <summary>
    ''' oggetto generazione dati per righe
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>

    Public Overridable Property IsGenerateOnRow() As Boolean
        Get
            Return mvarIsGenerateOnRow
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsGenerateOnRow = Value Then
                mvarIsGenerateOnRow = Value
            End If

        End Set
    End Property
    '
    '@@PUBLIC PROPERTY IsMeasureInRow


    Public Overridable Property IsMeasureInRow() As Boolean
        Get
            Return mvarIsMeasureInRow
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsMeasureInRow = Value Then
                ' The value is stored first; the notification below is outside the change test, so
                ' setting True again raises it again.
                mvarIsMeasureInRow = Value
            End If
            ' While BlockMeasurePositionExecution is set, the value is stored without clearing the
            ' column flag or notifying listeners.
            If Not Me.BlockMeasurePositionExecution Then
                If mvarIsMeasureInRow Then
                    ' The column field is written directly rather than through IsMeasureInColumn,
                    ' so no second notification is raised; setting False clears nothing and raises
                    ' nothing.
                    mvarIsMeasureInColumn = False
                    Me.OnGeneralPropertyChanged(GeneralPropertyEnum.MeasureLocationRow, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsMeasureInColumn


    Public Overridable Property IsMeasureInColumn() As Boolean
        Get
            Return mvarIsMeasureInColumn
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsMeasureInColumn = Value Then
                mvarIsMeasureInColumn = Value
            End If
            If Not Me.BlockMeasurePositionExecution Then
                If mvarIsMeasureInColumn Then
                    ' Mirrors IsMeasureInRow: making columns True clears the row field directly
                    ' and raises MeasureLocationColumn, and False only stores the value.
                    mvarIsMeasureInRow = False
                    Me.OnGeneralPropertyChanged(GeneralPropertyEnum.MeasureLocationColumn, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property

    '@@PUBLIC INDEXED PROPERTY IsPivotTable(IsMenu)
    Public Overridable Property IsPivotTable(Optional ByVal IsMenu As Boolean = False) As Boolean
        Get
            Return mvarIsPivotTable
        End Get
        Set(ByVal Value As Boolean)
            ' The getter ignores IsMenu; the argument only matters when setting, and nothing
            ' happens when the value is unchanged.
            If Not mvarIsPivotTable = Value Then
                mvarIsPivotTable = Value
                ' only for pivot table command
                If Not IsMenu Then
                    ' Changes made with IsMenu = True update the field silently; otherwise
                    ' PivotTable_ON or PivotTable_OFF is raised according to the new value.
                    If Value Then
                        OnGeneralPropertyChanged(GeneralPropertyEnum.PivotTable_ON, "", Nothing, Nothing)
                    Else
                        OnGeneralPropertyChanged(GeneralPropertyEnum.PivotTable_OFF, "", Nothing, Nothing)
                    End If
                End If
            End If
        End Set
    End Property
    '@@PUBLIC PROPERTY IsMixedTable


    Public Overridable Property IsMixedTable(Optional ByVal IsMenu As Boolean = False) As Boolean
        Get
            Return mvarIsMixedTable
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsMixedTable = Value Then
                mvarIsMixedTable = Value
                ' only for pivot table command
                If Not IsMenu Then
                    ' Same pattern as IsPivotTable, raising MixedTable_ON or MixedTable_OFF only
                    ' when IsMenu is False and the value actually changed.
                    If Value Then
                        OnGeneralPropertyChanged(GeneralPropertyEnum.MixedTable_ON, "", Nothing, Nothing)
                    Else
                        OnGeneralPropertyChanged(GeneralPropertyEnum.MixedTable_OFF, "", Nothing, Nothing)
                    End If
                End If
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsDiscardEmptyRows


    Public Overridable Property IsDiscardEmptyRows() As Boolean
        Get
            Return mvarIsDiscardEmptyRows
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsDiscardEmptyRows = Value Then
                mvarIsDiscardEmptyRows = Value
                ' Raised only on a real change; the value itself is not passed along, so listeners
                ' must read IsDiscardEmptyRows.
                OnGeneralPropertyChanged(GeneralPropertyEnum.DiscardEmptyRows, "", Nothing, Nothing)
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsDiscardEmptyColumn

    ''' <summary>
    ''' description
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable Property IsDiscardEmptyColumn() As Boolean
        Get
            Return mvarIsDiscardEmptyColumns
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsDiscardEmptyColumns = Value Then
                mvarIsDiscardEmptyColumns = Value
                OnGeneralPropertyChanged(GeneralPropertyEnum.DiscardEmptyColumns, "", Nothing, Nothing)
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsNonEmptyCrossJoin


    Public Overridable Property IsNonEmptyCrossJoin() As Boolean
        Get
            Return mvarIsNonEmptyCrossJoin
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsNonEmptyCrossJoin = Value Then
                mvarIsNonEmptyCrossJoin = Value
                OnGeneralPropertyChanged(GeneralPropertyEnum.NonEmptyCrossJoin, "", Nothing, Nothing)
            End If
        End Set
    End Property

    '@@PROTECTED PROPERTY mvarIsDistinctMember


    Public Overridable Property IsDistinctMembers() As Boolean
        Get
            Return mvarIsDistinctMembers
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsDistinctMembers = Value Then
                mvarIsDistinctMembers = Value
                OnGeneralPropertyChanged(GeneralPropertyEnum.AllowDistinctMembers, "", Nothing, Nothing)
            End If
        End Set
    End Property

    '@@PROTECTED PROPERTY IsAutoExceution


    Public Overridable Property IsAutoExecution() As Boolean
        Get
            Return mvarIsAutoExecution
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsAutoExecution = Value Then
                mvarIsAutoExecution = Value
                ' Switching auto execution on raises Execute and switching it off raises
                ' ExecuteNone, both only when the value changes.
                If mvarIsAutoExecution Then
                    OnGeneralPropertyChanged(GeneralPropertyEnum.Execute, "", Nothing, Nothing)
                Else
                    OnGeneralPropertyChanged(GeneralPropertyEnum.ExecuteNone, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property
    '
    '@@PROTECTED PROPERTY mvarIsAutoExecution

    '
    '@@PROTECTED PROPERTY IsShortNames


    Public Overridable Property IsShortNames() As Boolean
        Get
            Return mvarIsShortNames
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsShortNames = Value Then
                mvarIsShortNames = Value
                ' Each of the boolean display options below raises a separate _True or _False enum
                ' value instead of passing the new value.
                If mvarIsShortNames Then
                    OnGeneralPropertyChanged(GeneralPropertyEnum.ShortNames_True, "", Nothing, Nothing)
                Else
                    OnGeneralPropertyChanged(GeneralPropertyEnum.ShortNames_False, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property
    ' dimensioni piatte da visualizzazione

    '@@PROTECTED PROPERTY IsUseCellProperties


    Public Overridable Property IsUseCell_Properties() As Boolean
        Get
            Return mvarIsUseCellProperties
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsUseCellProperties = Value Then
                mvarIsUseCellProperties = Value
                If mvarIsUseCellProperties Then
                    OnGeneralPropertyChanged(GeneralPropertyEnum.UseCellProperties_True, "", Nothing, Nothing)
                Else
                    OnGeneralPropertyChanged(GeneralPropertyEnum.UseCellProperties_False, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY IsAllMembers


    Public Overridable Property IsAllMembers() As Boolean
        Get
            Return mvarIsAllMembers
        End Get
        Set(ByVal Value As Boolean)
            If Not mvarIsAllMembers = Value Then
                mvarIsAllMembers = Value
                If mvarIsAllMembers Then
                    OnGeneralPropertyChanged(GeneralPropertyEnum.AllMembers_True, "", Nothing, Nothing)
                Else
                    OnGeneralPropertyChanged(GeneralPropertyEnum.AllMembers_False, "", Nothing, Nothing)
                End If
            End If
        End Set
    End Property

    '@@PUBLIC PROPERTY MeasurePosition


    Public Overridable Property MeasurePosition() As String
        Get
            Return mvarMeasurePosition
        End Get
        Set(ByVal Value As String)
            ' Stored without any notification; the comparison uses VB string equality, so Nothing
            ' and an empty string count as equal here.
            If Not mvarMeasurePosition = Value Then
                mvarMeasurePosition = Value
            End If
        End Set
    End Property


    Public Sub ExecuteManually()
        ' Raises ExecuteManually whatever IsAutoExecution holds.
        OnGeneralPropertyChanged(GeneralPropertyEnum.ExecuteManually, "", Nothing, Nothing)
    End Sub

    Public Sub LOCAL_CUBE_CreateLocalCube()
        OnGeneralPropertyChanged(GeneralPropertyEnum.CreateLocalCube, "", Nothing, Nothing)
    End Sub

    Public Sub CELL_PROPERTIES_Select(Optional ByVal FormImageList16 As ImageList = Nothing, Optional ByVal FormImageListOLAP16 As ImageList = Nothing)
        ' The two image lists are passed through as the extra arguments of
        ' OnGeneralPropertyChanged and are Nothing when the caller omits them.
        OnGeneralPropertyChanged(GeneralPropertyEnum.CELL_PROPERTIES_SELECT, "", FormImageList16, FormImageListOLAP16)
    End Sub

    Public Sub LOCAL_CUBE_EditLocalCube()
        OnGeneralPropertyChanged(GeneralPropertyEnum.EditLocalCubeStart, "", Nothing, Nothing)
    End Sub

End Class
End Namespace
