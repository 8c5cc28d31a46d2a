' Extends the interop query-results window in two ways: it can be handled as a savable document
' with a short-format flag, and its ABC, distribution and range commands each open a separate
' analysis view over the window's current query table.
Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
        Implements GarroTix.Utility.Documents.ISavableDocument

#Region " Implementing interface GarroTix.Utility.Documents.ISavableDocument "

        ''' <summary>
        ''' Starts False and changes only through IsFormatShort.
        ''' </summary>
        Private bIsFormatShort As Boolean

        Public Property IsFormatShort() As Boolean
            Get
                Return bIsFormatShort
            End Get
            Set(ByVal value As Boolean)
                bIsFormatShort = value
            End Set
        End Property

#End Region

#Region " Analysis views "

        ''' <summary>
        ''' The ABC, distribution and range analyses open over this window's table in a window of
        ''' their own, as the main window opens the distribution analysis of a static report.
        ''' </summary>
        Public Overrides Sub OnTableShowAsABC()
            ' With no table loaded, the command does nothing instead of building a view over an
            ' absent table.
            If QueryTableSource Is Nothing Then Exit Sub
            Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.ABCAnalysis.FormABCAnalysisView(QueryTableSource)
            ' The main form owns the modeless view, so it stays above the main window and closes
            ' with it.
            MyView.Show(FormMain.MainForm)
        End Sub

        Public Overrides Sub OnTableShowAsDistribution()
            If QueryTableSource Is Nothing Then Exit Sub
            Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.FormDistributionAnalysisView(QueryTableSource)
            MyView.Show(FormMain.MainForm)
        End Sub

        ''' <summary>
        ''' Same guard and ownership as the ABC handler; only the view type differs.
        ''' </summary>
        Public Overrides Sub OnTableShowAsRangeAnalysis()
            If QueryTableSource Is Nothing Then Exit Sub
            Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.RangeAnalysis.FormRangeAnalysisView(QueryTableSource)
            MyView.Show(FormMain.MainForm)
        End Sub

#End Region

    End Class

End Namespace
