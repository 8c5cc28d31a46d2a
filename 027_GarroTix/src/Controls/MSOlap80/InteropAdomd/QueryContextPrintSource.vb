Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' The print preview document: a docked window whose QueryContextPrintDocument is filled by
    ''' the print procedure of the view that opened it, and shown in a preview control.
    ''' </summary>
    Public Class QueryContextPrintSource
        Inherits GarroTix.DockingManager.DockContent

        ''' <summary>
        ''' Fills the print document with the contents of the calling view.
        ''' </summary>
        Public Delegate Sub PrintProcedureDelegate(ByVal MyPrintDocument As QueryContextPrintDocument)

        Private mvarPrintProcedure As PrintProcedureDelegate
        Private mvarPrintDocument As QueryContextPrintDocument
        Protected WithEvents PreviewControl As New C1.Win.C1Preview.C1PrintPreviewControl

        Public Sub New()
            MyBase.New()
            PreviewControl.Dock = DockStyle.Fill
            Me.Controls.Add(PreviewControl)
        End Sub

        Public Sub New(ByVal MyPrintProcedure As PrintProcedureDelegate)
            Me.New()
            mvarPrintProcedure = MyPrintProcedure
        End Sub

        Public Property PrintProcedure() As PrintProcedureDelegate
            Get
                Return mvarPrintProcedure
            End Get
            Set(ByVal value As PrintProcedureDelegate)
                mvarPrintProcedure = value
            End Set
        End Property

        ''' <summary>
        ''' The document last built by DisplayDocument; Nothing before the first call.
        ''' </summary>
        Public ReadOnly Property PrintDocument() As QueryContextPrintDocument
            Get
                Return mvarPrintDocument
            End Get
        End Property

        ''' <summary>
        ''' Builds a new document through the print procedure and shows it in the preview.
        ''' </summary>
        Public Sub DisplayDocument()
            Dim document As New QueryContextPrintDocument()
            If mvarPrintProcedure IsNot Nothing Then mvarPrintProcedure(document)
            mvarPrintDocument = document
            PreviewControl.Document = document
        End Sub

        Public Overridable Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Me.Close()
        End Sub
    End Class
End Namespace
