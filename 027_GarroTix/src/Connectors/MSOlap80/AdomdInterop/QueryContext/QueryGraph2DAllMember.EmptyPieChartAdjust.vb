' Adds a private parameterless Sub to the partial QueryGraph2DAllMember class, which inherits
' BaseObject, and places it in a pie chart region; the imports bring in charting, print preview,
' grid and ADOMD client types.
#Region "Imports"
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart.Extended
Imports System.Drawing
Imports System.Drawing.Printing
Imports C1.Win.C1Preview

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Translator
#End Region

#Region "Namespace"
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
#End Region

#Region "Public Class QueryGraph2DAllMember"
    Partial Public Class QueryGraph2DAllMember
        Inherits BaseObject

#Region "Pie chart"
        ''' <summary>
        ''' Because it is Private, only code inside QueryGraph2DAllMember can call it, including the
        ''' class's other partial files.
        ''' </summary>
        Private Sub AdjustPieChart_BackUp()
        End Sub
#End Region

    End Class
#End Region

End Namespace
