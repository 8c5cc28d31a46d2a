' Extends the query designer form with visual-style setup, localized captions for its data-source
' panels, an undo/redo history of designer snapshots, and export of catalog items through the main
' form. Each recorded change stores the designer's inner XML as a snapshot in a lazily created
' list, and mvarCurrentHistoryIndex holds the 1-based position of the snapshot shown. The Move
' methods load a snapshot back into the designer with PrepareQueryDesigner and then refresh the
' main form's Edit menu. InitialiseControls records the first snapshot once the controls are
' styled. The export handlers pick a main-form export method by the exact runtime type of the item
' passed in.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports C1.Win.C1Ribbon

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region " Tool Window for Query Definition Result"
    '''*****************************************************************
    '''* Procedure:         InitialiseControls
    '''* Purpose:           Initialises any controls on the form.
    '''* Parameters:        None.
    '''* Returns:           None
    '''*****************************************************************
    Protected Overrides Sub InitialiseControls()
        MyBase.InitialiseControls()
        ' Without the dimension browser tab the method returns here, so no styling is applied and
        ' the first history snapshot is not recorded either.
        If mvarTabDimensionBrowser Is Nothing Then
            Return
        End If
        ' Visual styles other than these three leave the header type and inactive text colour as
        ' the base form set them.
        Select Case FormMain.MainForm.VisualStyle
            Case VisualStyle.Office2003
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.AdvancedGradient1
                mvarTabDimensionBrowser.TextInactiveColor = System.Drawing.Color.White
            Case VisualStyle.Office2007
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.OutlookGradient
                mvarTabDimensionBrowser.TextInactiveColor = System.Drawing.Color.Black
            Case VisualStyle.Office2010
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Metro
                mvarTabDimensionBrowser.TextInactiveColor = System.Drawing.Color.Black
        End Select
        ' Records the initial designer state as the first history entry, giving Undo a starting
        ' point to return to.
        OnRecordChanges()
    End Sub
