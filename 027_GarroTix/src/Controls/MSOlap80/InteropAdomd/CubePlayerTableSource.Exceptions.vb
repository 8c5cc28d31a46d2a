' Turns each measure's exception settings into a pair of grid styles, re-runs the stored MDX on
' refresh, builds the table's popup menu items and icons, and parses the query's WITH clause into
' calculated-member definitions. MiniGraphExceptions works from a clone of the measure collection.
' It clears the live collection, rebuilds it from the clone, and uses the clone to restore it if
' anything fails partway. RemoveWithMeasureFromWithMdx and GetWithMembers normalize and split
' QueryTableResult.WithClause the same way, then filter the resulting definitions differently.
' PreparePopupMenuImages sets icons on items that PreparePopupMenu creates; if those items do not
' exist yet, its Try block swallows the failure.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Protected - Private - Internal Variables"

#End Region


#Region "Protected - Private - Internal Methods"


    ''' <summary>
    ''' Rebuilds exception highlighting for every measure flagged with IsExceptionDefined. It
    ''' removes the old named styles, registers new max/min styles through mvarIQueryTableStyle, and
    ''' clears each flag. It then calls ResetExceptions once all measures are back in the
    ''' collection.
    ''' </summary>
    Private Sub MiniGraphExceptions()
        Dim myQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures = Nothing
        ' The clone is taken before anything changes. It serves as the iteration source once the
        ' live collection is emptied below, and as the backup the Catch block restores from.
        myQueryMeasures = If(QueryTableResult.QueryMeasures IsNot Nothing, QueryTableResult.QueryMeasures.Clone(), Nothing)
        Try
            If QueryTableResult.QueryMeasures IsNot Nothing Then
                If QueryTableResult.QueryMeasures.Count > 0 Then
                    If myQueryMeasures IsNot Nothing Then
                        Dim i As Integer = 0
                        ' Styles are keyed by caption plus suffix: a measure captioned "Sales"
                        ' owns "Sales_MAXIMUM" and "Sales_MINIMUM". They are removed here so the
                        ' fresh styles registered later do not meet stale ones with the same
                        ' names.
                        For i = 0 To mvarQueryTableResult.QueryMeasures.Count - 1

                            If GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_" & "MAXIMUM") IsNot Nothing Then
                                GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_" & "MAXIMUM")
                            End If

                            If GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_" & "MINIMUM") IsNot Nothing Then
                                GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures.Item(i).MeasureCaption & "_" & "MINIMUM")
                            End If


                        Next i

                        ' Empties the live collection from the end; every measure is added back
                        ' from the clone in the loop below, in its original order.
                        For i = QueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                            QueryTableResult.QueryMeasures.RemoveAt(i)
                        Next

                        ' Previously registered exceptions are dropped before any new ones are
                        ' added, so each measure ends up with one registration.
                        If mvarIQueryTableStyle.QueryExceptions IsNot Nothing Then
                            mvarIQueryTableStyle.RemoveExceptions(True)
                        End If
                        Dim myQueryExceptions As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryExceptions = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryExceptions()
                        Dim q As QueryMeasure
                        Dim k As Integer
                        ' Each cloned measure is re-added, whether or not it defines an exception;
                        ' only flagged measures get styles and a QueryException record.
                        For Each q In myQueryMeasures
                            k = 0

                            If True Then
                                If q.IsExceptionDefined = True Then
                                    Dim myCaptionMaxStyle As String = ""
                                    Dim myCaptionMinStyle As String = ""
                                    Dim strMaxForeColor As String = ""
                                    Dim strMaxBackColor As String = ""
                                    Dim strMinForeColor As String = ""
                                    Dim strMinBackColor As String = ""

                                    Dim clrTemp As Color

                                    ' Color.ToString gives "Color [Red]" for a named color, which
                                    ' is reduced to "Red". For an ARGB color it gives "Color
                                    ' [A=255, R=217, G=245, B=201]", which is reduced to "255,
                                    ' 217, 245, 201" and split on commas into four parts. Parts 1
                                    ' to 3 are kept, so alpha is dropped and the result is " 217,
                                    ' 245,  201".
                                    clrTemp = q.MaximumForeColor
                                    strMaxForeColor = clrTemp.ToString()
                                    strMaxForeColor = Replace(strMaxForeColor, "Color ", "")
                                    strMaxForeColor = Replace(strMaxForeColor, "]", "")
                                    strMaxForeColor = Replace(strMaxForeColor, "[", "")
                                    If strMaxForeColor.StartsWith("A=") Then
                                        strMaxForeColor = Replace(strMaxForeColor, "A=", "")
                                        strMaxForeColor = Replace(strMaxForeColor, "R=", "")
                                        strMaxForeColor = Replace(strMaxForeColor, "G=", "")
                                        strMaxForeColor = Replace(strMaxForeColor, "B=", "")
                                        Dim strTempColor() As String = Split(strMaxForeColor, ","), strNewColor As String = ""
                                        ' If the split yields fewer than four parts, the color
                                        ' falls back to "255,255,255".
                                        If strTempColor.Length > 3 Then
                                            strMaxForeColor = strTempColor(1).ToString() + ", " + strTempColor(2) + ", " + strTempColor(3)
                                        Else
                                            strMaxForeColor = "255,255,255"
                                        End If
                                    End If

                                    ' Same conversion as above, applied to the maximum back color.
                                    clrTemp = q.MaximumBackColor
                                    strMaxBackColor = clrTemp.ToString()
                                    strMaxBackColor = Replace(strMaxBackColor, "Color ", "")
                                    strMaxBackColor = Replace(strMaxBackColor, "]", "")
                                    strMaxBackColor = Replace(strMaxBackColor, "[", "")
                                    If strMaxBackColor.StartsWith("A=") Then
                                        strMaxBackColor = Replace(strMaxBackColor, "A=", "")
                                        strMaxBackColor = Replace(strMaxBackColor, "R=", "")
                                        strMaxBackColor = Replace(strMaxBackColor, "G=", "")
                                        strMaxBackColor = Replace(strMaxBackColor, "B=", "")
                                        Dim strTempColor() As String = Split(strMaxBackColor, ","), strNewColor As String = ""
                                        If strTempColor.Length > 3 Then
                                            strMaxBackColor = strTempColor(1).ToString() + ", " + strTempColor(2) + ", " + strTempColor(3)
                                        Else
                                            strMaxBackColor = "255,255,255"
                                        End If
                                    End If

                                    ' Same conversion, applied to the minimum fore color.
                                    clrTemp = q.MinimumForeColor
                                    strMinForeColor = clrTemp.ToString()
                                    strMinForeColor = Replace(strMinForeColor, "Color ", "")
                                    strMinForeColor = Replace(strMinForeColor, "]", "")
                                    strMinForeColor = Replace(strMinForeColor, "[", "")
                                    If strMinForeColor.StartsWith("A=") Then
                                        strMinForeColor = Replace(strMinForeColor, "A=", "")
                                        strMinForeColor = Replace(strMinForeColor, "R=", "")
                                        strMinForeColor = Replace(strMinForeColor, "G=", "")
                                        strMinForeColor = Replace(strMinForeColor, "B=", "")
                                        Dim strTempColor() As String = Split(strMinForeColor, ","), strNewColor As String = ""
                                        If strTempColor.Length > 3 Then
                                            strMinForeColor = strTempColor(1).ToString() + ", " + strTempColor(2) + ", " + strTempColor(3)
                                        Else
                                            strMinForeColor = "255,255,255"
                                        End If
                                    End If

                                    ' Same conversion, applied to the minimum back color.
                                    clrTemp = q.MinimumBackColor
                                    strMinBackColor = clrTemp.ToString()
                                    strMinBackColor = Replace(strMinBackColor, "Color ", "")
                                    strMinBackColor = Replace(strMinBackColor, "]", "")
                                    strMinBackColor = Replace(strMinBackColor, "[", "")
                                    If strMinBackColor.StartsWith("A=") Then
                                        strMinBackColor = Replace(strMinBackColor, "A=", "")
                                        strMinBackColor = Replace(strMinBackColor, "R=", "")
                                        strMinBackColor = Replace(strMinBackColor, "G=", "")
                                        strMinBackColor = Replace(strMinBackColor, "B=", "")
                                        Dim strTempColor() As String = Split(strMinBackColor, ","), strNewColor As String = ""
                                        If strTempColor.Length > 3 Then
                                            strMinBackColor = strTempColor(1).ToString() + ", " + strTempColor(2) + ", " + strTempColor(3)
                                        Else
                                            strMinBackColor = "255,255,255"
                                        End If
                                    End If

                                    'MAXIMUM	Font:Tahoma, 11world;BackColor:217,245,201;ForeColor:0,0,0;TextAlign:RightCenter;
                                    'MINIMUM	Font:Tahoma, 11world;BackColor:217,28,201;ForeColor:255,245,255;TextAlign:RightCenter;

                                    myCaptionMaxStyle = "Font:Tahoma, 11world;BackColor:" + strMaxBackColor + ";ForeColor:" + strMaxForeColor + ";TextAlign:RightCenter;"
                                    ' Both style strings share the font and right-center alignment
                                    ' and differ only in their two color entries, following the
                                    ' sample definitions in the comments above.
                                    myCaptionMinStyle = "Font:Tahoma, 11world;BackColor:" + strMinBackColor + ";ForeColor:" + strMinForeColor + ";TextAlign:RightCenter;"
                                    q.ResetExceptionsMeasure(q.MaximumValue, q.MinimumValue, True, True, "", "")
                                    ' k is reset to 0 for each measure and incremented just before
                                    ' the call, so k = 0 evaluates to False for every measure
                                    ' registered here.
                                    k += 1
                                    Me.mvarIQueryTableStyle.AddExceptionMember(q, myCaptionMaxStyle, myCaptionMinStyle, k = 0, True, "")

                                    ' The record copies both style strings, both bounds and the
                                    ' empty-cell setting; the caption is stored as ItemName and
                                    ' MeasureName as ItemUniqueName.
                                    Dim myQueryException As QueryException = New QueryException()

                                    myQueryException.MinStyle = myCaptionMinStyle
                                    myQueryException.MaxStyle = myCaptionMaxStyle

                                    myQueryException.MaxValue = q.MaximumValue
                                    myQueryException.MinValue = q.MinimumValue
                                    myQueryException.ExcludeEmptyCells = q.ExcludeEmptyCells
                                    myQueryException.ItemName = q.MeasureCaption
                                    myQueryException.ItemUniqueName = q.MeasureName


                                    myQueryExceptions.Add(myQueryException)

                                End If

                                ' The flag is cleared on the instance that is re-added, so after
                                ' this pass the collection holds measures with IsExceptionDefined
                                ' False.
                                If q.IsExceptionDefined Then
                                    q.IsExceptionDefined = False
                                End If
                                QueryTableResult.QueryMeasures.Add(q)
                            End If
                        Next

                        ' Runs only after every measure is back in QueryTableResult.QueryMeasures.
                        Me.ResetExceptions()
                    Else

                    End If
                End If
            End If

        Catch ex As Exception

            Dim myCaption As String = ""
            ' Restores only when the live collection holds fewer items than the snapshot, meaning
            ' the failure struck after clearing. Example: with three measures and a failure after
            ' one was re-added, 1 < 3, so the collection is emptied and all three are added back
            ' from the clone. A failure before clearing leaves the counts equal, and nothing is
            ' touched.
            If myQueryMeasures IsNot Nothing AndAlso QueryTableResult.QueryMeasures IsNot Nothing AndAlso QueryTableResult.QueryMeasures.Count < myQueryMeasures.Count Then
                For n As Integer = QueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                    QueryTableResult.QueryMeasures.RemoveAt(n)
                Next
                For Each qm As QueryMeasure In myQueryMeasures
                    QueryTableResult.QueryMeasures.Add(qm)
                Next
            End If

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Re-executes the stored SourceMdx. With no result or empty MDX it does nothing; otherwise
    ''' mvarQueryInternalBase is set to Nothing before ExecuteInternalQuery runs.
    ''' </summary>
    Friend Overrides Sub OnRefresh()
        Dim QueryText As String = ""
        If Me.QueryTableResult IsNot Nothing Then
            QueryText = Me.QueryTableResult.SourceMdx
        End If
        If QueryText <> "" Then
            If mvarQueryInternalBase IsNot Nothing Then
                mvarQueryInternalBase = Nothing
            End If
            ExecuteInternalQuery(QueryText, True)
        End If
    End Sub

    ''' <summary>
    ''' Base images are set first, then four items get icons at fixed positions in ImageList16. A
    ''' missing or empty list exits early; an index beyond the list raises an exception that the
    ''' Catch ignores, leaving the remaining items without icons.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenuImages()
        MyBase.PreparePopupMenuImages()


        Try


            If ImageList16 Is Nothing Then Exit Sub
            If ImageList16.Images.Count <= 0 Then Exit Sub
            MenuExceptions.Image = ImageList16.Images.Item(49)
            MenuPasteMember.Image = ImageList16.Images.Item(25)
            MenuReplaceDimension.Image = ImageList16.Images.Item(32)
            MenuPushDimensionToFilter.Image = ImageList16.Images.Item(11)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Every call creates new menu item instances after the base menu is prepared. Four of them
    ''' have their English captions replaced by localized resource strings, and the change-axis item
    ''' is hidden.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenu()
        MyBase.PreparePopupMenu()


        Try

            Me.menuTableChangeAxis = New System.Windows.Forms.ToolStripMenuItem("Change Axes")
            Me.MenuExceptions = New System.Windows.Forms.ToolStripMenuItem("Exceptions")
            Me.MenuPasteMember = New System.Windows.Forms.ToolStripMenuItem("Paste Member")
            Me.MenuOrder = New System.Windows.Forms.ToolStripMenuItem("Order")
            Me.MenuReplaceDimension = New System.Windows.Forms.ToolStripMenuItem("Replace Dimension and push to filter")
            Me.MenuReplaceDimensionOnly = New System.Windows.Forms.ToolStripMenuItem("Replace Dimension")
            Me.MenuPushDimensionToFilter = New System.Windows.Forms.ToolStripMenuItem("Push to Filter")
            Me.MenuMoveToAnotherAxis = New System.Windows.Forms.ToolStripMenuItem("Move To Another Axis")
            Me.MenuHandleNONEMPTY = New System.Windows.Forms.ToolStripMenuItem("NON EMPTY")
            Me.MenuCellProperties = New System.Windows.Forms.ToolStripMenuItem("CELL PROPERTIES")

            Me.menuTableChangeAxis.Visible = False

            Me.MenuReplaceDimension.Text = My.Resources.CubePlayerLocalization.Z0006_REPLACE_DIMENSION
            Me.MenuReplaceDimensionOnly.Text = My.Resources.CubePlayerLocalization.Z00014_REPLACE_DIMENZ0014_REPLACE_DIMENSIONSION_ONLY
            Me.MenuPushDimensionToFilter.Text = My.Resources.CubePlayerLocalization.Z0006_PUSH_TO_FILTER
            Me.MenuCellProperties.Text = My.Resources.CubePlayerLocalization.Z0058_CELL_PROPERTIES

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Empty override: property-change notifications have no effect on this source.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(MyProperty As PropertyEnum, ByRef MyData As Object)

    End Sub

