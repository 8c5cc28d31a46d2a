Imports System.ComponentModel


Namespace Forms.MSOlap80.AdomdControlBase
    Public Class FormDockContentBase
        Inherits DockingManager.DockContent

        ''' <summary>
        ''' Derived panels rely on ImageList16, which only InitializeComponent creates.
        ''' </summary>
        Public Sub New()
            MyBase.new()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

    End Class
End Namespace
