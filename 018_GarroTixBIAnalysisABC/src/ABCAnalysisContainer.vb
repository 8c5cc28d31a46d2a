Imports System.ComponentModel

''' <summary>
''' The drawing surface of an ABCAnalysisControl. The control paints its levels and nodes on it
''' and takes its mouse events; scrolling is the control's own.
''' </summary>
<ToolboxItem(False)> Public Class ABCAnalysisContainer
    Inherits ABCAnalysisScrollableControl

    Private mvarABCAnalysisControl As ABCAnalysisControl

    ''' <summary>
    ''' UserPaint lets the control paint itself; AllPaintingInWmPaint and DoubleBuffer stop
    ''' flicker while scrolling.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

    <Browsable(False)> Public Property ABCAnalysisControl() As ABCAnalysisControl
        Get
            Return mvarABCAnalysisControl
        End Get
        Set(ByVal value As ABCAnalysisControl)
            mvarABCAnalysisControl = value
        End Set
    End Property

End Class
