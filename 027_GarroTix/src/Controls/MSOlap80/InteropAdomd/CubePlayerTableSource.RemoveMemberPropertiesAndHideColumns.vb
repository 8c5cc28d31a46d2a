' Rebuilds the grid query without one member property, and handles the grid's column hide, unhide
' and insert commands along with checks on whether a measure can be removed.
' RemoveMemberProperties_26 works in five steps. It joins the remaining properties of one axis
' into a "||"-separated string, re-extracts that axis's dimensions, asks QueryTableResult for a
' new query with the WITH clause, tightens the MDX and runs it as a RemoveMemberProperty history
' step. The mouse row and column properties copy each new value into the IQueryTableStyle store.
' The column handlers read that same column and then write the hidden or inserted lists back to
' the store. RemoveMeasureCheck uses IsMeasureFromServer to tell cube measures from calculated
' ones.
#Region "Auto-Generated: Imports"
Imports System.Collections
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Strings
Imports GarroTix.WinForms

#End Region

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
Inherits CubePlayerBaseSource
Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Auto-Generated: Member Variables"
	
#End Region


#Region "Auto-Generated: Member Functions"

#Region "RemoveMemberProperties_26"
    'If MP(26) I should remove Parent Hyerarchy From MP's

    Private Sub RemoveMemberProperties_26(ByRef MyArrayList As ArrayList, ByVal MP26 As String, ByVal Hhname As String, ByVal MyAxis As String)
        'we have 2 options here:
        '1. Row Dimension
        '2. Column Dimension
        'rows (1)

        If QueryTableResult.MeasureInFilter Then
            If Not QueryTableResult.QueryTableFilters Is Nothing Then
                If QueryTableResult.QueryTableFilters.Count > 0 Then
                    Dim myFilter As QueryTableFilter = QueryTableResult.QueryTableFilters(QueryTableResult.QueryMeasures(0).MeasureName)
                    If Not myFilter Is Nothing Then
                        If myFilter.IsUserDefined Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
		
		' axisEunm starts at 0, so the column branch below runs when MyAxis is neither "1" nor
		' "0", or when there are no axis objects; the property string then stays empty.
		Dim axisEunm As TableAxisIndexEnum = 0
        Dim addMemOldMeasures As String = ""
        Dim newMeasure As String = ""
		Dim WithMdxForNewMeasure As String = ""
		Dim queryStringForNewMeasure As String = ""
        Dim MyMemberPropertiesStr As String = ""
        ' MyAxis "1" reads the properties of axis object 1 (rows), and "0" reads those of axis
        ' object 0 (columns).
        If MyAxis = "1" Then
            
			If QueryTableResult.QueryAxisObjects.Count > 0 Then
                Dim rmMPcount As Integer = QueryTableResult.CPColumnQueryHierarchies.Count
                Dim mp As String = ""
                Dim mp2est As String
                If QueryTableResult.QueryAxisObjects(1) IsNot Nothing Then
                    If QueryTableResult.QueryAxisObjects(1).DimensionProperties IsNot Nothing AndAlso QueryTableResult.QueryAxisObjects(1).DimensionProperties.Count > 0 Then
                        ' Every property except Hhname is appended with a "||" separator, so the
                        ' named property is the one dropped from the query.
                        For Each mp2est In QueryTableResult.QueryAxisObjects(1).DimensionProperties
                            If Not mp2est.Equals(Hhname) Then
                                MyMemberPropertiesStr = MyMemberPropertiesStr & mp2est & "||"
                            End If
                        Next
                        ' The trailing separator is cut off. For example, properties {A, B, C}
                        ' with Hhname B give "A||C||" and then "A||C". If B is the only property,
                        ' the string stays "" and is not trimmed.
                        If MyMemberPropertiesStr.Length > 2 Then MyMemberPropertiesStr = MyMemberPropertiesStr.Substring(0, MyMemberPropertiesStr.Length - 2)
                    End If
                End If
                
				axisEunm = 1
            End If
			'columns (0)
        ElseIf MyAxis = "0" Then
            
			If QueryTableResult.QueryAxisObjects.Count > 0 Then
                Dim rmMPcount As Integer = QueryTableResult.CPColumnQueryHierarchies.Count
                Dim mp As String = ""
                Dim mp2est As String
                If QueryTableResult.QueryAxisObjects(0) IsNot Nothing Then
                    If QueryTableResult.QueryAxisObjects(0).DimensionProperties IsNot Nothing AndAlso QueryTableResult.QueryAxisObjects(0).DimensionProperties.Count > 0 Then
                        For Each mp2est In QueryTableResult.QueryAxisObjects(0).DimensionProperties
                            If Not mp2est.Equals(Hhname) Then
                                MyMemberPropertiesStr = MyMemberPropertiesStr & mp2est & "||"
                            End If
                        Next
                        ' Same trailing-separator trim as on the row branch.
                        If MyMemberPropertiesStr.Length > 2 Then MyMemberPropertiesStr = MyMemberPropertiesStr.Substring(0, MyMemberPropertiesStr.Length - 2)
                    End If
                End If
                
				axisEunm = 0
            End If
        End If
		
        ' The existing WITH clause is passed along so that calculated members stay in the rebuilt
        ' query.
        WithMdxForNewMeasure = QueryTableResult.WithClause
		
        Dim mbrstr As String = ""


        ' Each branch fills pos from the matching axis and then asks for the query on that axis,
        ' with the cube's measure hierarchy and the reduced property list.
        If axisEunm = 0 Then
			Dim pos As New CPStrings
            QueryTableResult.ExtractColumnDimensions(pos, True)
			mbrstr = MyMemberPropertiesStr
			queryStringForNewMeasure = QueryTableResult.GetInsertAddMemberProperties(mvarCurrentCube.MeasureHeirarchy, pos, mbrstr, WithMdxForNewMeasure, TableAxisIndexEnum.ColumnAxis, True, True)
        ElseIf axisEunm = 1 Then
			Dim pos As New CPStrings
            QueryTableResult.ExtractRowDimensions(pos, True)
			mbrstr = MyMemberPropertiesStr
			queryStringForNewMeasure = QueryTableResult.GetInsertAddMemberProperties(mvarCurrentCube.MeasureHeirarchy, pos, mbrstr, WithMdxForNewMeasure, TableAxisIndexEnum.RowAxis, True, True)
		End If
		
		' Nothing runs and no history entry is created when the builder returns an empty or null
		' query.
		If Not String.IsNullOrEmpty(queryStringForNewMeasure) Then
			
			queryStringForNewMeasure = CommonRoutines.OptimizeMdxCommand(queryStringForNewMeasure)
			
            ' The history record is set up before the query runs. With MP26 "Color", the short
            ' name becomes "Remove MP(Color)".
            mvarQueryInternalBase = New QueryHistory(Me.mvarQueryHistories.Parent, InternalDrillTypeEnum.RemoveMemberProperty)
            mvarQueryInternalBase.ShortName = "Remove MP(" & MP26 & ")"
            mvarQueryInternalBase.ItemUniqueName = "[Member Properties]"
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES
            ExecuteInternalQuery(queryStringForNewMeasure, QueryTableResult.IsExceptionDefined)
			
		End If
    End Sub

