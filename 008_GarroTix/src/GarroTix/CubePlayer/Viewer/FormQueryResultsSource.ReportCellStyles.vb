' Writes the style, border, padding and format elements of a report layout to an XmlTextWriter,
' turning C1FlexGrid cell styles and query measure settings into named elements. Each method
' writes into whichever element the caller has open, so the caller decides nesting and order.
' MeasureStyle opens a Style element and leaves it open for later calls to fill and for the caller
' to close. Colours pass through GetHTMLColor and font sizes through GetFontSize. PaddingStyles
' always ends by writing the vertical alignment.
#Region "Used Namespaces"

Imports GarroTix.Analytics.Controls
Imports GarroTix.CP3.Expressions
Imports GarroTix.CP3.Expressions.ExpressionProvider
Imports GarroTix.Common.Licensing

Imports System.Data.SqlClient

Imports Microsoft.ReportingServices.RdlExpressions

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGridPrintable
Imports c1ex = C1.Win.C1Chart.Extended

Imports GarroTix.WinForms
Imports GarroTix.Orion.Controls
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility
Imports GarroTix.Utility.Definitions
Imports GarroTix.Utility.Charts
Imports GarroTix.Utility.Types

Imports GarroTix.MiniGraph
Imports GarroTix.Common.Security

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
        Implements GarroTix.Utility.Documents.ISavableDocument

        ''' <summary>
        ''' Takes the font, border colour and background from a grid style named after the measure
        ''' caption plus "_MeasureStyle", or else from ThisStyle. The named style is used only when
        ''' the measure's Style is non-empty and the grid holds that name, so caption "Sales" looks
        ''' up "Sales_MeasureStyle". The Style element opened here is not closed.
        ''' </summary>
        Private Sub MeasureStyle(ByRef ThisReportWriter As System.Xml.XmlTextWriter, ByVal ThisStyle As C1.Win.C1FlexGrid.CellStyle, ByVal ThisQueryMeasure As QueryMeasure)
            ' An empty Style string skips the grid lookup and uses ThisStyle.
            If ThisQueryMeasure.Style <> "" Then
                Dim StyleExists As Boolean = (CubePlayerResultsTableSource.GridQueryControl.Styles(ThisQueryMeasure.MeasureCaption & "_MeasureStyle") IsNot Nothing)

                If StyleExists Then
                    ThisReportWriter.WriteStartElement("Style")
                    ThisReportWriter.WriteElementString("FontFamily", CubePlayerResultsTableSource.GridQueryControl.Styles(ThisQueryMeasure.MeasureCaption & "_MeasureStyle").Font.FontFamily.Name)
                    ThisReportWriter.WriteElementString("FontSize", Me.GetFontSize(CubePlayerResultsTableSource.GridQueryControl.Styles(ThisQueryMeasure.MeasureCaption & "_MeasureStyle").Font))
                    ' BorderColor wraps a single Default child, so one colour covers every side.
                    ThisReportWriter.WriteStartElement("BorderColor")
                    ThisReportWriter.WriteElementString("Default", Me.GetHTMLColor(CubePlayerResultsTableSource.GridQueryControl.Styles(ThisQueryMeasure.MeasureCaption & "_MeasureStyle").Border.Color))
                    ThisReportWriter.WriteEndElement()
                    ThisReportWriter.WriteElementString("BackgroundColor", Me.GetHTMLColor(CubePlayerResultsTableSource.GridQueryControl.Styles(ThisQueryMeasure.MeasureCaption & "_MeasureStyle").BackColor))
                Else
                    ThisReportWriter.WriteStartElement("Style")
                    ThisReportWriter.WriteElementString("FontFamily", ThisStyle.Font.FontFamily.Name)
                    ThisReportWriter.WriteElementString("FontSize", Me.GetFontSize(ThisStyle.Font))
                    ThisReportWriter.WriteStartElement("BorderColor")
                    ThisReportWriter.WriteElementString("Default", Me.GetHTMLColor(ThisStyle.Border.Color))
                    ThisReportWriter.WriteEndElement()
                    ThisReportWriter.WriteElementString("BackgroundColor", Me.GetHTMLColor(ThisStyle.BackColor))
                End If
            Else
                ThisReportWriter.WriteStartElement("Style")
                ThisReportWriter.WriteElementString("FontFamily", ThisStyle.Font.FontFamily.Name)
                ThisReportWriter.WriteElementString("FontSize", Me.GetFontSize(ThisStyle.Font))
                ThisReportWriter.WriteStartElement("BorderColor")
                ThisReportWriter.WriteElementString("Default", Me.GetHTMLColor(ThisStyle.Border.Color))
                ThisReportWriter.WriteEndElement()
                ThisReportWriter.WriteElementString("BackgroundColor", Me.GetHTMLColor(ThisStyle.BackColor))

            End If
            ' The text colour always comes from ThisStyle, even when the named measure style
            ' supplied the rest. An empty colour writes no Color element.
            If Not IsEmptyColor(ThisStyle.ForeColor) Then ThisReportWriter.WriteElementString("Color", Me.GetHTMLColor(ThisStyle.ForeColor))

        End Sub

        ''' <summary>
        ''' Maps the grid border style to a report style name, and any style not tested below stays
        ''' "Solid". The direction then picks the sides: Both writes one Default entry, Horizontal
        ''' writes Top and Bottom, and every other direction writes Left and Right.
        ''' </summary>
        Private Sub BorderStyles(ByRef ThisReportWriter As System.Xml.XmlTextWriter, ByVal ThisStyle As C1.Win.C1FlexGrid.CellStyle)
            Dim BorderStyle As String = "Solid"

            ' These are separate checks, but a style matches at most one enum value, so at most
            ' one of them replaces the default.
            If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then BorderStyle = "Double"
            If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then BorderStyle = "Inset"
            If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then BorderStyle = "Dotted"
            If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then BorderStyle = "Groove"
            If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then BorderStyle = "None"

            If ThisStyle.Border.Direction = BorderDirEnum.Both Then
                ThisReportWriter.WriteElementString("Default", BorderStyle)
            ElseIf ThisStyle.Border.Direction = BorderDirEnum.Horizontal Then
                ThisReportWriter.WriteElementString("Top", BorderStyle)
                ThisReportWriter.WriteElementString("Bottom", BorderStyle)
            Else
                ThisReportWriter.WriteElementString("Left", BorderStyle)
                ThisReportWriter.WriteElementString("Right", BorderStyle)
            End If
        End Sub

        ''' <summary>
        ''' "-1" marks an omitted argument and becomes "1pt". The resulting value goes to all four
        ''' sides, so PaddingStyles(w, "2pt") pads 2pt everywhere.
        ''' </summary>
        Private Sub PaddingStyles(ByRef ThisReportWriter As System.Xml.XmlTextWriter, Optional ByVal Pad As String = "-1")
            If Pad = "-1" Then Pad = "1pt"

            ThisReportWriter.WriteElementString("PaddingLeft", Pad)
            ThisReportWriter.WriteElementString("PaddingRight", Pad)
            ThisReportWriter.WriteElementString("PaddingBottom", Pad)
            ThisReportWriter.WriteElementString("PaddingTop", Pad)
            ' Called without a value, so every padded cell also gets VerticalAlign "Middle".
            Call VerticalAlignStyles(ThisReportWriter)
        End Sub

        Private Sub VerticalAlignStyles(ByRef ThisReportWriter As System.Xml.XmlTextWriter, Optional ByVal Pad As String = "Middle")
            ThisReportWriter.WriteElementString("VerticalAlign", Pad)
        End Sub

        ''' <summary>
        ''' Numeric measures get a Format element, which is "n" unless FormatStringToUse is
        ''' non-empty; a FormatStringToUse of "#,##0.00" is written unchanged. Non-numeric measures
        ''' get no Format and are right-aligned instead.
        ''' </summary>
        Private Sub MeasureFormat(ByRef ThisReportWriter As System.Xml.XmlTextWriter, ByVal QM As QueryMeasure)

            If QM.IsNumeric Then
                Dim FormatString As String = "n"

                If Not QM.FormatStringToUse = "" Then FormatString = QM.FormatStringToUse

                ThisReportWriter.WriteElementString("Format", FormatString)
            Else
                ThisReportWriter.WriteElementString("TextAlign", "Right")
            End If

        End Sub


    End Class
End Namespace