#End Region
#Region " Localizacija I18n "
    ''' <summary>
    ''' Re-applies localized captions after the base class resets its own; each panel or selector
    ''' that has not been created is skipped rather than failing.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        MyBase.ResetLocalization()
        If Not Me.RowDataSource Is Nothing Then
            RowDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_ROW_DATA
        End If
        If Not Me.ColumnDataSource Is Nothing Then
            ColumnDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_COLUMN_DATA
        End If
        If Not Me.FilterDataSource Is Nothing Then
            FilterDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_FILTER_DATA
        End If
        If Not Me.MeasureDataSource Is Nothing Then
            MeasureDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_MEASURE_DATA
        End If
        If Not Me.QueryRowFunctionSelector Is Nothing Then
            QueryRowFunctionSelector.Caption = My.Resources.CubePlayerLocalization.TITLE_ROW_SET_FUNCTIONS
        End If
        If Not Me.QueryColumnFunctionSelector Is Nothing Then
            QueryColumnFunctionSelector.Caption = My.Resources.CubePlayerLocalization.TITLE_COLUMN_SET_FUNCTIONS
        End If
        PostaviCaptionZaMjere()
    End Sub
#End Region
#Region "Undo/Redo"
    ''' <summary>
    ''' 1-based position of the snapshot currently shown; after a new change is recorded it equals
    ''' the list count.
    ''' </summary>
    ReadOnly Property CurrentHistoryIndex() As Integer
        Get
            CurrentHistoryIndex = mvarCurrentHistoryIndex
        End Get
    End Property
    ''' <summary>
    ''' Created on first access, so callers never get Nothing. Entries are read by 0-based position,
    ''' while each stores its own 1-based Index.
    ''' </summary>
    Private ReadOnly Property CPInnerXMLs() As CPInnerDesignerXMLs
        Get
            If mvarCPInnerXMLs Is Nothing Then
                mvarCPInnerXMLs = New CPInnerDesignerXMLs
            End If
            CPInnerXMLs = mvarCPInnerXMLs
        End Get
    End Property
    Protected Overrides Sub OnRecordChanges()
        Dim XMLObject As CPInnerDesignerXML
        XMLObject = New CPInnerDesignerXML
        XMLObject.InnerXML = QueryDesigner.GetInnerXML
        ' After stepping back, a new change discards every snapshot later than the current one.
        ' Current index k (1-based) is at position k-1, so positions k to Count-1 go: with 5
        ' entries at index 3, positions 3 and 4 (entries 4 and 5) are removed and the new snapshot
        ' becomes entry 4.
        If mvarCurrentHistoryIndex < CPInnerXMLs.Count AndAlso CPInnerXMLs.Count > 1 Then
            ' Removal targets are copied first, because removing while walking the live list by
            ' position would shift the remaining items.
            Dim zLista As ArrayList
            zLista = New ArrayList
            For i As Integer = mvarCurrentHistoryIndex To CPInnerXMLs.Count - 1
                zLista.Add(CPInnerXMLs.Item(i))
            Next i

            If zLista.Count > 0 Then
                ' Any failure while removing is ignored, and the new snapshot is still appended.
                Try
                    For i As Integer = 0 To zLista.Count - 1
                        CPInnerXMLs.Remove(zLista.Item(i))
                    Next i
                Catch ex As Exception

                End Try
            End If
        End If

        CPInnerXMLs.Add(XMLObject)
        ' The new snapshot's Index is its 1-based place in the list, and it becomes current, which
        ' disables Redo.
        XMLObject.Index = CPInnerXMLs.Count
        mvarCurrentHistoryIndex = CPInnerXMLs.Count
        ' Dimension/measure compatibility is applied only on the first run, and only when the
        ' designer has it switched on.
        If IsFirstRun Then
            If mvarQueryDesigner.UseDimensionMeasureCompatibility Then
                m_SetDimensionMeasureCompatibility()
            End If
        End If
        UpdateHistoryMenus()
    End Sub

    ''' <summary>
    ''' Undo and Go to First need an earlier snapshot (index above 1); Redo and Go to Last need a
    ''' later one. With an empty history the menu states are left as they were.
    ''' </summary>
    Friend Sub UpdateHistoryMenus()
        If CPInnerXMLs.Count > 0 Then
            FormMain.MainForm.MenuEditGotoFirst.Enabled = mvarCurrentHistoryIndex > 1
            FormMain.MainForm.MenuEditUndo.Enabled = mvarCurrentHistoryIndex > 1
            FormMain.MainForm.MenuEditRedo.Enabled = mvarCurrentHistoryIndex < CPInnerXMLs.Count
            FormMain.MainForm.MenuEditGotoLast.Enabled = mvarCurrentHistoryIndex < CPInnerXMLs.Count
        End If
    End Sub
    Friend Sub MoveFirst()
        If CPInnerXMLs.Count <= 0 Then Exit Sub
        Dim XMLObject As CPInnerDesignerXML = New CPInnerDesignerXML
        ' Position 0 holds the oldest snapshot, whose Index is 1.
        XMLObject = CPInnerXMLs.Item(0)
        If XMLObject Is Nothing Then Exit Sub
        mvarCurrentHistoryIndex = XMLObject.Index
        Dim zInnerXML As String
        zInnerXML = ""
        zInnerXML = XMLObject.InnerXML
        ' Loads the stored XML back into the designer before the menus reflect the new position.
        PrepareQueryDesigner(zInnerXML)
        UpdateHistoryMenus()
    End Sub
    Friend Sub MovePrevious()
        If CPInnerXMLs.Count <= 0 Then Exit Sub
        ' Steps back one entry: the target Index is current - 1, stored at 0-based position
        ' current - 2. From index 3 this reads position 1, the entry with Index 2.
        Dim zIndex As Integer = mvarCurrentHistoryIndex - 1
        Dim XMLObject As CPInnerDesignerXML = CPInnerXMLs.Item(zIndex - 1)
        If XMLObject Is Nothing Then Exit Sub
        Dim zIdx As Integer
        zIdx = XMLObject.Index
        ' A negative stored Index is clamped to 0 before it becomes the current position.
        If zIdx < 0 Then
            zIdx = 0
        End If
        mvarCurrentHistoryIndex = zIdx
        Dim zInnerXML As String
        zInnerXML = ""
        zInnerXML = XMLObject.InnerXML
        PrepareQueryDesigner(zInnerXML)
        UpdateHistoryMenus()
    End Sub
    Friend Sub MoveNext()
        If CPInnerXMLs.Count <= 0 Then Exit Sub
        ' The current 1-based index equals the 0-based position of the next snapshot: from index 2
        ' this reads position 2, the entry with Index 3.
        Dim XMLObject As CPInnerDesignerXML = CPInnerXMLs.Item(mvarCurrentHistoryIndex)
        If XMLObject Is Nothing Then Exit Sub
        mvarCurrentHistoryIndex = XMLObject.Index
        Dim zInnerXML As String
        zInnerXML = ""
        zInnerXML = XMLObject.InnerXML
        PrepareQueryDesigner(zInnerXML)
        UpdateHistoryMenus()
    End Sub
    Friend Sub MoveLast()
        If CPInnerXMLs.Count <= 0 Then Exit Sub
        ' The last position holds the newest snapshot; its Index equals Count, which disables Redo
        ' and Go to Last.
        Dim XMLObject As CPInnerDesignerXML = CPInnerXMLs.Item(CPInnerXMLs.Count - 1)
        If XMLObject Is Nothing Then Exit Sub
        mvarCurrentHistoryIndex = XMLObject.Index
        Dim zInnerXML As String
        zInnerXML = ""
        zInnerXML = XMLObject.InnerXML
        PrepareQueryDesigner(zInnerXML)
        UpdateHistoryMenus()
    End Sub
#End Region
#Region " ISV Licenciranje "
    ''' <summary>
    ''' Mirrors the main form's licence state, so the designer follows the application-level
    ''' setting.
    ''' </summary>
    Public Overrides ReadOnly Property IsMasterLicence() As Boolean
        Get
            Return FormMain.MainForm.IsMasterLicence
        End Get
    End Property
    ''' <summary>
    ''' Routes an item to the main form's catalog export method matching its exact runtime type.
    ''' Because Is GetType compares types exactly, a subclass of any of these four types matches no
    ''' case and nothing is exported; Nothing is ignored as well, and MyData is never reassigned
    ''' despite being ByRef.
    ''' </summary>
    Protected Overrides Sub OnExportToCatalog(ByRef MyData As Object)
        Dim zMjera As Measure
        Dim zSLCM As LocalCalculatedMember
        Dim zSLCSet As LocalCalculatedSet
        Dim zNS As NamedSet
        If MyData Is Nothing Then Exit Sub
        Select Case True
            Case MyData.GetType Is GetType(Measure)
                zMjera = CType(MyData, Measure)
                If zMjera Is Nothing Then Exit Sub
                FormMain.MainForm.ExportMeasureToCatalog(zMjera)
            Case MyData.GetType Is GetType(LocalCalculatedMember)
                zSLCM = CType(MyData, LocalCalculatedMember)
                If zSLCM Is Nothing Then Exit Sub
                FormMain.MainForm.ExportMemberToCatalog(zSLCM)
            Case MyData.GetType Is GetType(LocalCalculatedSet)
                zSLCSet = CType(MyData, LocalCalculatedSet)
                If zSLCSet Is Nothing Then Exit Sub
                FormMain.MainForm.ExportLocalSetToCatalog(zSLCSet)
            Case MyData.GetType Is GetType(NamedSet)
                zNS = CType(MyData, NamedSet)
                If zNS Is Nothing Then Exit Sub
                FormMain.MainForm.ExportNamedSetToCatalog(zNS)
        End Select
    End Sub
    ''' <summary>
    ''' Same type dispatch as OnExportToCatalog, but each type is sent to the main form's master
    ''' catalog export instead.
    ''' </summary>
    Protected Overrides Sub OnExportToMasterCatalog(ByRef MyData As Object)
        Dim zMjera As Measure
        Dim zSLCM As LocalCalculatedMember
        Dim zSLCSet As LocalCalculatedSet
        Dim zNS As NamedSet
        If MyData Is Nothing Then Exit Sub
        Select Case True
            Case MyData.GetType Is GetType(Measure)
                zMjera = CType(MyData, Measure)
                If zMjera Is Nothing Then Exit Sub
                FormMain.MainForm.ExportMeasureToMasterCatalog(zMjera)
            Case MyData.GetType Is GetType(LocalCalculatedMember)
                zSLCM = CType(MyData, LocalCalculatedMember)
                If zSLCM Is Nothing Then Exit Sub
                FormMain.MainForm.ExportMemberToMasterCatalog(zSLCM)
            Case MyData.GetType Is GetType(LocalCalculatedSet)
                zSLCSet = CType(MyData, LocalCalculatedSet)
                If zSLCSet Is Nothing Then Exit Sub
                FormMain.MainForm.ExportLocalSetToMasterCatalog(zSLCSet)
            Case MyData.GetType Is GetType(NamedSet)
                zNS = CType(MyData, NamedSet)
                If zNS Is Nothing Then Exit Sub
                FormMain.MainForm.ExportNamedSetToMasterCatalog(zNS)
        End Select
    End Sub
#End Region
End Class
End Namespace
