' Turns designer context-menu commands raised on the cube table into a single reflective call to a
' public DesignerCommandDispatcher method on the parent of the hosting form. It first works out
' the target level, hierarchy and axis from the operation name, the clicked menu item's Tag and
' the optional arguments. The measures hierarchy unique name is looked up lazily from the current
' cube and cached in mvarMeasuresHUn through the measuresHUn property, which the command logic
' reads to recognise measure members. Two smaller methods reach the same parent form by reflection
' to run DesignerCommandCheck and to fetch DesignerMeasureData. A small helper splits a packed
' operations string into its parts.
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Strings
Imports GarroTix.Definitions.CommonDefinitions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "HELPERS"

    ''' <summary>
    ''' Tranformarea unui CPStrings cu operatii diferite de tabel despachetat in nume de membrii comm pe coloane
    ''' Baza a fost operatia:TableOperation
    ''' </summary>
    Public Function TableOperationsList_UnPack(ByRef in_TableOperationsListPacked As String) As List(Of String)
        '================================================================================================================================
        Dim myTableCommands As List(Of String) = New List(Of String)
        ' In VB a Nothing string compares equal to "", so both Nothing and empty input skip the
        ' split and return an empty list.
        If in_TableOperationsListPacked <> "" Then
            Dim vStrings() As String
            Dim vString As String
            ' Adjacent separators produce empty pieces, which are dropped below, so X, separator,
            ' separator, Y yields just ["X","Y"].
            vStrings = Split(in_TableOperationsListPacked, TableOperation_Separator)
            If vStrings.Length > 0 Then
                myTableCommands.Clear()
                For Each vString In vStrings
                    If Not String.IsNullOrEmpty(vString) Then
                        myTableCommands.Add(vString)
                    End If
                Next
            End If
        End If
        ' The result is always a new list and never Nothing, so callers can iterate it without a
        ' check.
        Return myTableCommands
        '================================================================================================================================
    End Function
#End Region

#Region "DESIGNER MEMBERS"

