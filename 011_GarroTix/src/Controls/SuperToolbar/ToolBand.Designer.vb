Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Controls.SuperToolbar
    Partial Class ToolBand
        Inherits System.Windows.Forms.Control

        '[Component] overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not components Is Nothing Then
                If Not mvarColors Is Nothing Then
                    mvarColors.Dispose()
                End If

                components.Dispose()
            End If

            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Component Designer
        Private components As System.ComponentModel.IContainer

        'Required by the Windows Form Designer
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub
    End Class
End Namespace
