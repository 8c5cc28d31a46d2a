' Lets the user choose a colour schema for the 2D graph of the active docked query document, then
' applies it. The handler finds the active form among five known document types and takes that
' form's 2D graph source and its graph style. It opens a schema dialog primed with the source's
' current colour schema. If the user confirms a schema whose name differs from the style's current
' one, it renames the style's schema, reloads the colour schema from the style and resets the
' graph through OnMenuGraph2DReset.
Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms
Imports GarroTix.Orion.Core
Imports GarroTix.ReportingServices.ReportService
Imports GarroTix.ReportingServices.ReportExecution2005.Message
Imports GarroTix.ReportingServices.ReportExecution2005
Imports GarroTix.Text.ExcelXml
Imports GarroTix.Reporting.ExcelXml
Imports GarroTix.Connectors.MSOlap80
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Solutions
Imports GarroTix.Forms.MSOlap80.Foundation
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80

Imports GarroTix.Common
Imports GarroTix.Common.Licensing
Imports GarroTix.Utility.Security

Imports GarroTix.Connectors.MSOlap80.Solutions.Traces
Imports GarroTix.Connectors.MSOlap80.MetaData

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Imports C1.Win.C1Chart

Imports GarroTix.Orion.Applications
Imports GarroTix.Applications.CP3

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Utility.Documents


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase

#Region " Events "

#Region "Graph"

    ''' <summary>
    ''' Nothing happens unless a supported document is active and both its graph source and its
    ''' graph style can be found.
    ''' </summary>
    Friend Sub OnMenuGraph2DSchema(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DSchema.Click

        If ( Me.DockingManager.ActiveDocument Is Nothing ) Then Exit Sub

        ' A document whose form has no Tag is ignored. The Tag's value is never read here; only
        ' its presence is checked.
        If ( Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing ) Then Exit Sub

        Dim DialogGraphSchema As DialogLoadGraphSchema
        Dim ICubePlayerResultsGraphSource2D As IQueryGraph2DStyle
        Dim IQueryGraphStyle As IQueryGraphStyle
        ' Both references begin as Nothing so that, when no case matches or the lookup fails, the
        ' checks after the Try make the handler exit quietly.
        Dim QueryGraphColorSchema As QueryGraphColorSchema = Nothing
        IQueryGraphStyle = Nothing
        ICubePlayerResultsGraphSource2D = Nothing


        ' Any exception raised during the lookup is swallowed. Whatever was assigned before it
        ' stays, and the Nothing checks below decide whether to go on.
        Try
            ' Select Case True runs only the first case whose test is True. The tests compare
            ' exact types with Is, so a subclass of one of these forms matches no case and the
            ' handler exits.
            Select Case True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryDashboardSource)
                    If (Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing))) Then
                        ICubePlayerResultsGraphSource2D = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                        ' For the dashboard, designer and results forms the source is cast to
                        ' CubePlayerGraph2DSource to reach IQueryGraphStyle. If the cast fails,
                        ' the Catch leaves the style as Nothing.
                        If (Not (CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing)) Then
                            IQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    End If
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryDesignerSource)
                    If (Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing))) Then
                        ICubePlayerResultsGraphSource2D = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                        If (Not (CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing)) Then
                            IQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    End If

                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryResultsSource)
                    If (Not ((CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing))) Then
                        ICubePlayerResultsGraphSource2D = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                        If (Not (CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle Is Nothing)) Then
                            IQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    End If

                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryStaticReportSingleSource)
                    If (Not ((CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing))) Then
                        ICubePlayerResultsGraphSource2D = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                        ' The static report forms' source exposes IQueryGraphStyle directly, so no
                        ' cast is needed here.
                        If (Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle Is Nothing)) Then
                            IQueryGraphStyle = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                        End If
                    End If

                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType() Is GetType(FormQueryStaticReportMultiSource)
                    If (Not ((CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing))) Then
                        ICubePlayerResultsGraphSource2D = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                        If (Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle Is Nothing)) Then
                            IQueryGraphStyle = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                        End If
                    End If
            End Select

        Catch ex As Exception

        End Try

        ' Both the style and the source are needed: the style holds the schema name and the source
        ' receives the colour schema.
        If (IQueryGraphStyle Is Nothing) Then Exit Sub

        If (ICubePlayerResultsGraphSource2D Is Nothing) Then Exit Sub

        DialogGraphSchema = New DialogLoadGraphSchema()

        ' The dialog starts from the source's current colour schema, not from the style's schema
        ' name.
        DialogGraphSchema.InitialiseControlState(ICubePlayerResultsGraphSource2D.QueryGraphColorSchema)

        DialogGraphSchema.ShowDialog(Me)

        ' The result is reset so that a cancelled dialog leaves it as Nothing, and the handler
        ' then exits below.
        QueryGraphColorSchema = Nothing

        ' The chosen schema is read only when the dialog reports DialogOk.
        If (DialogGraphSchema.DialogOk = True) Then
            QueryGraphColorSchema = DialogGraphSchema.QueryGraphColorSchema
        End If

        Me.RemoveOwnedForm(DialogGraphSchema)

        ' The chosen schema was read before Dispose, so disposing the dialog does not lose the
        ' selection.
        DialogGraphSchema.Dispose()
        DialogGraphSchema = Nothing
        If (QueryGraphColorSchema Is Nothing) Then Exit Sub

        Try
            ' The names are compared without regard to case. For example, "Pastel" against
            ' "PASTEL" counts as the same schema, so the handler exits without resetting the
            ' graph. If either name is Nothing, ToUpper throws, the Catch swallows it and no
            ' change is made.
            If (IQueryGraphStyle.SchemaName.ToUpper.Equals(QueryGraphColorSchema.ItemName.ToUpper) = True) Then Exit Sub
            IQueryGraphStyle.SchemaName = QueryGraphColorSchema.ItemName
            ' The colour schema is obtained from the style only after its SchemaName has changed,
            ' so the source gets the colours that belong to the newly named schema.
            ICubePlayerResultsGraphSource2D.QueryGraphColorSchema = IQueryGraphStyle.GetColorSchema("")
            ' The graph is redrawn by calling the reset menu handler directly, with no sender and
            ' empty event arguments.
            OnMenuGraph2DReset(Nothing, EventArgs.Empty)
        Catch ex As Exception
        End Try

    End Sub

#End Region

#End Region

End Class
End Namespace
