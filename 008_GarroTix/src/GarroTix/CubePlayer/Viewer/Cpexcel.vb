' Opens an existing workbook through late-bound Excel automation, writes a fixed text into one
' cell of its first worksheet, then saves and closes it and quits Excel. Any exception at any step
' is swallowed, so the caller gets no signal of failure.
Imports System.IO.Path
Imports GarroTix.ReportingServices
Imports GarroTix.CubePlayer.Constants
Imports GarroTix.Orion.Common.DesktopApplication
Imports GarroTix.Common.Definitions.Adomd.CubesPlayer
Imports GarroTix.Common.Definitions.Adomd

Namespace GarroTix.CubePlayer.Viewer
    Public Class CPExcel

        Public Shared Sub SaveImage(ByVal myFileLocation As String)

            Dim MyXL As Object

            'Excel.Application
            Dim MyWB As Object
            'Excel.Workbook

            Dim MyWS As Object
            'Excel.Worksheet

            Try

                ' CreateObject starts Excel by its ProgID; because the variables are typed Object,
                ' every later member call is resolved at run time.
                MyXL = CreateObject("Excel.Application")
                If Not MyXL Is Nothing Then


                    With MyXL.Workbooks

                        MyWB = .Open(myFileLocation)

                    End With

                    If Not MyWB Is Nothing Then

                        With MyWB

                            MyWS = .Worksheets(1)

                            With MyWS
                                ' Cells(3, 4) addresses row 3, column 4, which is cell D3.
                                .Cells(3, 4) = "its a sample page"
                            End With

                            .Save()

                            ' Close(True) tells Excel to save changes on close, after the explicit
                            ' Save above.
                            .Close(True)

                            MyWB = Nothing

                        End With

                    End If

                    With MyXL

                        .Quit()
                        MyXL = Nothing

                    End With

                End If

            Catch ex As Exception
            End Try

        End Sub

    End Class
End Namespace
