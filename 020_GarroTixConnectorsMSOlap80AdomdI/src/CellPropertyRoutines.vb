''' <summary>
''' Shared helpers for ADOMD client cells that pick which cell property to show, read property
''' values, and turn a cell's value into display text. The two GetCellPropertyToDisplay overloads
''' choose a name in a fixed order: FORMATTED_VALUE, then VALUE, then whichever property comes
''' first. The value readers take that name. GetCellValue and GetCellValue_Full prefer the server's
''' formatted value and otherwise format the raw value by its runtime type. The class holds no
''' state, so the members can be called in any order.
''' </summary>
Public Class CellPropertyRoutines

    Public Shared Function DoesCellContainProperty(ByVal CellToCheck As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal PropertyName As String) As Boolean
        Try
            Dim Temp As Object
            ' The name lookup itself is the test and its value is discarded. Any exception from
            ' the indexer, such as a name not in the collection, is taken to mean the property is
            ' absent.
            Temp = CellToCheck.CellProperties(PropertyName)
            Return True
        Catch ex As Exception
            ' Inside a Catch, Visual Basic also fills the legacy Err object, so it is cleared here
            ' to keep code that checks Err.Number from seeing this expected failure.
            Err.Clear()
            Return False
        End Try
    End Function

    '*** 15/05/2007 : Granular Security ****
    '- Provide the Cell of interest and return the Property to use.
    '- Necessary since Granular Security can Impact Cell Properties returned
    Public Shared Function GetCellPropertyToDisplay(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell) As String
        Dim MyCellProperty As Microsoft.AnalysisServices.AdomdClient.CellProperty
        Dim i As Microsoft.AnalysisServices.AdomdClient.CellPropertyCollection.Enumerator

        ' A missing cell or an empty property list still yields FORMATTED_VALUE even though no
        ' such property exists. Callers that index by the returned name must be ready for the
        ' lookup to fail.
        If MyCell Is Nothing Then
            Return "FORMATTED_VALUE"
        End If

        If MyCell.CellProperties.Count = 0 Then
            Return "FORMATTED_VALUE"
        End If

        If MyCell.CellProperties.Count > 0 Then
            ' Two separate passes make FORMATTED_VALUE win over VALUE whatever order the server
            ' lists them in. For example, properties listed as VALUE then FORMATTED_VALUE still
            ' return FORMATTED_VALUE.
            i = MyCell.CellProperties.GetEnumerator
            While (i.MoveNext)
                MyCellProperty = i.Current
                ' String.Equals is an exact, case-sensitive match, so a property named in another
                ' case is not recognised.
                If MyCellProperty.Name.Equals("FORMATTED_VALUE") Then
                    Return "FORMATTED_VALUE"
                End If
            End While

            ' A fresh enumerator is needed because the first pass left the previous one at the end
            ' of the collection.
            i = MyCell.CellProperties.GetEnumerator
            While (i.MoveNext)
                MyCellProperty = i.Current
                If MyCellProperty.Name.Equals("VALUE") Then
                    Return "VALUE"
                End If
            End While

            ' If neither preferred name is present, the first listed property wins. For example, a
            ' cell carrying only CELL_ORDINAL and FORMAT_STRING returns CELL_ORDINAL.
            Return MyCell.CellProperties(0).Name
        Else
            Return "FORMATTED_VALUE"
        End If


    End Function

    '*** 31/05/2007 : Granular Security ****
    '- Provide the Cellset of interest and return the Property to use
    Public Shared Function GetCellPropertyToDisplay(ByVal CellsetToDisplay As Microsoft.AnalysisServices.AdomdClient.CellSet) As String
        Dim RetVal As String
        Dim CellToCheck As Microsoft.AnalysisServices.AdomdClient.Cell

        Try
            ' Only the first cell is inspected, and its choice is applied to the whole cellset.
            If CellsetToDisplay.Cells.Count > 0 Then

                ' Ordinal 0 goes through the CellSet's default indexer.
                CellToCheck = CellsetToDisplay(0)

                If CellToCheck.CellProperties.Count = 0 Then
                    RetVal = "FORMATTED_VALUE"
                    Return RetVal
                End If

                ' Unlike the Cell overload, this overload probes each name directly instead of
                ' enumerating, but it keeps the same precedence.
                If DoesCellContainProperty(CellToCheck, "FORMATTED_VALUE") Then
                    RetVal = "FORMATTED_VALUE"
                    Return RetVal
                End If

                If DoesCellContainProperty(CellToCheck, "VALUE") Then
                    RetVal = "VALUE"
                    Return RetVal
                End If

                RetVal = CellToCheck.CellProperties(0).Name

            Else
                ' An empty cellset gives an empty string here, while the Cell overload gives
                ' FORMATTED_VALUE for a missing cell.
                RetVal = ""
            End If
        Catch ex As Exception
            ' Any failure, including a cellset that is Nothing, falls back to FORMATTED_VALUE.
            RetVal = "FORMATTED_VALUE"
        End Try

        Return RetVal
    End Function

    '*******************************************************************



    Public Shared Function GetCellValue(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal MyCellPropertyToDisplay As String) As String
        Try
            'Return the formatted value created by the OLAP server when there is one,
            ' otherwise format the original value according to its type.

            If MyCell Is Nothing Then
                Return String.Empty
            Else
                ' This inner Try lets a failing FormattedValue read fall through to the raw-value
                ' formatting instead of ending in an empty string.
                Try
                    If Not (MyCell.FormattedValue Is Nothing) Then
                        ' if the formatted value is not nothing, just return the value
                        Return MyCell.FormattedValue
                    End If
                Catch ex As Exception

                End Try

                'Return original value if formatted value is nothing (e.g. custom formatting functions)
                If Not (MyCell.Value Is Nothing) Then

                    ' Select Case True takes the first Case whose test is True. Each test compares
                    ' the exact runtime type with Is, so a type not listed goes to Case Else.
                    Select Case True
                        Case MyCell.Value.GetType Is GetType(Boolean)
                            Dim v As Boolean = CBool(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(String)
                            Return CStr(MyCell.Value)
                        Case MyCell.Value.GetType Is GetType(Double)
                            Dim v As Double = CDbl(MyCell.Value)
                            ' The "n" format uses the current culture's group separator and its
                            ' default number of decimals. For example, 1234.5 gives "1,234.50"
                            ' under an en-US culture.
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Decimal)
                            Dim v As Decimal = CDec(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Single)
                            Dim v As Single = CSng(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Short)
                            Dim v As Short = CShort(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Integer)
                            Dim v As Integer = CInt(MyCell.Value)
                            ' Integer types also pass through "n", so they get decimals too. For
                            ' example, 1234 gives "1,234.00" under an en-US culture.
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Int64)
                            Dim v As Int64 = CLng(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt16)
                            Dim v As UInt16 = CUShort(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt32)
                            Dim v As UInt32 = CUInt(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt64)
                            Dim v As UInt64 = CULng(MyCell.Value)
                            Return v.ToString("n")
                        ' Byte, SByte, Boolean, Date and Guid use plain ToString, with no grouping
                        ' or fixed decimals.
                        Case MyCell.Value.GetType Is GetType(Byte)
                            Dim v As Byte = CByte(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(SByte)
                            Dim v As SByte = CSByte(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(Date)
                            Dim v As Date = CDate(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(Guid)
                            Dim v As Guid = CType(MyCell.Value, Guid)
                            Return v.ToString
                        Case Else
                            ' e.g. scientific notation strings -> treat as a double
                            If IsNumeric(MyCell.Value) Then
                                Dim v As Double = CDbl(MyCell.Value)
                                Return v.ToString("n")
                            End If
                    End Select
                End If
            End If

        Catch ex As Exception

        End Try


        ' This return is reached for a Nothing value, a type that is not numeric, or any exception
        ' caught by the outer Try.
        Return String.Empty

    End Function

    ''' <summary>
    ''' Same rules as GetCellValue but with no exception handling, so a failing FormattedValue read
    ''' or conversion reaches the caller instead of becoming an empty string.
    ''' </summary>
    Public Shared Function GetCellValue_Full(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal MyCellPropertyToDisplay As String) As String

        If MyCell Is Nothing Then
            Return String.Empty
        Else
            ' Here the raw value is used only when FormattedValue is Nothing. A throwing
            ' FormattedValue read is not turned into a fallback.
            If Not (MyCell.FormattedValue Is Nothing) Then
                Return MyCell.FormattedValue
            Else
                If Not (MyCell.Value Is Nothing) Then

                    Select Case True
                        Case MyCell.Value.GetType Is GetType(Boolean)
                            Dim v As Boolean = CBool(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(String)
                            Return CStr(MyCell.Value)
                        Case MyCell.Value.GetType Is GetType(Double)
                            Dim v As Double = CDbl(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Decimal)
                            Dim v As Decimal = CDec(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Single)
                            Dim v As Single = CSng(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Short)
                            Dim v As Short = CShort(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Integer)
                            Dim v As Integer = CInt(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Int64)
                            Dim v As Int64 = CLng(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt16)
                            Dim v As UInt16 = CUShort(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt32)
                            Dim v As UInt32 = CUInt(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(UInt64)
                            Dim v As UInt64 = CULng(MyCell.Value)
                            Return v.ToString("n")
                        Case MyCell.Value.GetType Is GetType(Byte)
                            Dim v As Byte = CByte(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(SByte)
                            Dim v As SByte = CSByte(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(Date)
                            Dim v As Date = CDate(MyCell.Value)
                            Return v.ToString
                        Case MyCell.Value.GetType Is GetType(Guid)
                            Dim v As Guid = CType(MyCell.Value, Guid)
                            Return v.ToString
                        Case Else
                            ' e.g. scientific notation strings -> treat as a double
                            If IsNumeric(MyCell.Value) Then
                                Dim v As Double = CDbl(MyCell.Value)
                                Return v.ToString("n")
                            End If
                    End Select
                End If
            End If

        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Reads the named property's raw value and turns DBNull into Nothing, so callers can test a
    ''' single Is Nothing. CurrentCell must not be Nothing. A name absent from a non-empty
    ''' collection is not caught here, unlike in DoesCellContainProperty.
    ''' </summary>
    Public Shared Function GetCellOriginalValue(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal CellPropertyToDisplay As String) As Object
        ' A cell with no properties returns Nothing before any name lookup is attempted.
        If (CurrentCell.CellProperties.Count > 0) Then
            If Not (IsDBNull(CurrentCell.CellProperties(CellPropertyToDisplay).Value)) Then
                Return CurrentCell.CellProperties(CellPropertyToDisplay).Value
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same body and rules as the two-argument GetCellOriginalValue.
    ''' </summary>
    Public Shared Function GetCellOriginalValue_Full(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal CellPropertyToDisplay As String) As Object
        If (CurrentCell.CellProperties.Count > 0) Then
            If Not (IsDBNull(CurrentCell.CellProperties(CellPropertyToDisplay).Value)) Then
                Return CurrentCell.CellProperties(CellPropertyToDisplay).Value
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    'Get the original Value of the cell based on the Property "VALUE" not "FORMATTED_VALUE" - for the current set of properties requested ...
    '   - since Jul 31 2008
    Public Shared Function GetCellOriginalValue(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell) As Object
        ' Always reads VALUE, whatever name the display logic chose. DBNull is passed through
        ' unchanged rather than mapped to Nothing.
        Try
            Return CurrentCell.CellProperties("VALUE").Value
        Catch ex As Exception
            ' On any failure, the string "#ERR" is returned in place of a value, so callers
            ' receive an Object that may be this text rather than data.
            Return "#ERR"
        End Try
    End Function

    ''' <summary>
    ''' The body matches the two-argument GetCellOriginalValue. Whether the result is formatted
    ''' depends only on the property name the caller passes, such as FORMATTED_VALUE.
    ''' </summary>
    Public Shared Function GetCellFormattedOriginalValue(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal CellPropertyToDisplay As String) As Object

        'Get Formatted Values for 'Split Load' single measure retrieval
        If (CurrentCell.CellProperties.Count > 0) Then
            If Not (IsDBNull(CurrentCell.CellProperties(CellPropertyToDisplay).Value)) Then
                Return CurrentCell.CellProperties(CellPropertyToDisplay).Value
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same body and rules as the two-argument GetCellFormattedOriginalValue.
    ''' </summary>
    Public Shared Function GetCellFormattedOriginalValue_Full(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal CellPropertyToDisplay As String) As Object


        'Get Formatted Values for 'Split Load' single measure retrieval
        If (CurrentCell.CellProperties.Count > 0) Then
            If Not (IsDBNull(CurrentCell.CellProperties(CellPropertyToDisplay).Value)) Then
                Return CurrentCell.CellProperties(CellPropertyToDisplay).Value
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    'Get the formatted Value of the cell based on the Property "FORMATTED_VALUE" - for the current set of properties requested ...
    Public Shared Function GetCellFormattedOriginalValue(ByVal CurrentCell As Microsoft.AnalysisServices.AdomdClient.Cell) As Object
        ' Always reads FORMATTED_VALUE, with DBNull passed through and "#ERR" returned on failure,
        ' mirroring the one-argument GetCellOriginalValue.
        Try
            Return CurrentCell.CellProperties("FORMATTED_VALUE").Value
        Catch ex As Exception
            Return "#ERR"
        End Try
    End Function

    Public Shared Sub ExtractCellProperty(ByVal MyCell As Microsoft.AnalysisServices.AdomdClient.Cell)
        Dim MyCellProperty As Microsoft.AnalysisServices.AdomdClient.CellProperty
        Dim i As Microsoft.AnalysisServices.AdomdClient.CellPropertyCollection.Enumerator
        ' OrElse stops at the first true test, so the collection is never touched on a Nothing
        ' cell, and a Nothing or empty collection also exits at once.
        If MyCell Is Nothing OrElse MyCell.CellProperties Is Nothing OrElse MyCell.CellProperties.Count <= 0 Then Exit Sub
        i = MyCell.CellProperties.GetEnumerator
        While (i.MoveNext)
            MyCellProperty = i.Current
            ' Names are matched exactly and case-sensitively against the standard cell property
            ' names listed. Every branch, and any unlisted name, leaves the cell and all outside
            ' state unchanged.
            Select Case MyCellProperty.Name
                Case "VALUE"
                    'Do Nothing
                Case "FORMATTED_VALUE"
                    'Do Nothing
                Case "CELL_ORDINAL"
                    'Do Nothing
                Case "FORMAT_STRING"
                    'Do Nothing
                Case "SOLVE_ORDER"
                    'Do Nothing
                Case "CELL_EVALUATION_LIST"
                    'Do Nothing
                Case "NON_EMPTY_BEHAVIOR"
                    'Do Nothing
                Case "BACK_COLOR"
                    'Do Nothing
                Case "FORE_COLOR"
                    'Do Nothing
                Case "FONT_NAME"
                    'Do Nothing
                Case "FONT_SIZE"
                    'Do Nothing
                Case "FONT_FLAGS"
                    'Do Nothing
            End Select
        End While
    End Sub

End Class
