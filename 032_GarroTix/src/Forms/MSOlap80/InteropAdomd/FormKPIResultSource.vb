' Docked window that shows the KPIs of an OLAP cube in a table control hosted on a smart panel.
' InitialiseControls builds the panel, registers it with MainPanelViewer and creates the table
' control with the form's image lists. ExecuteQuery then passes the KPI collection's cube to that
' control, so InitialiseControls must run first or nothing is displayed.
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Forms.MSOlap80.InteropAdomd
Public Class FormKPIResultSource
    'VEN-2436
    Inherits GarroTix.DockingManager.DockContent
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization



    ''' <summary>
    ''' WithEvents lets the Handles clause on OnControlKPITableSource receive this control's
    ''' property-change events.
    ''' </summary>
    Protected WithEvents mvarKPITableSource As ControlKPITableSource
    Public ReadOnly Property KPITableSource As ControlKPITableSource
        Get
            Return mvarKPITableSource
        End Get
    End Property

#Region "Constructors"


    Public Sub New()
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
    End Sub
    Protected Overridable Sub InitialiseControls()
        TablePanel = New GarroTix.Controls.SmartPanel.SmartPanel()
        TablePanel.SmartPanelViewer = MainPanelViewer
        TablePanel.Name = "TablePanel"
        MainPanelViewer.SmartPanels.Add(TablePanel)

        mvarKPITableSource = New ControlKPITableSource
        mvarKPITableSource.Dock = DockStyle.Fill
        mvarKPITableSource.ShowHeaders = True

        mvarKPITableSource.ImageList16 = ImageList16
        mvarKPITableSource.ImageList16Olap = ImageList16Olap
        mvarKPITableSource.ImageList16KPI = ImageList16KPI
        mvarKPITableSource.ImageList32KPI = ImageList32KPI
        TablePanel.Controls.Add(mvarKPITableSource)

    End Sub
    Protected TablePanel As Controls.SmartPanel.SmartPanel

#End Region

    ''' <summary>
    ''' Returns without doing anything when the collection is Nothing, has no cube or is empty. Only
    ''' the cube is passed on, so the collection's own items are never read here.
    ''' </summary>
    Public Sub ExecuteQuery(ByRef MyKpis As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIs)
        If MyKpis Is Nothing Then
            Exit Sub
        End If
        If MyKpis.Cube Is Nothing Then
            Exit Sub
        End If

        If MyKpis.Count <= 0 Then
            Exit Sub
        End If

        If KPITableSource Is Nothing Then Exit Sub
        Me.KPITableSource.DisplayKPIs(MyKpis.Cube)
    End Sub

    ''' <summary>
    ''' Empty here; derived forms can override it to respond when a property of the table control
    ''' changes.
    ''' </summary>
    Public Overridable Sub OnControlKPITableSource(ByRef MySender As Controls.MSOlap80.InteropAdomd.ControlKPITableSource, ByVal MyProperty As Controls.MSOlap80.InteropAdomd.ControlKPITableSource.PropertyEnum, ByRef MyData As Object) Handles mvarKPITableSource.ProperyChanged

    End Sub
End Class
End Namespace
