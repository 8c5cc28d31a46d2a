' Adds two members to the partial QueryDesignerDataSource list-view class: an event handler with
' an empty body, and a method that asks the inner list control to repaint.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Commands
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Interfaces
Imports GarroTix.Controls.MSOlap80.Constants
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ExtendedEvents
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.CommonDefinitions
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CJAxes
Imports System.Drawing.Design
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Enums

Imports GarroTix.Controls.MSOlap80


Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class QueryDesignerDataSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView


        ''' <summary>
        ''' The signature matches EventHandler, so it can be attached to a menu item event, but the
        ''' body runs no code.
        ''' </summary>
        Private Sub OnRemoveHandlerForMenuItem(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub
        Public Sub InvalidateListView()
            ' Only the inner list control is invalidated, not the toolbar host that contains it.
            Me.ListViewControl.Invalidate()
        End Sub

    End Class

End Namespace
