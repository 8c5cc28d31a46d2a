' Answers, for whichever document is active in the DockingManager, whether each edit, search,
' print, export and new-document command applies. It also fetches the active query designer or the
' editor's source MDX. Every method first gives up when there is no active document or its form's
' Tag is Nothing. It then dispatches on the exact runtime type of that form, either returning a
' fixed answer or asking the document for its own state, such as IsTableDisplayEnabled or
' IsPrintPreviewEnabled. The methods only read the docking state, except IsEditorFoldingEnabled,
' which also sets the Pressed state of RTBEditorEnableFolding.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Core.Repository.Remotable
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Orion
Imports GarroTix.UI.Orion
Imports C1.Win.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.MiniGraph
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1Ribbon
Imports System.Runtime.Remoting
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.DockingManager
Imports GarroTix.Forms.ExportToExcel

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements ILocalization
        Implements GarroTix.Orion.Applications.IApplication
        Implements GarroTix.Orion.Core.IParticle

#Region " Functions "
        ''' <summary>
        ''' Reports whether Redo applies to the active document, using the same guard-and-dispatch
        ''' shape as the other edit checks. Only a FormMDXQuerySource document is asked, through its
        ''' own IsRedoEnabled; every other case returns False.
        ''' </summary>
        Private Function IsRedoEnabled() As Boolean
            'não faz sentido fazer um redo de um delete e de um new
            'Mas pode-se usar redo para trabalhar com a função criada da eliminação de linhas num grafico
            'Se tiver activo um grafico com pontos escondidos, o button do redo fica activo
            Dim track As Boolean = True

            ' With no active document there is no command target, so Redo is off. This guard also
            ' comes before any access to DockHandler.
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            ' A form without a Tag is treated as having nothing to redo; every check in this file
            ' applies this same rule before looking at the form type.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            ' Select Case True runs the first Case whose comparison is True. GetType Is compares
            ' exact types, so a subclass of a listed form matches none of them and falls to Case
            ' Else.
            Select Case track
                ' The six types listed before FormMDXQuerySource have empty branches: a match ends
                ' the Select without returning, so control reaches the final Return False. For
                ' example, an active FormQueryResultsSource with a Tag gives False here.
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    ' Casts the active document itself, not DockHandler.Form, to
                    ' FormMDXQuerySource and lets that document decide.
                    Return CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).IsRedoEnabled()
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Same dispatch as IsRedoEnabled: an MDX query source answers through its own
        ''' IsCutEnabled, while every other form, a missing document or a missing Tag gives False.
        ''' </summary>
        Private Function IsCutEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).IsCutEnabled()
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Copy follows the identical pattern, delegating only to the MDX query source's
        ''' IsCopyEnabled.
        ''' </summary>
        Private Function IsCopyEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).IsCopyEnabled()
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Paste follows the identical pattern, delegating only to the MDX query source's
        ''' IsPasteEnabled.
        ''' </summary>
        Private Function IsPasteEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).IsPasteEnabled()
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Find needs no per-document state. The result is True exactly when the active form is a
        ''' tagged FormMDXQuerySource, and False for the other listed types because their branches
        ''' are empty.
        ''' </summary>
        Private Function IsFindEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return True
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Besides reporting whether folding applies, this call copies the MDX form's EnableFolding
        ''' flag onto RTBEditorEnableFolding.Pressed, so the toggle shows the active editor's
        ''' setting each time the check runs. For any other document the toggle's Pressed state is
        ''' left as it was.
        ''' </summary>
        Private Function IsEditorFoldingEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then
                ' Unlike the Select-based checks, this reads EnableFolding from DockHandler.Form
                ' rather than casting the active document.
                Me.RTBEditorEnableFolding.Pressed = CType(Me.DockingManager.ActiveDocument.DockHandler.Form, FormMDXQuerySource).EnableFolding
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Replace is enabled under the same condition as Find: only a tagged FormMDXQuerySource
        ''' returns True.
        ''' </summary>
        Private Function IsReplaceEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                    Return True
                Case Else
            End Select

            Return False
        End Function
        ''' <summary>
        ''' Comments use the inverse set: each of the six listed query and analysis forms returns
        ''' True. Everything else, including FormMDXQuerySource, reaches Case Else and returns
        ''' False.
        ''' </summary>
        Private Function IsCommentsEnabled() As Boolean
            Dim track As Boolean = True

            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Select Case track
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                    Return True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                    Return True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                    Return True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                    Return True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                    Return True
                Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Export to Excel dispatches on the form type's FullName string and asks each known
        ''' document for its own readiness flag. Which flag is used differs per type: a dashboard
        ''' answers with IsPrintPreviewEnabled, for instance, while a results source answers with
        ''' IsTableDisplayEnabled.
        ''' </summary>
        Private Function IsExportToExcelEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            ' Comparing FullName strings is an exact-type match like GetType Is: a derived form
            ' class has a different FullName and falls to the final Else.
            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            If ns = GetType(FormQueryDashboardSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPrintPreviewEnabled
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
                Return False
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportSingleSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportMultiSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsPrintPreviewEnabled
            ElseIf ns = GetType(FormABCAnalysisDesigner).FullName Then
                ' The ABC analysis designer is the only case here that calls a method,
                ' IsABCTablePanelPresent, instead of reading a property.
                Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsABCTablePanelPresent()
            ElseIf ns = GetType(FormQueryKPIResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryKPIResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryTableSubtotals1).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryTableSubtotals1).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryDrillThrough).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDrillThrough).IsTableDisplayEnabled
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Print preview uses the export mapping with two differences: the ABC analysis designer
        ''' answers through IsPrintEnabled, and FormQueryDrillThrough is not listed, so it gets
        ''' False.
        ''' </summary>
        Private Function IsPrintPreviewEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            ' Dashboards and multi-source static reports are judged by their print preview flag,
            ' whereas designer, results, single-source static report, KPI and subtotal documents
            ' use table display.
            If ns = GetType(FormQueryDashboardSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPrintPreviewEnabled
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
                Return False
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportSingleSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportMultiSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsPrintPreviewEnabled
            ElseIf ns = GetType(FormABCAnalysisDesigner).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsPrintEnabled
            ElseIf ns = GetType(FormQueryKPIResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryKPIResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryTableSubtotals1).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryTableSubtotals1).IsTableDisplayEnabled
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Page setup mirrors print preview, except that dashboards and multi-source static reports
        ''' are asked for IsPageSetupEnabled and a tagged print source is always enabled.
        ''' </summary>
        Private Function IsPageSetupEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If ns = GetType(FormQueryDashboardSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).IsPageSetupEnabled
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
                ' FormQueryPrintSource is the only type for which any of the three print and
                ' export checks returns True without consulting the document.
                Return True
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportSingleSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryStaticReportMultiSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).IsPageSetupEnabled
            ElseIf ns = GetType(FormABCAnalysisDesigner).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormABCAnalysisDesigner).IsPrintEnabled
            ElseIf ns = GetType(FormQueryKPIResultsSource).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryKPIResultsSource).IsTableDisplayEnabled
            ElseIf ns = GetType(FormQueryTableSubtotals1).FullName Then
                Return CType(Me.DockingManager.ActiveDocument, FormQueryTableSubtotals1).IsTableDisplayEnabled
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Returns the QueryDesigner of the active designer document, or Nothing. The form's type
        ''' must be exactly FormQueryDesignerSource and its Tag must be exactly a QueryDesigner; a
        ''' Tag holding a subclass of QueryDesigner, or any other object, yields Nothing.
        ''' </summary>
        Friend Function GetCurrentDesigner() As QueryDesigner
            If Me.DockingManager.ActiveDocument Is Nothing Then Return Nothing
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return Nothing
            ' A form of any other type returns Nothing here, before any conversion is attempted.
            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return Nothing
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType IsNot GetType(QueryDesigner) Then Return Nothing

            ' The type checks above inspect DockHandler.Form and its Tag, while this line converts
            ' the active document itself by implicit conversion.
            Dim pphDesigner As FormQueryDesignerSource = Me.DockingManager.ActiveDocument
            Dim designer As QueryDesigner = pphDesigner.QueryDesigner
            If designer Is Nothing Then Return Nothing

            Return designer
        End Function
        ''' <summary>
        ''' Returns the MDX behind the active document only when it is a FormQueryResultsSource that
        ''' is an editor item and has its table display enabled; every other case gives an empty
        ''' string. These are the same three conditions IsNewQueryEditorEnabled tests, so when that
        ''' check is True, this call reads SourceMdx.
        ''' </summary>
        Friend Function GetCurrentEditorMdx() As String
            Dim mdxsrc As String = String.Empty
            If Me.DockingManager.ActiveDocument Is Nothing Then Return mdxsrc
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return mdxsrc

            Try
                If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource) Then
                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsEditorItem) Then
                        If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled) Then
                            mdxsrc = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).QueryTableResult.SourceMdx
                        End If
                    End If
                End If
                ' The Return value is captured before Finally runs, so clearing mdxsrc below does
                ' not change what is returned. If SourceMdx holds a query text, that text is what
                ' the caller receives.
                Return mdxsrc
            Catch ex As Exception
            Finally
                ' Finally resets the local on every path. It affects the result only when an
                ' exception was caught, in which case control falls through to the last Return
                ' with an empty string.
                mdxsrc = String.Empty
            End Try
            ' Reached only after an exception inside the Try was caught by the empty Catch, so any
            ' failure while reading the results document comes back as an empty string.
            Return mdxsrc
        End Function

        ''' <summary>
        ''' Enabled under exactly the conditions in which GetCurrentEditorMdx reads SourceMdx: a
        ''' tagged FormQueryResultsSource that is an editor item and has its table display enabled.
        ''' A results document that is not an editor item returns False even if its table is shown.
        ''' </summary>
        Private Function IsNewQueryEditorEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource) Then
                If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsEditorItem) Then
                    If (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).IsTableDisplayEnabled) Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Function
        ''' <summary>
        ''' True only for a tagged FormQueryDesignerSource whose table display is enabled. This does
        ''' not check that the Tag is a QueryDesigner, so GetCurrentDesigner can still return
        ''' Nothing while this returns True.
        ''' </summary>
        Private Function IsNewQueryDesignerEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then
                If (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsTableDisplayEnabled) Then
                    Return True
                End If
            End If

            Return False
        End Function
        ''' <summary>
        ''' Only a dashboard source returns True. The designer, print and results branches are empty
        ''' and fall through to Return False, as does any unlisted type.
        ''' </summary>
        Private Function IsAddDocumentToDocumentGeneratorEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If ns = GetType(FormQueryDashboardSource).FullName Then
                Return True
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
            End If

            Return False
        End Function
        ''' <summary>
        ''' Two types return True: a dashboard source and a multi-source static report. The
        ''' single-source static report and the other listed types have empty branches, so they fall
        ''' through to False.
        ''' </summary>
        Private Function IsAddDocumentToStaticGeneratorEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If ns = GetType(FormQueryDashboardSource).FullName Then
                Return True
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
            ElseIf ns = GetType(FormQueryStaticReportSingleSource).FullName Then
            ElseIf ns = GetType(FormQueryStaticReportMultiSource).FullName Then
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Every path returns False: the guards return False directly, and the four listed types
        ''' have empty branches that fall through to the final Return False.
        ''' </summary>
        Private Function IsWindowNewCopyEnabled() As Boolean
            If Me.DockingManager.ActiveDocument Is Nothing Then Return False
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False

            Dim ns As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If ns = GetType(FormQueryDashboardSource).FullName Then
            ElseIf ns = GetType(FormQueryDesignerSource).FullName Then
            ElseIf ns = GetType(FormQueryPrintSource).FullName Then
            ElseIf ns = GetType(FormQueryResultsSource).FullName Then
            End If

            Return False
        End Function
#End Region
    End Class
End Namespace
