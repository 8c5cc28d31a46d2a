' Rewrites an MDX query to add total and average rows or columns to a cube player grid. The listed
' table operations are applied in turn, and each step builds a fresh result from the latest MDX
' text and passes it to the matching Sum or Avg handler. The MDX each handler returns feeds the
' next step. Shared row and column set flags and names are cleared before and after the run.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.UserAuth
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Returns newMDX unchanged when the operations list is empty, because reading its first
        ''' entry throws and the outer handler catches it; any later exception returns the MDX built
        ''' so far.
        ''' </summary>
        Public Function AdditionalRowsAndColumnsCalculation(ByVal sender As Object, ByVal e As System.EventArgs, ByVal qtr As QueryTableResult, ByVal newMDX As String) As String Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.AdditionalRowsAndColumnsCalculation

            Dim retVal As String = newMDX
            Try
                ' Cleared at the start because the handlers read these fields while building row
                ' and column sets during this run.
                CProwSetCreated = False
                CPcolumnSetCreated = False
                CProwSetCreatedName = ""
                CPcolumnSetCreatedName = ""

                Dim SumBottomExists As Boolean = False
                Dim SumRightExists As Boolean = False
                Dim AverageBottomExists As Boolean = False
                Dim AverageRightExists As Boolean = False

                Dim AverageExist As Boolean = False

                ' The sort is told only whether the first operation is a Sum one; entries are
                ' matched by prefix, so "SumBottom2" still counts as SumBottom.
                If qtr.TableOperationsList(0).StartsWith("Sum") Then
                    TableOperationsList_Sort(True, qtr)
                Else
                    TableOperationsList_Sort(False, qtr)
                End If


                For i As Integer = 0 To qtr.TableOperationsList.Count - 1
                    If qtr.TableOperationsList(i).StartsWith("SumBottom") Then
                        SumBottomExists = True
                    ElseIf qtr.TableOperationsList(i).StartsWith("SumRight") Then
                        SumRightExists = True
                    ElseIf qtr.TableOperationsList(i).StartsWith("AvgBottom") Then
                        AverageBottomExists = True
                    ElseIf qtr.TableOperationsList(i).StartsWith("AvgRight") Then
                        AverageRightExists = True
                    End If
                Next

                Dim SumBottomCreated As Boolean = False
                Dim SumRightCreated As Boolean = False
                Dim AverageBottomCreated As Boolean = False
                Dim AverageRightCreated As Boolean = False
                Dim CountedAfterCreated As Boolean = False

                Dim qtrSum As QueryTableResult

                For i As Integer = 0 To qtr.TableOperationsList.Count - 1
                    ' Stored in a shared field so the handlers can see which operation index is
                    ' being processed.
                    IndexKK = i

                    ' Each step parses the MDX returned by the previous step, so the operations
                    ' stack on one another.
                    qtrSum = New QueryTableResult(CType(qtr.SelectedCube, Cube), retVal, qtr.CPRowQueryHierarchies, qtr.CPColumnQueryHierarchies, False)
                    qtrSum.TableOperationsList = qtr.TableOperationsList
                    qtrSum.DisplayMode = qtr.DisplayMode


                    Try
                        For Each qm As QueryMeasure In qtr.QueryMeasures
                            ' Measures whose caption carries the sum or average marker are
                            ' skipped, so each step starts from the base measures only; if
                            ' enumeration throws, the measures already copied are kept.
                            If (Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING)) Then
                                qtrSum.QueryMeasures.Add(qm)
                            End If
                        Next

                    Catch ex As Exception

                    End Try

                    qtr = qtrSum
                    ' Each kind runs at most once: for a sorted list of SumBottom, SumBottom,
                    ' AvgRight, the first SumBottom rewrites the MDX, the second is skipped, and
                    ' AvgRight receives the SumBottom result.
                    If qtr.TableOperationsList(i).StartsWith("SumBottom") AndAlso Not SumBottomCreated Then
                        SumBottomCreated = True
                        retVal = OnSumBottom_Only(sender, e, qtr, retVal)
                    ElseIf qtr.TableOperationsList(i).StartsWith("SumRight") AndAlso Not SumRightCreated Then
                        SumRightCreated = True
                        retVal = OnSumRight_Only(sender, e, qtr, retVal)
                    ElseIf qtr.TableOperationsList(i).StartsWith("AvgBottom") AndAlso Not AverageBottomCreated Then
                        AverageBottomCreated = True
                        retVal = OnAverageBottom_Only(sender, e, qtr, retVal)
                    ElseIf qtr.TableOperationsList(i).StartsWith("AvgRight") AndAlso Not AverageRightCreated Then
                        AverageRightCreated = True
                        retVal = OnAverageRight_Only(sender, e, qtr, retVal)
                    End If
                Next

            Catch ex As Exception

            End Try

            ' Reset even after an exception, so no set state carries into the next call.
            CProwSetCreated = False
            CPcolumnSetCreated = False
            CProwSetCreatedName = ""
            CPcolumnSetCreatedName = ""

            Return retVal
        End Function

    End Class

End Namespace
