Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The bottom panel that shows the comments of the query or dashboard last run.
''' </summary>
Public Class FormQueryCommentSource
    Inherits GarroTix.DockingManager.DockContent

    Friend WithEvents CommentsControl As RichTextBox

    Public Sub New()
        MyBase.New()
        CommentsControl = New RichTextBox()
        CommentsControl.Dock = DockStyle.Fill
        CommentsControl.ReadOnly = True
        CommentsControl.BorderStyle = BorderStyle.None
        Me.Controls.Add(CommentsControl)
        Me.HideOnClose = True
        Me.DockAreas = GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or _
                       GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom
    End Sub

    ''' <summary>
    ''' Empties the panel; MyEditable lets the user type into it.
    ''' </summary>
    Friend Sub InitialiseControlState(ByVal MyEditable As Boolean)
        CommentsControl.Clear()
        CommentsControl.ReadOnly = Not MyEditable
    End Sub

    Friend Sub ShowComments(ByVal MyEditor As QueryEditor)
        CommentsControl.Text = If(MyEditor.ItemComments, "")
    End Sub

    ''' <summary>
    ''' Shows the given comments and returns them as the panel holds them.
    ''' </summary>
    Friend Function GetComments(ByVal MyComments As String) As String
        CommentsControl.Text = If(MyComments, "")
        Return CommentsControl.Text
    End Function

End Class

End Namespace