#End Region


#Region "Private Variables"


    ''' <summary>
    ''' Returns the normalized WITH clause, dropping each definition that starts with MyTokenToCheck
    ''' and whose header names [Measures] plus any string in MyMdxTableCellMembers. An empty
    ''' WithClause returns an empty string, and a null or empty collection returns the clause only
    ''' normalized. An exception returns an empty string.
    ''' </summary>
    Private Function RemoveWithMeasureFromWithMdx(ByRef MyMdxTableCellMembers As GarroTix.Strings.StringCollection, Optional ByVal MyTokenToCheck As String = "MEMBER") As String
        Dim myMdx As String = String.Empty
        Dim myStringArray() As String, myReturnString As String = String.Empty, myMuniqueValue As String = String.Empty
        Dim myStr As String = String.Empty, myStr1 As String = String.Empty, myReplaceString As String = String.Empty
        Dim i As Integer = 0, j As Integer = 0, myRemoveEntry As Boolean = False
        Dim myStringSearchArray() As String, myItem As String = String.Empty

        If Me.QueryTableResult.WithClause = "" Then Return myMdx


        Try

            myMdx = Me.QueryTableResult.WithClause
            ' Normalization runs OptimizeMdxCommand, turns tabs into three spaces and trims, then
            ' runs OptimizeMdxCommand again; GetWithMembers uses the identical sequence.
            myMdx = CommonRoutines.OptimizeMdxCommand(myMdx)
            myMdx = Trim(Replace(myMdx, vbTab, "   "))
            myMdx = CommonRoutines.OptimizeMdxCommand(myMdx)


            If MyMdxTableCellMembers Is Nothing Then Return myMdx
            If MyMdxTableCellMembers.Count <= 0 Then

                Return myMdx
            End If

            myStringSearchArray = {"SET", "MEMBER", "CACHE", "CELL CALCULATION"}
            ' Splits the clause at SET, MEMBER, CACHE and CELL CALCULATION. "|" is stripped from
            ' each piece because it is reused below as the separator between kept pieces.
            myStringArray = CommonRoutines.SplitStringByTokens(myMdx, myStringSearchArray)
            If myStringArray IsNot Nothing Then
                If myStringArray.Length > 0 Then
                    myStr = ""
                    For i = myStringArray.GetLowerBound(0) To myStringArray.GetUpperBound(0)
                        myStringArray(i) = Replace(myStringArray(i), "|", "")
                        myStringArray(i) = CommonRoutines.OptimizeMdxCommand(myStringArray(i))
                        myRemoveEntry = False
                        If myStringArray(i).Length > 0 Then
                            ' InStr is 1-based and case-insensitive here, so a result of 1 means
                            ' the piece begins with the token.
                            If InStr(myStringArray(i), MyTokenToCheck, CompareMethod.Text) = 1 Then

                                myItem = String.Empty

                                If InStr(myStringArray(i), "'", CompareMethod.Text) > 0 Then
                                    ' The slice starts at the second character and is as long as
                                    ' the quote's 1-based position, so it ends one character past
                                    ' the first quote. Only the member's header is searched, never
                                    ' its expression; a piece that ends exactly at its first quote
                                    ' makes Substring throw, and the catch applies.
                                    myItem = myStringArray(i).Substring(1, InStr(myStringArray(i), "'", CompareMethod.Text))
                                    If myItem <> "" Then
                                        For j = 0 To MyMdxTableCellMembers.Count - 1
                                            ' Matching is plain substring matching: a list entry
                                            ' "[Sales]" removes a definition whose header contains
                                            ' "[Measures].[Sales]".
                                            If myItem.Contains("[Measures]") Then
                                                If myItem.Contains(MyMdxTableCellMembers(j)) Then
                                                    myRemoveEntry = True
                                                    Exit For
                                                End If
                                            End If
                                        Next j
                                    End If
                                End If

                            End If
                            ' Kept pieces get a leading space and a trailing "|"; the markers
                            ' become CRLF below, so each surviving definition lands on its own
                            ' line.
                            If myRemoveEntry = False Then
                                myStr += " " + myStringArray(i) + "|"
                            End If
                        End If
                    Next i
                End If
            End If
            myStr = Replace(myStr, "|", ControlChars.CrLf)

            Return CommonRoutines.OptimizeMdxCommand(myStr)
        Catch ex As Exception

        End Try


        ' Reached only through the Catch block.
        Return ""
    End Function



    ''' <summary>
    ''' Collects every complete MEMBER definition whose header does not mention [Measures], meaning
    ''' calculated members on other dimensions. The header slicing is the same as in
    ''' RemoveWithMeasureFromWithMdx. The result is never Nothing: an empty WithClause gives an
    ''' empty collection, and an exception returns whatever was gathered before it.
    ''' </summary>
    Private Function GetWithMembers() As GarroTix.Strings.StringCollection



        Dim myReturnString As String = String.Empty, myMuniqueValue As String = String.Empty
        Dim myStr As String = String.Empty, myStr1 As String = String.Empty, myReplaceString As String = String.Empty
        Dim i As Integer = 0, j As Integer = 0, myRemoveEntry As Boolean = False
        Dim myStringSearchArray() As String, myItem As String = String.Empty
        Dim mvarWithClauseMultipleLine As String = String.Empty
        Dim myCellMembers As New Strings.StringCollection


        If Me.QueryTableResult.WithClause = "" Then Return myCellMembers


        Try

            mvarWithClauseMultipleLine = Me.QueryTableResult.WithClause
            mvarWithClauseMultipleLine = CommonRoutines.OptimizeMdxCommand(mvarWithClauseMultipleLine)
            mvarWithClauseMultipleLine = Trim(Replace(mvarWithClauseMultipleLine, vbTab, "   "))
            mvarWithClauseMultipleLine = CommonRoutines.OptimizeMdxCommand(mvarWithClauseMultipleLine)

            myStringSearchArray = {"SET", "MEMBER", "CACHE", "CELL CALCULATION"}
            Dim myWithStringArray() As String = CommonRoutines.SplitStringByTokens(mvarWithClauseMultipleLine, myStringSearchArray)
            If myWithStringArray IsNot Nothing Then
                If myWithStringArray.Length > 0 Then
                    myStr = ""
                    For i = myWithStringArray.GetLowerBound(0) To myWithStringArray.GetUpperBound(0)
                        myWithStringArray(i) = Replace(myWithStringArray(i), "|", "")
                        myWithStringArray(i) = CommonRoutines.OptimizeMdxCommand(myWithStringArray(i))
                        myRemoveEntry = False
                        If myWithStringArray(i).Length > 0 Then
                            If InStr(myWithStringArray(i), "MEMBER", CompareMethod.Text) = 1 Then

                                myItem = String.Empty

                                If InStr(myWithStringArray(i), "'", CompareMethod.Text) > 0 Then
                                    ' Same slice as in RemoveWithMeasureFromWithMdx: from the
                                    ' second character to one past the first quote. The full
                                    ' piece, not the slice, is what gets stored.
                                    myItem = myWithStringArray(i).Substring(1, InStr(myWithStringArray(i), "'", CompareMethod.Text))
                                    If myItem <> "" Then
                                        If Not myItem.Contains("[Measures]") Then
                                            myCellMembers.Add(myWithStringArray(i))
                                        End If

                                    End If

                                End If

                            End If
                        End If

                    Next i
                End If
            End If
            Return myCellMembers
        Catch ex As Exception

        End Try


        Return myCellMembers
    End Function

    ''' <summary>
    ''' This and the next four handlers are empty overrides, so these base menu commands do nothing
    ''' for the table source.
    ''' </summary>
    Public Overrides Sub OnMenuAllowDistinctMembers(sender As Object, e As EventArgs)

    End Sub

    Public Overrides Sub OnMenuDiscardEmptyColumns(sender As Object, e As EventArgs)

    End Sub

    Public Overrides Sub OnMenuDiscardEmptyRows(sender As Object, e As EventArgs)

    End Sub

    Public Overrides Sub OnMenuMeasuresInColumns(sender As Object, e As EventArgs)

    End Sub

    Public Overrides Sub OnMenuMeasuresInRows(sender As Object, e As EventArgs)

    End Sub

