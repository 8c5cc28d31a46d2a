' Writes formatting fragments into the XML that carries grid styles over to the report. One method
' turns a grid cell style's border into named border elements. The other writes a number format or
' an alignment for a query measure. Neither method opens or closes a parent element: each writes
' child elements at the writer's current position, so the caller sets up the enclosing element and
' the order of calls.
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTixInteropRepository
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Preview
Imports System.IO
Imports C1.Win.C1Chart

Imports Microsoft.Reporting.WinForms
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements GarroTix.Utility.Documents.ISavableDocument

    ''' <summary>
    ''' Selects the borders style to be passed to the temporary Style-based XML file used to share Styles with the RDLC.
    ''' </summary>
    ''' <param name="ThisReportWriter">The XMLTextWriter.</param>
    ''' <param name="ThisStyle">The cube style.</param>
    ''' <remarks></remarks>
    Private Sub BorderStyles(ByRef ThisReportWriter As XmlTextWriter, ByVal ThisStyle As C1.Win.C1FlexGrid.CellStyle)

        'Adjust for border style
        Dim Border As String
        ' Solid is the fallback for any border style the chain below does not test; Flat also maps
        ' to Solid.
        Border = "Solid"

        '        https://www.w3schools.com/cssref/css_pr_border-style.asp
        If ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Flat Then
            Border = "Solid"
        ElseIf ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Double Then
            Border = "Double"
        ElseIf ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Inset Then
            Border = "Inset"
        ElseIf ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Dotted Then
            Border = "Dotted"
        ElseIf ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.Groove Then
            Border = "Groove"
        ElseIf ThisStyle.Border.Style = C1.Win.C1FlexGrid.BorderStyleEnum.None Then
            Border = "None"
        End If

        ' Direction picks the element names. Both writes one Default element, Horizontal writes
        ' Top and Bottom, and every other direction value goes to the Else branch and writes Left
        ' and Right.
        If ThisStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both Then
            ThisReportWriter.WriteElementString("Default", Border)
        ElseIf ThisStyle.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Horizontal Then
            ThisReportWriter.WriteElementString("Top", Border)
            ThisReportWriter.WriteElementString("Bottom", Border)
        Else
            ThisReportWriter.WriteElementString("Left", Border)
            ThisReportWriter.WriteElementString("Right", Border)
        End If

    End Sub

    ''' <summary>
    ''' Formats Measure Values
    ''' </summary>
    ''' <param name="ThisReportWriter">The XML Writer.</param>
    ''' <param name="QM">The current column.</param>
    ''' <remarks></remarks>
    Private Shared Sub MeasureFormat(ByRef ThisReportWriter As XmlTextWriter, ByVal QM As QueryMeasure)
        Dim thisStyle As String

        If QM.IsNumeric Then

            'Measures
            thisStyle = "n"
            ' An empty format string keeps the default "n". For example, "#,##0.00" is written as
            ' is, while "" produces a Format element holding n.
            If Not QM.FormatStringToUse = "" Then
                thisStyle = QM.FormatStringToUse
            End If
            ThisReportWriter.WriteElementString("Format", thisStyle)
        Else

            ' Non-numeric measures get no Format element, only right alignment.
            ThisReportWriter.WriteElementString("TextAlign", "Right")
        End If


    End Sub


End Class
End Namespace
