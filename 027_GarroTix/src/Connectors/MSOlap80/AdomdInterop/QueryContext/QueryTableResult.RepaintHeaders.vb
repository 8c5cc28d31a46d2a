' Refreshes the header text of a C1FlexGrid that shows a query result, switches the cube used to
' resolve levels, and times the preparation of the grid's data array. Both repaint routines work
' the same way. Each visits a block of header cells and builds a caption from the object stored in
' the cell's UserData: an ADOMD member, a parser member or level, a hierarchy or a dimension. It
' then shortens the caption with an ellipsis, writes it back and autosizes the affected columns.
' They share the fixed and data row and column counts, DisplayMode and mvarSelectedCube, so
' ChangeCube decides which cube later member prefixes are looked up in. Grid redraw is switched
' off for the pass and back on at the end, or on any error.
Option Strict Off
Option Explicit On

Imports GarroTixInteropAdomdSolution
Imports GarroTixInteropAdomdParser.GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region "PLAYERS UNICAMENTE"

    ' --------------------------------------------------------------------
    ' Repinta las cabeceras de las filas
    ' --------------------------------------------------------------------
    Friend Overloads Sub RepaintRowHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
        ' Any runtime error jumps to ExitSub, which only restores Redraw. Cells already rewritten
        ' keep their new text, and the remaining cells and the column autosizing are skipped.
        On Error GoTo ExitSub
        Dim col As Integer, fil As Integer
        Dim cad As String
        Dim nivel As Level

        ' Si no hay un eje de columnas no hay cabecera
        If mvarColumnAxis Is Nothing Then Exit Sub

        With MyGridControl
            ' Sin autopaint para que sea más rápido
            .Redraw = False

            ' Cabeceras de las filas
            For col = mvarFixedColumnCount To mvarFixedColumnCount + mvarColumnCount - 1
                ' This walks the fixed top rows above the data columns, from mvarFixedColumnCount
                ' to mvarFixedColumnCount + mvarColumnCount - 1.
                For fil = 0 To mvarFixedRowCount - 1
                    ' The caption is reset for each cell so the text of the previous cell can
                    ' never carry over.
                    cad = ""
                    ' Caption del miembro (es más rápido que leer la propiedad Userdata)
                    If Not .Item(fil, col) Is Nothing Then
                        ' The cell's current text is the fallback. It stays as it is when UserData
                        ' is Nothing, is of a type not listed below, or is a parser level without
                        ' a Level.
                        cad = .Item(fil, col)
                    End If
                    ' Leo las Userdata
                    If Not .GetUserData(fil, col) Is Nothing Then
                        ' Select Case True picks the first branch whose test is true. GetType Is
                        ' compares exact runtime types, so a subclass of any listed type matches
                        ' no branch.
                        Select Case True
                            Case .GetUserData(fil, col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                cad = DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                ' -------------------------------------------------
                                ' Muestra el miembro anteponiendo la jerarquía
                                ' -------------------------------------------------
                                If DisplayMode = DisplayModeEnum.DisplayMemberWithParents Then
                                    ' nivel is cleared for every member cell so a level found for
                                    ' an earlier cell is never reused.
                                    nivel = Nothing
                                    If DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName <> "" Then
                                        nivel = mvarSelectedCube.LevelFromUniqueName(DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName)
                                    End If
                                    If Not nivel Is Nothing Then
                                        ' The level's GetTokenSpace("· ") result is put in front
                                        ' of the caption. With an empty LevelName, or a level not
                                        ' found in mvarSelectedCube, the bare caption is kept.
                                        cad = nivel.GetTokenSpace("· ") + cad
                                    End If
                                End If

                            Case .GetUserData(fil, col).GetType Is GetType(QueryTableParserMember)
                                cad = DirectCast(.GetUserData(fil, col), QueryTableParserMember).Caption
                            Case .GetUserData(fil, col).GetType Is GetType(QueryTableParserLevel)
                                ' A parser level whose Level is Nothing leaves the existing cell
                                ' text in place.
                                If Not DirectCast(.GetUserData(fil, col), QueryTableParserLevel).Level Is Nothing Then
                                    cad = DirectCast(.GetUserData(fil, col), QueryTableParserLevel).LevelCaption
                                End If
                            Case .GetUserData(fil, col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                cad = DirectCast(.GetUserData(fil, col), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                                ' Square brackets are stripped from the unique name, for example
                                ' "[Time].[Year]" becomes "Time.Year".
                                cad = Replace(cad, "[", "")
                                cad = Replace(cad, "]", "")
                            Case .GetUserData(fil, col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                cad = DirectCast(.GetUserData(fil, col), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
                                cad = Replace(cad, "[", "")
                                cad = Replace(cad, "]", "")
                        End Select
                    End If

                    ' Sólo para el caso de cabecera
                    If cad <> "" Then
                        ' Ponemos los puntos suspensivos si se ha activado el switch en la interface
                        If cad.Length > TableRowHeaderLength AndAlso TableRowHeaderLength > 0 Then
                            ' A limit of 0 or less turns truncation off. With a limit of 10,
                            ' "Customer Region" (15 characters) becomes "Customer R...", which is
                            ' 13 characters, so a shortened caption is always three characters
                            ' longer than the limit.
                            cad = cad.Substring(0, System.Math.Min(TableRowHeaderLength, cad.Length)) + "..."
                        End If
                        ' Only non-empty captions are written, so this pass never blanks a cell.
                        .Item(fil, col) = cad
                    End If
                Next
            Next

            ' Ajusto el ancho
            For col = mvarFixedColumnCount To mvarFixedColumnCount + mvarColumnCount - 1
                ' Autosizing runs once after all text is set, and only on the data columns whose
                ' headers were just rewritten.
                .AutoSizeCol(col)
            Next

            ' Reactivo el repintado de la rejilla
            .Redraw = True
        End With

        ' The normal path leaves here so it does not fall into the error handler below.
        Exit Sub
ExitSub:
        ' Reactivo el repintado de la rejilla
        MyGridControl.Redraw = True

    End Sub
    ''' <summary>
    ''' The interface entry point forwards to the Friend overload with the same arguments.
    ''' </summary>
    Private Sub ITableResult_RepaintRowHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintRowHeaders
        Me.RepaintRowHeaders(MyGridControl, ControlString)
    End Sub

    ' --------------------------------------------------------------------
    ' Repinta las cabeceras de las columnas
    ' --------------------------------------------------------------------
    Friend Overloads Sub RepaintColumnHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
        ' Errors are handled as in RepaintRowHeaders: Redraw is restored, and the cells not yet
        ' reached and the autosizing are left undone.
        On Error GoTo ExitSub
        Dim col As Integer, fil As Integer
        Dim cad As String
        Dim nivel As Level

        ' Si no hay un eje de filas no hay cabecera
        If mvarRowAxis Is Nothing Then Exit Sub

        With MyGridControl
            ' Sin autopaint para que sea más rápido
            .Redraw = False

            ' Cabeceras de las columnas
            For col = 0 To mvarFixedColumnCount - 1
                ' This walks the fixed left columns down every row, the fixed top rows included,
                ' from 0 to mvarFixedRowCount + mvarRowCount - 1. Those top-left corner cells are
                ' therefore rewritten here as well.
                For fil = 0 To mvarFixedRowCount + mvarRowCount - 1
                    cad = ""
                    ' Caption del miembro (es más rápido que leer la propiedad Userdata)
                    If Not .Item(fil, col) Is Nothing Then
                        cad = .Item(fil, col)
                    End If
                    ' Leo las Userdata
                    If Not .GetUserData(fil, col) Is Nothing Then
                        Select Case True
                            Case .GetUserData(fil, col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                cad = DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).Caption
                                ' -------------------------------------------------
                                ' Muestra el miembro anteponiendo la jerarquía
                                ' -------------------------------------------------
                                If DisplayMode = DisplayModeEnum.DisplayMemberWithParents Then
                                    nivel = Nothing
                                    If DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName <> "" Then
                                        nivel = mvarSelectedCube.LevelFromUniqueName(DirectCast(.GetUserData(fil, col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName)
                                    End If
                                    If Not nivel Is Nothing Then
                                        cad = nivel.GetTokenSpace("· ") + cad
                                    End If
                                End If

                            Case .GetUserData(fil, col).GetType Is GetType(QueryTableParserMember)
                                cad = DirectCast(.GetUserData(fil, col), QueryTableParserMember).Caption
                            Case .GetUserData(fil, col).GetType Is GetType(QueryTableParserLevel)
                                If Not DirectCast(.GetUserData(fil, col), QueryTableParserLevel).Level Is Nothing Then
                                    cad = DirectCast(.GetUserData(fil, col), QueryTableParserLevel).LevelCaption
                                End If
                            Case .GetUserData(fil, col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                                cad = DirectCast(.GetUserData(fil, col), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                                cad = Replace(cad, "[", "")
                                cad = Replace(cad, "]", "")
                            Case .GetUserData(fil, col).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                                cad = DirectCast(.GetUserData(fil, col), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
                                cad = Replace(cad, "[", "")
                                cad = Replace(cad, "]", "")
                        End Select
                    End If

                    ' Sólo para el caso de cabecera
                    If cad <> "" Then
                        ' Ponemos los puntos suspensivos si se ha activado el switch en la interface
                        If cad.Length > TableColumnHeaderLength AndAlso TableColumnHeaderLength > 0 Then
                            ' TableColumnHeaderLength follows the same rule: at 0 or below no
                            ' truncation, and otherwise the text is cut to that length plus "...".
                            cad = cad.Substring(0, System.Math.Min(TableColumnHeaderLength, cad.Length)) + "..."
                        End If
                        .Item(fil, col) = cad
                    End If
                Next
            Next

            ' Ajusto el ancho
            For col = 0 To mvarFixedColumnCount - 1
                ' Only the fixed left columns are autosized here.
                .AutoSizeCol(col)
            Next

            ' Reactivo el repintado de la rejilla
            .Redraw = True
        End With

        Exit Sub
ExitSub:
        ' Reactivo el repintado de la rejilla
        MyGridControl.Redraw = True

    End Sub

    ''' <summary>
    ''' The interface entry point forwards to the Friend overload with the same arguments.
    ''' </summary>
    Private Sub ITableResult_RepaintColumnHeaders(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintColumnHeaders
        Me.RepaintColumnHeaders(MyGridControl, ControlString)
    End Sub

    ' --------------------------------------------------------------------
    ' Repinta los exceptions de las celdas
    ' --------------------------------------------------------------------
    Friend Sub RepaintExceptionsGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        ' Any exception raised while reading IsExceptionDefined is caught and ignored, and the
        ' grid is left untouched.
        Try
            ' Aquí vienen las reglas de exceptions
            If IsExceptionDefined = False Then Exit Sub
        Catch ex As Exception
        End Try
    End Sub

    ' --------------------------------------------------------------------------------------------
    ' Cambia el cubo actual
    ' --------------------------------------------------------------------------------------------
    Friend Sub ChangeCube(ByRef MyCube As Cube)
        ' A Nothing argument is ignored and the current cube is kept. The repaint routines resolve
        ' member level names through mvarSelectedCube.
        If MyCube Is Nothing Then Exit Sub
        mvarSelectedCube = MyCube
    End Sub

    ' --------------------------------------------------------------------------------------------
    ' Prepara el array de datos
    ' --------------------------------------------------------------------------------------------
    Friend Sub PrepareGridDataArray(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        ' The field first holds the start time in ticks and then, below, the elapsed time. A tick
        ' is 100 ns, so dividing by 10,000,000 gives seconds; for example, 25,000,000 ticks gives
        ' 2.5.
        mvarQueryPrepareDataTime = Now.Ticks

        ' Only the Full display mode fills the data array. In any other mode nothing is prepared,
        ' and the measured time is close to zero.
        If mvarDisplayMode = DisplayModeEnum.Full Then PrepareGridDataArrayFull(MyGridControl)

        mvarQueryPrepareDataTime = (Now.Ticks - mvarQueryPrepareDataTime) / 10000000
    End Sub

#End Region

End Class
End Namespace