#Region "DrillDown and DrillOdw Methods"

    ''' <summary>
    ''' Each drill override forwards sender and arguments unchanged to the matching menu-click
    ''' routine.
    ''' </summary>
    Protected Overrides Sub OnMenuInternalDrillDownLevel(sender As Object, e As EventArgs)
        DrillDownLevelMenuClicked(sender, e)
    End Sub

    Protected Overrides Sub OnMenuInternalDrillDownMember(sender As Object, e As EventArgs)
        DrillDownMemberMenuClicked(sender, e)
    End Sub

    Protected Overrides Sub OnMenuInternalDrillDownSet(sender As Object, e As EventArgs)
        DrillDownSetMenuClicked(sender, e)
    End Sub

    Protected Overrides Sub OnMenuInternalDrillUpMember(sender As Object, e As EventArgs)
        DrillUpMemberMenuClicked(sender, e)
    End Sub

    Protected Overrides Sub OnMenuInternalDrillUpSet(sender As Object, e As EventArgs)
        DrillUpSetMenuClicked(sender, e)
    End Sub

#End Region

#Region "Commenting Methods"

    ''' <summary>
    ''' Flattens a bracketed unique name into dotted form. Example: "[Product].[Category].&amp;[4]"
    ''' becomes "[Product.Category.4]" after both replacements, and "Product.Category.4" once the
    ''' outer brackets are trimmed.
    ''' </summary>
    Private Function PrepareNameWithoutBRackets(munique As String) As String
        Dim myResult As String = munique
        If myResult.Contains("].[") Then
            myResult = myResult.Replace("].[", ".")
        End If
        If myResult.Contains("].&[") Then
            myResult = myResult.Replace("].&[", ".")
        End If
        If myResult.StartsWith("[") Then
            myResult = myResult.Substring(1, myResult.Length - 1)
        End If
        If myResult.EndsWith("]") Then
            myResult = myResult.Substring(0, myResult.Length - 1)
        End If
        Return myResult

    End Function
    ''' <summary>
    ''' Returns only the last segment of a unique name. Example: "[Product].[Category].&amp;[4]"
    ''' splits on "].[" to "Category].&amp;[4]", then on "].&amp;[" to "4]", and trimming gives "4".
    ''' A name without a trailing bracket, such as "A.B.C", is split on dots instead and returns
    ''' "C".
    ''' </summary>
    Private Function PrepareJustNameWithoutBRackets(munique As String) As String
        Dim myResult As String = munique
        Dim myteststr As String = "|€€|\\\|€|\|€|€!"

        Dim myTempArray() As String, myTempArray1() As String
        ' Escaped "]]" sequences are swapped for a placeholder so the bracket splitting and
        ' trimming below cannot cut inside a name; they are restored before returning.
        myResult = myResult.Replace("]]", "|€€|\\\|€|\|€|€!")
        If myResult.EndsWith("]") Then
            If myResult.Contains("].[") Then
                myTempArray = Split(myResult, "].[")
                If myTempArray.Length > 0 Then
                    myResult = myTempArray(myTempArray.Length - 1)
                End If

            End If
            If myResult.Contains("].&[") Then
                myTempArray1 = Split(myResult, "].&[")
                If myTempArray1.Length > 0 Then
                    myResult = myTempArray1(myTempArray1.Length - 1)
                End If

            End If
            If myResult.StartsWith("[") Then
                myResult = myResult.Substring(1, myResult.Length - 1)
            End If
            If myResult.EndsWith("]") Then
                myResult = myResult.Substring(0, myResult.Length - 1)
            End If
        Else
            ' Unbracketed names fall back to splitting on "."; a name with no dot is returned
            ' unchanged.
            If myResult.Contains(".") Then
                myTempArray = Split(myResult, ".")
                If myTempArray.Length > 0 Then
                    myResult = myTempArray(myTempArray.Length - 1)
                End If

            End If
        End If


        myResult = myResult.Replace("|€€|\\\|€|\|€|€!", "]]")
        Return myResult

    End Function

#End Region


#End Region

End Class
End Namespace