#End Region


    ''' <summary>
    ''' Does nothing in this class. Being Overridable, a derived class can supply the behaviour.
    ''' </summary>
    Protected Friend Overridable Sub OnFilterFastMember(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Friend Overridable Sub OnIsolateFastMember(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

#Region "SetCellStyleOnMouseDown"
    ''' <summary>
    ''' Saves the fore and back colours of the clicked cell. Under the Excel-colour display mode the
    ''' displayed style is read, otherwise the assigned style.
    ''' </summary>
    Private Sub SetCellStyleOnMouseDown(ByRef myGridCOntrol As C1FlexGrid, ByVal myRow As Integer, ByVal myColumn As Integer)
        Dim c As CellStyle
        If QueryTableResult.DisplayMode = DisplayModeEnum.FormatedWithExcelColor Then
            c = myGridCOntrol.GetCellStyleDisplay(myRow, myColumn)
        Else
            c = myGridCOntrol.GetCellStyle(myRow, myColumn)
        End If

        ' When the cell has no style, the previously stored colours are kept unchanged.
        If Not c Is Nothing Then
            CellForeColor = c.ForeColor
            CellBackColor = c.BackColor
        End If
    End Sub

#End Region

#Region "Auto-Generated: MyProperties"
    ''' <summary>
    ''' Holds the column under the mouse, which the column handlers below read. Setting it also
    ''' copies the value into the style store under "MouseSelectedCol" when a store is attached.
    ''' </summary>
    Public Property mvarMouseCol() As Integer
        Get
            Return mvarmvarMouseCol
        End Get
        Set(ByVal Value As Integer)
            mvarmvarMouseCol = Value
            If Not IQueryTableStyle Is Nothing Then
                IQueryTableStyle.SetValue("MouseSelectedCol", Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the column property, stored under "MouseSelectedRow".
    ''' </summary>
    Public Property mvarMouseRow() As Integer
        Get
            Return mvarmvarMouseRow
        End Get
        Set(ByVal Value As Integer)
            mvarmvarMouseRow = Value

            If Not IQueryTableStyle Is Nothing Then
                IQueryTableStyle.SetValue("MouseSelectedRow", Value)
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Hides either every column in the grid's selections or, when nothing is selected, the column
    ''' under the mouse.
    ''' </summary>
    Public Sub OnHideColumn(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Msg As String = ""
        Try
            Dim ColNum As Integer = mvarMouseCol

            Dim myFilter As String = ""
            Dim nfdFiltered As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub

            ' Each selection's c1 to c2 range is walked. For example, ranges 2–4 and 3–5 hide
            ' columns 2, 3, 4 and 5, and each is hidden only once because RowColCollection skips
            ' repeats.
            Dim SelectionCount As Integer = CType(GridQueryControl, MultiSelectFlexGrid).GetSelections.Length
            If SelectionCount > 0 Then
                Dim RowColCollection As New List(Of Integer)
                For i As Integer = 0 To SelectionCount - 1
                    Dim StartRowCol As Integer = CType(GridQueryControl, MultiSelectFlexGrid).GetSelections(i).c1
                    Dim EndRowCol As Integer = CType(GridQueryControl, MultiSelectFlexGrid).GetSelections(i).c2
                    For cnt As Integer = StartRowCol To EndRowCol Step 1
                        If Not RowColCollection.Contains(cnt) Then
                            RowColCollection.Add(cnt)
                            QueryTableResult.SetTableExtendedTableProperties_HideRowCol(GridQueryControl, cnt, True, True)
                        End If
                    Next
                Next
            Else
                QueryTableResult.SetTableExtendedTableProperties_HideRowCol(GridQueryControl, ColNum, True, True)
            End If
            ' After hiding, the hidden-column list and its flag are copied from QueryTableResult
            ' into the style store.
            IQueryTableStyle.SetValue("HidenColsList", QueryTableResult.HidenColsList)
            IQueryTableStyle.SetValue("DoWeHaveHidenColsList", QueryTableResult.DoWeHaveHidenColsList)
        Catch ex As Exception
            ' Any exception is shown in an error box rather than raised to the menu caller.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Unhides only the column under the mouse.
    ''' </summary>
    Public Sub OnUnHideColumn(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Msg As String = ""

        Try

            Dim ColNum As Integer = mvarMouseCol

            Dim myFilter As String = ""
            Dim nfdFiltered As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub

            QueryTableResult.SetTableExtendedTableProperties_UnHideRowCol(GridQueryControl, ColNum, True, False)
            IQueryTableStyle.SetValue("HidenColsList", QueryTableResult.HidenColsList)
            ' The flag is recomputed from the list, so it is set in both the style store and
            ' QueryTableResult. For example, if two columns were hidden and one is shown again,
            ' the count of 1 keeps the flag True.
            If QueryTableResult.HidenColsList.Count > 0 Then
                IQueryTableStyle.SetValue("DoWeHaveHidenColsList", True)
                QueryTableResult.DoWeHaveHidenColsList = True
            Else
                IQueryTableStyle.SetValue("DoWeHaveHidenColsList", False)
                QueryTableResult.DoWeHaveHidenColsList = False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Unhides through the grid first and then empties the hidden list, so the store receives an
    ''' empty list and a False flag.
    ''' </summary>
    Public Sub OnUnHideAllColumns(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Msg As String = ""

        Try

            Dim ColNum As Integer = mvarMouseCol

            Dim myFilter As String = ""
            Dim nfdFiltered As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub

            QueryTableResult.SetTableExtendedTableProperties_UnHideRowCol(GridQueryControl, ColNum, True, True)
            QueryTableResult.HidenColsList.Clear()
            IQueryTableStyle.SetValue("HidenColsList", QueryTableResult.HidenColsList)
            IQueryTableStyle.SetValue("DoWeHaveHidenColsList", False)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the member dialog for the column under the mouse and, if the user confirms, inserts
    ''' the columns described by the MDX the dialog returns.
    ''' </summary>
    Public Sub OnInsertColumn(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Msg As String = ""

        Try

            Dim ColNum As Integer = mvarMouseCol

            Dim mdx As String = ""

            Dim ACtion As Boolean = False

            If QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentCube Is Nothing Then Exit Sub
            If QueryTableResult.CellSet Is Nothing Then Exit Sub


            Dim S1 As Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors = New Dialogs.MSOlap80.InteropAdomd.DialogOrganizeAllDimensionMembersColors(QueryTableResult, GridQueryControl, True, ColNum)

            S1.ImageList16 = ImageList16
            S1.ImageList16Olap = ImageList16Olap

            S1.SetButtonIcons()

            ' The wait cursor is shown only while the dialog loads its tuples, and it is reset
            ' before the modal dialog appears. There is no top-level control to change when the
            ' control is not hosted.
            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.WaitCursor
            S1.IntialiseControlStateTuples(ColNum)
            If Not Me.TopLevelControl Is Nothing Then Me.TopLevelControl.Cursor = Cursors.Default

            S1.ShowDialog()

            ' The MDX is copied out before the dialog is disposed, because the insertion happens
            ' after disposal.
            If S1.DialogOk Then
                mdx = S1.MdxCommand
                ACtion = True
            End If

            S1.Hide()
            S1.Dispose()
            S1 = Nothing

            ' A cancelled dialog ends the handler with no change to the grid or the store.
            If ACtion = False Then Exit Sub

            ' The same MDX string is passed in both query arguments. Afterwards the
            ' inserted-columns list is copied into the style store.
            QueryTableResult.SetTableExtendedTableProperties_InsertColumns_UnpaqAndInsert(GridQueryControl, mdx, mdx, True)
            IQueryTableStyle.SetValue("InsertedColsList", QueryTableResult.InsertedColsList)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Compares against every measure of the current cube by upper-cased unique name, so the match
    ''' ignores case.
    ''' </summary>
    Private Function IsMeasureFromServer(ByVal mname As String) As Boolean
        For Each myMeasure As Measure In mvarCurrentCube.Measures
            If mname.ToUpper = myMeasure.UniqueName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns True, after showing a warning, when the first calculated member other than mname is
    ''' found whose expression contains mname. This happens only when mname is not a cube measure.
    ''' It returns False when there are no calculated members or none refer to it.
    ''' </summary>
    Private Function RemoveMeasureCheck(ByVal mname As String) As Boolean

        Dim mRemove As Boolean = False
        If QueryTableResult.QueryWithMembers.Count > 0 Then
            For Each myWithMeasure As QueryWithMember In QueryTableResult.QueryWithMembers
                If Not myWithMeasure.UniqueName = mname Then
                    ' The test is a case-insensitive substring match on the whole expression text,
                    ' not a parse of the MDX.
                    If myWithMeasure.Expression.ToUpper.Contains(mname.ToUpper) AndAlso Not IsMeasureFromServer(mname) Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.Z0080_REFERENCED_MEASURE & " " & vbCrLf & vbCrLf & _
                            "               " & mname & " " & vbCrLf & vbCrLf & _
                            My.Resources.CubePlayerLocalization.Z0080_REFERENCED_MEASURE_1 & vbCrLf & vbCrLf & _
                            "               " & myWithMeasure.UniqueName & " " & vbCrLf & vbCrLf & _
                            My.Resources.CubePlayerLocalization.Z0080_REFERENCED_MEASURE_2 & "." & vbCrLf & vbCrLf & _
                            My.Resources.CubePlayerLocalization.Z0080_REFERENCED_MEASURE_2_1 & ", " + My.Resources.CubePlayerLocalization.Z0080_REFERENCED_MEASURE_2_2 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
#End Region


End Class

End Namespace
