Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Common.Definitions.Constants

''' <summary>
''' Cube dimension tree for ABC analysis. It reports selections, area additions, clears and property
''' requests through PropertyChanged, and lets Member and Measure nodes be dragged out.
''' </summary>
Public Class ABCAnalysisDimensionControl
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.DimensionAllSource

    ''' <summary>
    ''' MyData is ByRef. Where a property such as a node's Tag is passed, a handler that assigns
    ''' MyData writes the new value back into that property.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As ABCAnalysisDimensionControl, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Values are fixed explicitly. Renumbering them changes what any listener that stores or
    ''' compares the integer receives.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        OlapAddToMember = 0
        OlapAddToMeasure = 1
        OlapAddToFilter = 2
        ItemSelected = 3
        Properties = 4
        OlapClearMember = 5
        OlapClearMeasure = 6
        OlapClearFilter = 7
        OlapClearAll = 8
        ' The names the result source listens for: the same selection and additions, and the
        ' drag-drop and display changes.
        SelectedItemChanged = ItemSelected
        AddedMember = OlapAddToMember
        AddedMeasure = OlapAddToMeasure
        AddedFilter = OlapAddToFilter
        IsAllowDragDropMember = 9
        IsAllowDragDropMeasure = 10
        IsAllowDragDropFilter = 11
        DisplayModeChange = 12
        DepthModeChange = 13
    End Enum

    'EVENTS
    Public Event PropertyChanged As PropertyChangeHandler

    'MENU FOR ADOMD DATASOURCE
    Friend WithEvents menuOlapAddToMember As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToMeasures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearMember As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearMeasure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProperties As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSearchMembers As System.Windows.Forms.ToolStripMenuItem


    'OTHER MEMBERS
    ''' <summary>
    ''' A browser of the parameter's cube, shown as the base's cube constructor shows it.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter, _
        ByVal MyDisplayMode As DisplayModeEnum, _
        ByVal MyDisplayDepth As DisplayDepthEnum, _
        ByVal MyShowHeaders As Boolean, _
        ByVal MyShowMenu As Boolean, _
        ByVal MyShowTooltip As Boolean, _
        ByVal MyIncludeHierarchyCache As Boolean, _
        ByVal MyIncludeHierarchyMemberDefinitions As Boolean, _
        ByVal MyIncludeHierarchySetDefinitions As Boolean)
        MyBase.New(MyABCAnalysisParameter.Cube, MyDisplayMode, MyDisplayDepth, MyShowHeaders, MyShowMenu, MyShowTooltip, _
            MyIncludeHierarchyCache, MyIncludeHierarchyMemberDefinitions, MyIncludeHierarchySetDefinitions)
        InitializeComponent()
    End Sub

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Disables every action item but leaves the parent Clear item enabled, so its submenu still
    ''' opens with disabled entries. The items must already exist, created by PreparePopupMenu, or
    ''' the NullReferenceException is shown in a message box.
    ''' </summary>
    Friend Sub ResetPopupMenu()
        Try
            menuProperties.Enabled = False
            menuRefresh.Enabled = False
            menuOlapAddToMember.Enabled = False
            menuOlapAddToFilter.Enabled = False
            menuOlapAddToMeasures.Enabled = False
            menuClearMember.Enabled = False
            menuClearFilter.Enabled = False
            menuClearMeasure.Enabled = False
            menuSearchMembers.Enabled = False
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    'FUNZIONI PER CAMBIARE IL CONTEXT MENU IN BASE ALLA DATASOURCE
    Public Overrides Sub PreparePopupMenu()

        Try
            'DICHIARAZIONE
            If Not PopupMenu Is Nothing Then
                ' Clearing first keeps repeated calls from stacking duplicate items and
                ' separators.
                If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
            End If

            ' New items replace the WithEvents fields, so the Handles clauses follow them to the
            ' new instances. They start with these English texts, so ResetLocalization must run
            ' again after this to restore translated captions.
            menuProperties = New System.Windows.Forms.ToolStripMenuItem("Properties")
            menuRefresh = New System.Windows.Forms.ToolStripMenuItem("Refresh")
            menuOlapAddToMember = New System.Windows.Forms.ToolStripMenuItem("Add Item To Member Area")
            menuOlapAddToFilter = New System.Windows.Forms.ToolStripMenuItem("Add Item To Filter Area")
            menuOlapAddToMeasures = New System.Windows.Forms.ToolStripMenuItem("Add Item To Measure Area")
            menuClear = New System.Windows.Forms.ToolStripMenuItem("Clear")
            menuClearMember = New System.Windows.Forms.ToolStripMenuItem("Clear Member data")
            menuClearFilter = New System.Windows.Forms.ToolStripMenuItem("Clear Filter data")
            menuClearMeasure = New System.Windows.Forms.ToolStripMenuItem("Clear Measure data")
            menuSearchMembers = New System.Windows.Forms.ToolStripMenuItem("Find members...")


            '************** AGGREGAZIONE
            menuClear.DropDownItems.Add(menuClearMember)
            menuClear.DropDownItems.Add(menuClearMeasure)
            menuClear.DropDownItems.Add(menuClearFilter)


            '************** AGGREGAZIONE
            PopupMenu.Items.Add(menuOlapAddToMember)
            PopupMenu.Items.Add(menuOlapAddToMeasures)
            PopupMenu.Items.Add(menuOlapAddToFilter)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuSearchMembers)

            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuRefresh)

            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuClear)

            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuProperties)

            'SE NON ESISTE L'IMMAGINE
            If Me.ImageList16 Is Nothing Then Exit Sub
            ' Indexes up to 157 are read. With fewer images the lookup throws, the empty Catch
            ' swallows it, and every item after the failing line keeps no image.
            If Me.ImageList16.Images.Count <= 0 Then Exit Sub

            'SET DELLE IMMAGINI
            menuProperties.Image = ImageList16.Images(30)

            menuRefresh.Image = ImageList16.Images(29)
            menuOlapAddToMember.Image = ImageList16.Images(10)
            menuOlapAddToFilter.Image = ImageList16.Images(11)
            menuOlapAddToMeasures.Image = ImageList16.Images(10)
            menuClear.Image = ImageList16.Images(36)
            menuClearMember.Image = ImageList16.Images(36)
            menuClearMeasure.Image = ImageList16.Images(36)
            menuClearFilter.Image = ImageList16.Images(36)
            menuSearchMembers.Image = ImageList16.Images(157)


        Catch ex As Exception
        End Try


    End Sub

    'AGGIUNTA DEI PULSANTI DI CONTROLLO
    Protected Overrides Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.mvarSelectedNode Is Nothing Then Exit Sub

        'CAMPO PER IL DOUBLE CLICK
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub
        ' Double-click acts only in OLAP datasource mode and only on a node that carries a Tag.
        If Me.mvarDisplayMode <> DisplayModeEnum.OlapDatasource Then Exit Sub

        '*************************** QUI GESTISCO LE DATA SOURCE
        'ACCODAMENTO DEL CAMPO NELLA MEMORIA DI WORK
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Me.mvarSelectedNode.Tag)

        '*************************** ADD OLAP TO MEASURE
        If menuOlapAddToMeasures.Enabled = False Then
            MessageBox.Show("Object already defined.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'ACCODAMENTO DEL CAMPO NELLA MEMORIA DI WORK
        OnMenuOlapAddToMeasures(menuOlapAddToMeasures, EventArgs.Empty)

    End Sub
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'VARIABILI LOCALI
        Dim selectedNode As System.Windows.Forms.TreeNode
        Dim selectedItem As Object

        '***************** QUI VIA I VECCHI DATI, GLI SBIANCHETTAMENTI
        If Not (mvarSelectedNode Is Nothing) Then
            ' Restores the old node's colors and forgets it before the hit test, so a click on
            ' empty space leaves nothing selected.
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        'CAMBIO LA MODALITA' DEL MENU
        menuRefresh.Enabled = False
        menuSearchMembers.Enabled = False

        '***************** CONOSCO LA POSIZIONE DEL MOUSE
        selectedNode = NodeHitTest(e.X, e.Y)

        '***************** SE IL NODO NON PUO' ESSERE SELEZIONATO
        If (selectedNode Is Nothing) Then

            PaintSelectedNode()
            ' Listeners get Nothing to show that no item is selected.
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub

        Else
            selectedItem = selectedNode.Tag
            If selectedItem Is Nothing Then

                PaintSelectedNode()
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
                Exit Sub

            End If
        End If

        '***************** SE IL NODO PUO' ESSERE SELEZIONATO
        'SELEZIONO IL NODO PER PRIMA COSA
        TreeViewControl.SelectedNode = selectedNode

        'ASSEGNO IL VALORE DEL NODO DI SELEZIONE E RENDO Le PROPRIETA' UTILIZZABILI AL CLIENTE
        mvarSelectedNode = selectedNode
        PaintSelectedNode()

        'ATTIVO IL MENU DI PROPRIETA'
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, selectedItem)

        'SELEZIONO IL TIPO DI OGGETTO CHE PUO' ESSERE SELEZIONATO
        Select Case selectedItem.GetType
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                menuRefresh.Enabled = True
                ' Refresh applies to any level, but member search is offered only for non-measure
                ' levels.
                If Not DirectCast(selectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).IsMeasureLevel Then
                    menuSearchMembers.Enabled = True
                End If

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                ' Search is offered only when the member reports at least one child.
                If DirectCast(selectedItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).MemberChildrenCardinality > 0 Then
                    menuSearchMembers.Enabled = True
                End If
        End Select

        'Abilito il menu
        menuProperties.Enabled = True

    End Sub
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'VARIABILI LOCALI
        Dim selectedNode As System.Windows.Forms.TreeNode = Me.NodeHitTest(e.X, e.Y)
        Dim selectedPoint As Point

        'SE NON POSSIAMO SELEZIONARE IL NODO E' MEGLIO FERMARSI QUI
        If (selectedNode Is Nothing) Then Exit Sub
        If selectedNode.Tag Is Nothing Then Exit Sub
        ' The menu stays empty until PreparePopupMenu has run. Enabled states were set by the
        ' mouse-down handler on the same node.
        If PopupMenu.Items.Count <= 0 Then Exit Sub

        '*************************** QUI TUTTA LA GESTIONE PER OLAP
        'GESTIONE DEL CONTEXT POPUP CON IL RIGHT CLICK DEL MOUSE
        If e.Button = Windows.Forms.MouseButtons.Right Then

            'SELEZIONO IL PUNTO DOVE MONTARE IL POPUP MENU
            selectedPoint = New Point(e.X, e.Y)

            'MONTO IL POPUP MENU
            PopupMenu.Show(TreeViewControl.PointToScreen(selectedPoint))

        End If

    End Sub
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        'VARIABILI LOCALI
        Dim dragData As DataObject
        Dim dragEffects As DragDropEffects
        Dim myNode As System.Windows.Forms.TreeNode
        Dim myError As Boolean

        '*************************** QUI GESTISCO LE DATA SOURCE
        'SE L'UTENTE NON HA FATTO IL TRIGGER CON IL MOUSE
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' Dragging is refused while all three add items are disabled, as they are after
        ' ResetPopupMenu.
        If Not (menuOlapAddToMember.Enabled _
           OrElse menuOlapAddToFilter.Enabled _
           OrElse menuOlapAddToMeasures.Enabled) Then Exit Sub

        'N.B.: il Drag&Drop può scattare anche dallo spostamento dell'icona con il Drag&Drop 
        If e.Item.GetType IsNot GetType(TreeNode) Then Exit Sub
        myNode = DirectCast(e.Item, TreeNode)

        'N.B.: se non ho la proprietà Tag disponibile non è il caso di procedere
        If myNode.Tag Is Nothing Then Exit Sub

        'Determino le caratteristiche dell'oggetto che sto trascinando
        myError = True
        ' Each Case is a Boolean tested against myError, which is True, so the first true type
        ' test matches. Only tags whose exact type is Member or Measure go on to be dragged; a
        ' Level or a subclass of either type leaves here.
        Select Case myError
            Case (myNode.Tag.GetType Is GetType(Member))
            Case (myNode.Tag.GetType Is GetType(Measure))
            Case Else
                Exit Sub
        End Select

        '****** HO INSERITO UN NODO NELLA DATA SOURCE
        'INIZIALIZZO DATA ED AVVIO IL DRAG&DROP
        dragData = New DataObject
        dragEffects = DragDropEffects.Copy

        ' The data is keyed by the runtime type of the tag, so a drop target must ask for Member
        ' or Measure to read it back.
        dragData.SetData(myNode.Tag.GetType, myNode.Tag)
        TreeViewControl.DoDragDrop(dragData, dragEffects)

    End Sub

    'AZIONI SUL MENU GRAFICO
    Private Sub OnMenuOlapAddToMember(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddToMember.Click

        Dim selectedItem As System.Windows.Forms.ToolStripMenuItem

        'SE LE PROPRIETA' SONO VUOTE
        If MySender Is Nothing Then Exit Sub
        ' The exact type is required, so a subclass of ToolStripMenuItem is rejected.
        If MySender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

        'RECUPERO IL VALORE (Singola scelta)
        selectedItem = CType(MySender, System.Windows.Forms.ToolStripMenuItem)
        If selectedItem Is Nothing Then Exit Sub

        If selectedItem.Tag Is Nothing Then Exit Sub

        'ACCODAMENTO DEL CAMPO NELLA MEMORIA DI WORK
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapAddToMember, selectedItem.Tag)

    End Sub
    Private Sub OnMenuOlapAddToFilter(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddToFilter.Click

        Dim selectedItem As System.Windows.Forms.ToolStripMenuItem

        'SE LE PROPRIETA' SONO VUOTE
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

        'RECUPERO IL VALORE (Singola scelta)
        selectedItem = CType(MySender, System.Windows.Forms.ToolStripMenuItem)
        If selectedItem Is Nothing Then Exit Sub

        If selectedItem.Tag Is Nothing Then Exit Sub

        'ACCODAMENTO DEL CAMPO NELLA MEMORIA DI WORK
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapAddToFilter, selectedItem.Tag)

    End Sub
    Private Sub OnMenuOlapAddToMeasures(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddToMeasures.Click

        Dim selectedItem As System.Windows.Forms.ToolStripMenuItem

        'SE LE PROPRIETA' SONO VUOTE
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

        'RECUPERO IL VALORE (Singola scelta)
        selectedItem = CType(MySender, System.Windows.Forms.ToolStripMenuItem)
        If selectedItem Is Nothing Then Exit Sub

        If selectedItem.Tag Is Nothing Then Exit Sub

        'ACCODAMENTO DEL CAMPO NELLA MEMORIA DI WORK
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapAddToMeasure, selectedItem.Tag)

    End Sub

    ''' <summary>
    ''' Hands the selected node's Tag to listeners, which decide what properties to show.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuProperties.Click

        'SE NON HO SELEZIONATO UN NODO E' MEGLIO USCIRE SUBITO
        If Me.mvarSelectedNode Is Nothing Then Exit Sub
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub

        RaiseEvent PropertyChanged(Me, PropertyEnum.Properties, mvarSelectedNode.Tag)

    End Sub

    ''' <summary>
    ''' The clear events carry no data. The listener decides which area to empty.
    ''' </summary>
    Private Sub OnMenuClearColumns(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuClearMember.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapClearMember, Nothing)
    End Sub

    Private Sub OnMenuClearFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuClearFilter.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapClearFilter, Nothing)
    End Sub

    Private Sub OnMenuClearMeasures(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuClearMeasure.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.OlapClearMeasure, Nothing)
    End Sub


    Private Sub OnMenuRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuRefresh.Click

        Dim mvarNewChildNode As System.Windows.Forms.TreeNode
        Dim mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

        'SE NON HO SELEZIONATO UN NODO
        If Me.mvarSelectedNode Is Nothing Then Exit Sub

        'SE IL NODO DI SELEZIONE E' VUOTO
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub

        'SE IL NODO DI SELEZIONE E' UN LIVELLO
        If Me.mvarSelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then Exit Sub

        'RECUPERO IL NODO DI SELEZIONE
        mvarLevel = CType(Me.mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

        'SE IL NODO DI SELEZIONE E' UN LIVELLO NON VALIDO
        If mvarLevel.IsMeasureLevel Then Exit Sub

        '*************************************** CARICAMENTO DELLE MEASURES
        'LO SVUOTO IL NODO DI SELEZIONE PER FARE IL REFRESH DEL VALORE DEL NODO DI SELEZIONE
        If Me.mvarSelectedNode.GetNodeCount(False) > 0 Then Me.mvarSelectedNode.Nodes.Clear()

        'AGGIUNGO I NUOVI ELEMENTI
        mvarNewChildNode = New System.Windows.Forms.TreeNode("_Dummy_node_")
        Me.mvarSelectedNode.Nodes.Add(mvarNewChildNode)

        'LO CHIUDO PER FORZARE IL REFRESH
        Me.mvarSelectedNode.Collapse()

    End Sub

    Private Sub menuSearchMembers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSearchMembers.Click

        'SE NON HO SELEZIONATO UN NODO
        If Me.mvarSelectedNode Is Nothing Then Exit Sub

        'SE IL NODO DI SELEZIONE E' VUOTO
        If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub

        ' The first true Case runs. A tag that is neither a Level nor a Member does nothing.
        Select Case True
            Case (Me.mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level))
                Dim members As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing
                Dim newMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                Dim mvarNewChildNode As System.Windows.Forms.TreeNode
                Dim mvarNewGrandChildNode As System.Windows.Forms.TreeNode
                Dim level As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

                'RECUPERO IL NODO DI SELEZIONE
                level = CType(Me.mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

                'SE IL NODO DI SELEZIONE E' UN LIVELLO NON VALIDO
                If level.IsMeasureLevel Then Exit Sub

                'SELEZIONO TUTTI I MEMBRI DI UN LIVELLO
                members = Me.SelectLevelMembers(level, "")
                If members Is Nothing Then Exit Sub

                'SE NON E' STATO ESTRATTO ALCUN MEMBRO
                If members.Count <= 0 Then Exit Sub

                '*************************************** CARICAMENTO DEI MEMBRI
                Me.TreeViewControl.BeginUpdate()

                'LO SVUOTO IL NODO DI SELEZIONE PER FARE IL REFRESH DEL VALORE DEL NODO DI SELEZIONE
                Me.mvarSelectedNode.Nodes.Clear()

                'AGGIUNGO I NUOVI ELEMENTI
                For Each newMember In members
                    ' Image 33 is used when MemberExpression is empty and 34 otherwise. The same
                    ' rule is applied in the Member branch below.
                    If newMember.MemberExpression = "" Then
                        mvarNewChildNode = New System.Windows.Forms.TreeNode(newMember.MemberCaption, 33, 33)
                    Else
                        mvarNewChildNode = New System.Windows.Forms.TreeNode(newMember.MemberCaption, 34, 34)
                    End If

                    mvarNewChildNode.Tag = newMember
                    Me.mvarSelectedNode.Nodes.Add(mvarNewChildNode)

                    ' A placeholder child gives the node an expand sign without loading its
                    ' members. The same "_Dummy_node_" text marks it everywhere in this class.
                    If newMember.MemberChildrenCardinality > 0 Then
                        mvarNewGrandChildNode = New System.Windows.Forms.TreeNode("_Dummy_node_")
                        mvarNewChildNode.Nodes.Add(mvarNewGrandChildNode)
                    End If
                Next

                'SE AL TERMINE DELL'ESTRAZIONE NON HO (CASU) ALCUN FIGLIO ESPANSO DEL NODO DI SELEZIONE, COLLASSO IL NODO DI SELEZIONE
                If (Me.mvarSelectedNode.GetNodeCount(False) = 1) And (Me.mvarSelectedNode.Nodes(0).Text = "_Dummy_node_") Then
                    Me.mvarSelectedNode.Collapse()
                Else
                    Me.mvarSelectedNode.Expand()
                End If

                Me.TreeViewControl.EndUpdate()

            Case (Me.mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member))
                Dim members As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
                Dim newMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                Dim mvarNewChildNode As System.Windows.Forms.TreeNode
                Dim mvarNewGrandChildNode As System.Windows.Forms.TreeNode
                Dim member As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member

                'RECUPERO IL NODO DI SELEZIONE
                member = CType(Me.mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

                'SELEZIONO TUTTI I MEMBRI FIGLI DI UN MEMBRO
                members = Me.SelectChildMembers(member)
                If members Is Nothing Then Exit Sub

                'SE NON E' STATO ESTRATTO ALCUN MEMBRO
                If members.Count <= 0 Then Exit Sub

                '*************************************** CARICAMENTO DEI MEMBRI
                Me.TreeViewControl.BeginUpdate()

                'LO SVUOTO IL NODO DI SELEZIONE PER FARE IL REFRESH DEL VALORE DEL NODO DI SELEZIONE
                Me.mvarSelectedNode.Nodes.Clear()

                'AGGIUNGO I NUOVI ELEMENTI
                For Each newMember In members
                    ' Placeholder members get no node of their own. They go to AddCascadeMembers
                    ' with the selected node as parent.
                    If newMember.MemberIsPlaceholder Then
                        AddCascadeMembers(newMember, Me.mvarSelectedNode)
                    Else
                        If newMember.MemberExpression = "" Then
                            mvarNewChildNode = New System.Windows.Forms.TreeNode(newMember.MemberCaption, 33, 33)
                        Else
                            mvarNewChildNode = New System.Windows.Forms.TreeNode(newMember.MemberCaption, 34, 34)
                        End If
                        mvarNewChildNode.Tag = newMember
                        Me.mvarSelectedNode.Nodes.Add(mvarNewChildNode)

                        If newMember.MemberChildrenCardinality > 0 Then
                            mvarNewGrandChildNode = New System.Windows.Forms.TreeNode("_Dummy_node_")
                            mvarNewChildNode.Nodes.Add(mvarNewGrandChildNode)
                        End If
                    End If
                Next

                'SE AL TERMINE DELL'ESTRAZIONE NON HO (CASU) ALCUN FIGLIO ESPANSO DEL NODO DI SELEZIONE, COLLASSO IL NODO DI SELEZIONE
                If (Me.mvarSelectedNode.GetNodeCount(False) = 1) And (Me.mvarSelectedNode.Nodes(0).Text = "_Dummy_node_") Then
                    Me.mvarSelectedNode.Collapse()
                Else
                    Me.mvarSelectedNode.Expand()
                End If

                Me.TreeViewControl.EndUpdate()

        End Select

    End Sub

    'LOCALIZZAZIONE IN AUTOMATICO
    Public Overrides Sub ResetLocalization()

        'RICHIAMO LA FUNZIONE PADRE
        MyBase.ResetLocalization()

        ' The base texts are already set. The empty Catch swallows a failure, for example items
        ' not yet created, and leaves the remaining captions unchanged.
        Try

            'POPUP MENU ITEM
            Me.menuProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PROPERTIES
            Me.menuRefresh.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_REFRESH
            Me.menuOlapAddToMember.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_MEMBER
            Me.menuOlapAddToFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_FILTER
            Me.menuOlapAddToMeasures.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_TO_MEASURE
            Me.menuClear.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR
            Me.menuClearMember.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_MEMBER
            Me.menuClearFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_FILTER
            Me.menuClearMeasure.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CLEAR_MEASURE
            Me.menuSearchMembers.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_SEARCH_MEMBERS

        Catch ex As Exception
        End Try

    End Sub

End Class