#Region "FindMeasureHierarchyUniqueName"
    ''' <summary>
    ''' Scans the cube's dimensions for the first one typed Measure and caches its unique name
    ''' through the property setter. A Nothing cube caches and returns "[Measures]". When no measure
    ''' dimension exists it returns "" and leaves the cache as it was.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As Cube) As String
        '================================================================================================================================
        If c Is Nothing Then
            measuresHUn = "[Measures]"
            Return measuresHUn
        End If
        For Each myDim As Dimension In c.Dimensions
            If myDim.DimensionType = DimensionTypeEnum.Measure Then
                measuresHUn = myDim.UniqueName
                Return myDim.UniqueName
            End If
        Next
        Return ""
        '================================================================================================================================
    End Function

    ''' <summary>
    ''' The getter fills the cache on first use from mvarCurrentCube and returns "[Measures]"
    ''' whenever the lookup leaves the cache empty. Because an empty result is not cached, a cube
    ''' without a measure dimension is searched again on every read.
    ''' </summary>
    Private Property measuresHUn() As String
        Get
            '================================================================================================================================
            Try
                If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                    Call FindMeasureHierarchyUniqueName(Me.mvarCurrentCube)
                End If
                If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                    Return "[Measures]"
                End If
            Catch ex As Exception

                ' Any exception during the lookup, for example from reading the cube's dimensions,
                ' also falls back to "[Measures]" instead of propagating.
                Return "[Measures]"
            End Try
            Return mvarMeasuresHUn
            '================================================================================================================================
        End Get
        Set(ByVal value As String)
            '================================================================================================================================
            mvarMeasuresHUn = value
            '================================================================================================================================
        End Set
    End Property

    ''' <summary>
    ''' OperationTYpe chooses the path. Named table operations take their axis directly from
    ''' MyAxisSource. Every other name needs a ToolStripMenuItem sender whose Tag is a
    ''' QueryTableParserMember or an AdomdClient Member, from which the level and axis are derived.
    ''' Every path that does not return early ends in the same thirteen-argument dispatcher call.
    ''' </summary>
    Public Sub DesignerCommandClick(ByVal sender As Object, ByVal e As System.EventArgs, ByVal OperationTYpe As String, ByVal bOperationTypeExtended As Boolean, Optional ByVal MyMembersString As String = "", Optional ByVal MLevel As Level = Nothing, Optional ByVal FunctionType As String = "", Optional ByVal MyAxisSource As String = "", Optional ByVal Measure1 As Object = Nothing, Optional ByVal Measure2 As Object = Nothing)
        '================================================================================================================================
        Try
            ''================================================================================================================================
            Dim MyMembersString0 As String = ""
            Dim MyCommandCaptionSource As Level = Nothing
            Dim MyCommandCaptionSource_QTPM As String = ""
            Dim MyCommandCaptionSourceAC As String = ""
            Dim MyQueryTableParserMember As QueryTableParserMember = Nothing
            Dim MyAdomdClientMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            Dim MyAxis As String = ""

            ' Filter and CalcMeasure operations set nothing here, so MyAxis reaches the dispatcher
            ' as "". The pivot operations are adjusted just before dispatch instead.
            If OperationTYpe = "AddFilter" Or OperationTYpe = "AddFilterMeasure" _
            Or OperationTYpe = "RemoveFilter" Or OperationTYpe = "RemoveFilterMeasure" _
            Or OperationTYpe = "ReplaceFilter" Or OperationTYpe = "CalcMeasure" Or OperationTYpe = "ReplaceFilterMeasure" Then
            ElseIf OperationTYpe = "PivotExpandRows" OrElse OperationTYpe = "PivotExpandCols" Then

            ElseIf OperationTYpe.StartsWith("Diff") Or OperationTYpe.StartsWith("Rank") Or OperationTYpe.StartsWith("Percent") Or OperationTYpe.StartsWith("Math") Then
                MyAxis = MyAxisSource
                ' The axis is appended after five pipe characters. For example, members "m" and
                ' axis "Row" become "m|||||Row".
                MyMembersString &= "|||||" & MyAxisSource
            ElseIf OperationTYpe.StartsWith("AvgBottom") Or OperationTYpe.StartsWith("AvgRight") Or _
            OperationTYpe.StartsWith("SumBottom") Or OperationTYpe.StartsWith("SumRight") Then
                MyAxis = MyAxisSource
                ' These operations use four pipes instead, so "m" with "Row" becomes "m||||Row".
                MyMembersString &= "||||" & MyAxisSource
            ElseIf OperationTYpe = "IsolateTopCount" Or OperationTYpe = "IsolateBottomCount" _
            OrElse OperationTYpe = "IsolateTopPercent" OrElse OperationTYpe = "IsolateBottomPercent" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "Hierarchize" OrElse OperationTYpe = "Order" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "IsolateMin" OrElse OperationTYpe = "IsolateMax" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "IsolateMoreMeasures" OrElse OperationTYpe = "IsolateOneMeasure" OrElse OperationTYpe = "RemoveMoreMeasures" OrElse OperationTYpe = "RemoveOneMeasure" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "MeasuresRemove" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "MoveMeasuresToColumn" OrElse OperationTYpe = "MoveMeasuresToRow" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "NonEmptyColumn" OrElse OperationTYpe = "NonEmptyRow" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "MoveH" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "AddMP" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "HierarchyRemove" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "HierarchyMove" Then
                MyAxis = MyAxisSource
            ElseIf OperationTYpe = "CellProperties" Then
                MyAxis = MyAxisSource
            Else
                ' Unlisted operations silently do nothing unless they come from a menu item
                ' carrying a Tag.
                If sender Is Nothing Then
                    Return
                End If
                ' This is an exact type comparison, so a class derived from ToolStripMenuItem is
                ' also turned away.
                If sender.GetType IsNot GetType(ToolStripMenuItem) Then
                    Return
                End If

                Dim sender2 As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If sender2 Is Nothing Then
                    Return
                End If
                If sender2.Tag Is Nothing Then
                    Return
                End If

                MyCommandCaptionSource = Nothing
                ' Select Case True runs the first case whose condition holds. A Tag of any other
                ' type leaves the level as Nothing, which then causes a return below unless MLevel
                ' was given.
                Select Case True
                    Case sender2.Tag.GetType Is GetType(QueryTableParserMember)
                        MyQueryTableParserMember = CType(sender2.Tag, QueryTableParserMember)
                        MyCommandCaptionSource = MyQueryTableParserMember.Level

                        ' The match ignores case and tests for a substring. A measures member
                        ' under Remove, Isolate or FunctionType "99" keeps its own level. Every
                        ' other member moves to the next level down, or to Nothing when it is
                        ' already at the lowest level.
                        If MyQueryTableParserMember.UniqueName.ToUpper.Contains(measuresHUn.ToUpper) And (OperationTYpe = "Remove" Or OperationTYpe = "Isolate" OrElse FunctionType = "99") Then

                        Else
                            If MyCommandCaptionSource.NextLevel IsNot Nothing Then
                                MyCommandCaptionSource = MyCommandCaptionSource.NextLevel
                            Else
                                MyCommandCaptionSource = Nothing
                            End If
                        End If
                    Case sender2.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyAdomdClientMember = CType(sender2.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        ' The level is resolved by name through mvarCurrentCube, so that cube must
                        ' be set before a member-tagged command arrives.
                        MyCommandCaptionSource = mvarCurrentCube.LevelFromUniqueName(MyAdomdClientMember.LevelName)

                        If MyAdomdClientMember IsNot Nothing Then
                            ' A measures member under Remove, Isolate or "99" moves down one
                            ' level, becoming Nothing at the bottom level.
                            If MyAdomdClientMember.UniqueName.ToUpper.Contains(measuresHUn.ToUpper) And (OperationTYpe = "Remove" Or OperationTYpe = "Isolate" OrElse FunctionType = "99") Then
                                If MyCommandCaptionSource.NextLevel IsNot Nothing Then
                                    MyCommandCaptionSource = MyCommandCaptionSource.NextLevel
                                Else
                                    MyCommandCaptionSource = Nothing
                                End If
                            ElseIf (MyAdomdClientMember.UniqueName.ToUpper.Contains(measuresHUn.ToUpper) = False And (OperationTYpe = "Remove" Or OperationTYpe = "Isolate") AndAlso FunctionType = "99") Then
                                If MyCommandCaptionSource.NextLevel IsNot Nothing Then
                                    MyCommandCaptionSource = MyCommandCaptionSource.NextLevel
                                Else
                                    MyCommandCaptionSource = MyCommandCaptionSource
                                End If
                            End If
                        End If
                End Select

                ' Without a derived level or an explicit MLevel there is nothing to target, so no
                ' dispatch happens.
                If MyCommandCaptionSource Is Nothing AndAlso MLevel Is Nothing Then
                    Return
                End If
                'TA+
                Select Case True
                    ' This second pass over the same Tag only decides the axis. It also clears
                    ' mvarQueryInternalBase before the command runs.
                    Case sender2.Tag.GetType Is GetType(QueryTableParserMember)
                        MyQueryTableParserMember = CType(sender2.Tag, QueryTableParserMember)

                        If mvarQueryInternalBase IsNot Nothing Then
                            mvarQueryInternalBase = Nothing
                        End If
                        ' Rows maps to "Row" and Cols to "Col". Any other index leaves MyAxis
                        ' empty for the fallback below.
                        Select Case MyQueryTableParserMember.TableAxisIndex
                            Case TableAxisIndexEnum.Rows
                                Dim myStrCMM00 As New CPStrings
                                QueryTableResult.ExtractRowDimensions(myStrCMM00, True)
                                MyAxis = "Row"
                            Case TableAxisIndexEnum.Cols
                                Dim myStrCMM01 As New CPStrings
                                QueryTableResult.ExtractColumnDimensions(myStrCMM01, True)
                                MyAxis = "Col"
                        End Select

                    Case sender2.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        MyAdomdClientMember = CType(sender2.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                        If mvarQueryInternalBase IsNot Nothing Then
                            mvarQueryInternalBase = Nothing
                        End If
                        ' If the axis has no query hierarchies, Exit Select leaves MyAxis as "",
                        ' so the caller's MyAxisSource is used instead.
                        Select Case GetTableAxisIndex(MyAdomdClientMember)
                            Case TableAxisIndexEnum.Rows
                                If QueryTableResult.CPRowQueryHierarchies Is Nothing Then Exit Select
                                If QueryTableResult.CPRowQueryHierarchies.Count <= 0 Then Exit Select
                                Dim myStrCMM10 As New CPStrings
                                For Each MyCPRow As Heirarchy In QueryTableResult.CPRowQueryHierarchies
                                    myStrCMM10.Add(MyCPRow.UniqueName)
                                Next
                                MyAxis = "Row"
                            Case TableAxisIndexEnum.Cols
                                If QueryTableResult.CPColumnQueryHierarchies Is Nothing Then Exit Select
                                If QueryTableResult.CPColumnQueryHierarchies.Count <= 0 Then Exit Select 'Daca nu are dimensiuni pe coloane o sa vina o eroare
                                Dim myStrCMM11 As New CPStrings
                                For Each MyCPColumn As Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                                    myStrCMM11.Add(MyCPColumn.UniqueName)
                                Next
                                MyAxis = "Col"
                        End Select

                End Select
                'TA-
                If MyAxis = "" Then
                    ' This fallback also covers Tags for which no axis could be determined.
                    MyAxis = MyAxisSource
                End If
            End If

            '================================================================================================================================
            Dim CurrentForm1 As System.Windows.Forms.Form = Me.FindForm
            ' The control must sit in a form that has a ParentForm. Otherwise the dereferences or
            ' the Invoke below throw, and the handler at the end catches the exception.
            Dim ThisFormsParent As System.Windows.Forms.Form = CType(CurrentForm1.ParentForm, System.Windows.Forms.Form)
            Dim fTypeInfo As System.Type = ThisFormsParent.GetType
            Dim MyMethodInfo As System.Reflection.MethodInfo = fTypeInfo.GetMethod("DesignerCommandDispatcher")
            Dim MyCommandCaptionSource_HFR As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            ' An explicit MLevel replaces the derived level only for the five drill operations
            ' DDSet, DDMember, DDLevel, DUMember and DUSet.
            If (MLevel Is Nothing) = False Then
                If OperationTYpe = "DDSet" Then
                    MyCommandCaptionSource = MLevel
                ElseIf OperationTYpe = "DDMember" Then
                    MyCommandCaptionSource = MLevel
                ElseIf OperationTYpe = "DDLevel" Then
                    MyCommandCaptionSource = MLevel
                ElseIf OperationTYpe = "DUMember" Then
                    MyCommandCaptionSource = MLevel
                ElseIf OperationTYpe = "DUSet" Then
                    MyCommandCaptionSource = MLevel
                End If
            End If
            ' The forwarded members string already includes any pipe and axis suffix added above.
            If (MyMembersString <> "") Then MyMembersString0 = MyMembersString
            'TA+
            If (MyCommandCaptionSource IsNot Nothing) Then
                MyCommandCaptionSource_HFR = MyCommandCaptionSource.Heirarchy
                MyCommandCaptionSourceAC = MyCommandCaptionSource.UniqueName
            End If
            Dim ThisObjectForCellProperties As Object = Nothing
            ' The sender is forwarded only for FunctionType "199" or "201". For every other
            ' command the dispatcher's first argument is Nothing.
            If FunctionType = "199" Or FunctionType = "201" Then
                ThisObjectForCellProperties = sender
            End If

            ' For pivot expansion the two inputs arrive swapped. MyMembersString carries what
            ' becomes the axis, and MyAxisSource carries what becomes the members string.
            If OperationTYpe = "PivotExpandRows" OrElse OperationTYpe = "PivotExpandCols" Then
                MyAxis = MyMembersString0
                MyMembersString0 = MyAxisSource
            End If
            If bOperationTypeExtended Then
                ' The extended flag is passed on as a "€€" suffix on the operation name, after the
                ' pivot swap above has matched the plain name.
                OperationTYpe &= "€€"
            End If

            ' The array is matched to the dispatcher's parameters by position: sender or Nothing,
            ' empty EventArgs, operation, hierarchy, level, parser member, client member, members
            ' string, Nothing, axis, FunctionType, Measure1 and Measure2. Adding or reordering
            ' parameters on either side must keep both in step.
            MyMethodInfo.Invoke(ThisFormsParent, New Object() {ThisObjectForCellProperties, System.EventArgs.Empty, _
                                                               OperationTYpe, MyCommandCaptionSource_HFR, MyCommandCaptionSource, _
                                                               MyQueryTableParserMember, MyAdomdClientMember, MyMembersString0, Nothing, MyAxis, FunctionType, _
                                                               Measure1, Measure2})

        Catch ex As Exception
            ' Every failure, including a missing dispatcher or a parameter-count mismatch, is
            ' passed to this utility, and the command is simply not carried out.
            GarroTix.Orion.Utility.E(ex)

        End Try

    End Sub

    ''' <summary>
    ''' The parameterless DesignerCommandCheck is called the same reflective way but without a Try
    ''' block, so a missing parent form or method raises an exception to the caller.
    ''' </summary>
    Public Sub CheckForDesigner()
        Dim CurrentForm1 As System.Windows.Forms.Form = Me.FindForm
        Dim ThisFormsParent As System.Windows.Forms.Form = CType(CurrentForm1.ParentForm, System.Windows.Forms.Form)
        Dim fTypeInfo As System.Type = ThisFormsParent.GetType
        Dim MyMethodInfo As System.Reflection.MethodInfo = fTypeInfo.GetMethod("DesignerCommandCheck")
        MyMethodInfo.Invoke(ThisFormsParent, New Object() {})
    End Sub

    ''' <summary>
    ''' The freshly built ListView is discarded and replaced by whatever DesignerMeasureData
    ''' returns, which is Nothing if that method returns nothing. Reflection errors propagate to the
    ''' caller.
    ''' </summary>
    Private Function GetDesignersMeasureDataItems() As System.Windows.Forms.ListView
        Dim MyResult As New System.Windows.Forms.ListView
        Dim CurrentForm1 As System.Windows.Forms.Form = Me.FindForm
        Dim ThisFormsParent As System.Windows.Forms.Form = CType(CurrentForm1.ParentForm, System.Windows.Forms.Form)
        Dim fTypeInfo As System.Type = ThisFormsParent.GetType
        Dim MyMethodInfo As System.Reflection.MethodInfo = fTypeInfo.GetMethod("DesignerMeasureData")
        MyResult = CType(MyMethodInfo.Invoke(ThisFormsParent, New Object() {}), System.Windows.Forms.ListView)
        Return MyResult
    End Function
#End Region

#End Region

End Class
End Namespace
