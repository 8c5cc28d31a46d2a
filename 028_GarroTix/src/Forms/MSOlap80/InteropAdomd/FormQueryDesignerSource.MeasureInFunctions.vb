' Picks the measure that a query designer's first parsed object refers to. For a measure group it
' falls back from the group's own measures to the cube's default measure, and then to the cube's
' first measure. Errors are shown in a message box rather than thrown.
Option Explicit On
Option Strict On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

    Private Function CheckForMeasureInFunctions(ByVal o As QueryDesigner) As Measure

        Dim mea As Measure = Nothing
        Dim p As String
        Try
            If o.DataParserObjects.Count > 0 Then

                Dim cpg As CPMeasureGroup
                ' The type test is exact, so a subclass of Measure or CPMeasureGroup matches
                ' neither branch and the function returns Nothing.
                If CType(o.DataParserObjects(0).ServerObject, Object).GetType Is GetType(Measure) Then
                    mea = CType(o.DataParserObjects(0).ServerObject, Measure)
                    Return mea
                ElseIf CType(o.DataParserObjects(0).ServerObject, Object).GetType Is GetType(CPMeasureGroup) Then
                    cpg = CType(o.DataParserObjects(0).ServerObject, CPMeasureGroup)
                    p = ""
                    ' When the group has no Measures collection, no fallback is tried and mea
                    ' stays Nothing.
                    If cpg.Measures IsNot Nothing Then
                        If cpg.Measures.Count > 0 Then
                            mea = cpg.Measures(0)
                        ElseIf o.Cube.DefaultMeasure IsNot Nothing Then
                            mea = o.Cube.DefaultMeasure
                        Else : mea = o.Cube.Measures(0)
                        End If
                    End If
                End If

            End If
        Catch error_ As Exception
            ' After an error the function still returns mea, which is Nothing at this point.
            MessageBox.Show("Check measure for axis function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return mea
    End Function

End Class
End Namespace
