' Builds alternative MDX SELECT statements from the current query's state (WithClause,
' QueryAxisObjects, CubeName, WhereClause and the two NON EMPTY flags) so that hierarchies can be
' moved between axes, an axis can be narrowed with Extract, or NON EMPTY can be switched on one
' axis. Each builder appends text fragments separated by "|" markers in MDX order: an optional
' WITH, SELECT with axis 0 and usually axis 1, FROM the cube, and an optional WHERE. The finished
' string is then passed to CommonRoutines.OptimizeMdxCommand. Several builders get their slicer
' from GetWhereMdxCommand, which merges an extra filter with the stored WhereClause or with the
' members on the cell set's filter axis. If an exception occurs, the builders return whatever text
' had been assembled up to that point, and the optimize step is skipped.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Strings
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Source

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


        ''' <summary>
        ''' Keeps axis 0 exactly as it is and rewrites axis 1 as Extract(axis-1 set, MyHeirarchies),
        ''' so the rows keep only the listed hierarchies' parts of their tuples. For example,
        ''' hierarchies "[A].[X]" and "[B].[Y]" produce
        ''' "Extract(|&lt;rows&gt;|,|[A].[X],[B].[Y]|)|". MyFilter affects only the WHERE clause.
        ''' </summary>
        Public Function MoveToAnotherAxisMdx(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", myDimensionProperty As String = "", myCrossJoinDimensionProperty As String = ""
            Dim myloop As Integer


            Try

                ' WITH is emitted only when WithClause is non-empty, so calculated members or sets
                ' that the axes reference stay defined.
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"

                mystring &= "SELECT|"
                ' Axis 0 is copied in full with AxisClause. Axis 1 below uses
                ' NoDimensionPropertiesString instead, because its DIMENSION PROPERTIES must
                ' follow the closing parenthesis of Extract rather than sit inside it.
                mystring &= QueryAxisObjects(0).AxisClause & "|"

                mystring &= "ON AXIS(0)"

                ' With a single axis no axis 1 is written, and MyHeirarchies is not used.
                If QueryAxisObjects.Count > 1 Then

                    mystring &= ",|"

                    If IsNonEmptyDefinedOnRow Then mystring &= "NON EMPTY|"

                    mystring &= "Extract" & "|"
                    mystring &= "(|"
                    mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                    ' The properties are kept aside here and added after Extract closes, at the
                    ' step that emits GetDimensionPropertyClause.
                    myCrossJoinDimensionProperty &= QueryAxisObjects(1).DimensionPropertiesString(True)

                    mystring &= ",|"
                    Dim tempstring As String = ""

                    ' Joins the hierarchies with commas and no trailing comma, so ["A","B"] gives
                    ' "A,B". An empty list leaves Extract with an empty second argument.
                    For myloop = 0 To MyHeirarchies.Count - 1
                        If tempstring <> "" Then tempstring &= ","
                        tempstring &= MyHeirarchies(myloop)
                    Next
                    mystring &= tempstring & "|"

                    mystring &= ")|"
                    ' Receives both the collected properties and MyHeirarchies. The clause is
                    ' emitted only when axis 1 actually had dimension properties.
                    If myCrossJoinDimensionProperty <> "" Then mystring &= CommonRoutines.GetDimensionPropertyClause(myCrossJoinDimensionProperty, MyHeirarchies, "")
                    mystring &= "ON AXIS(1)" & "|"

                End If


                mystring &= "FROM|"
                mystring &= CubeName & "|"

                'Add the where clause

                If Not String.IsNullOrEmpty(MyFilter) Then
                    ' With a filter, the slicer comes from GetWhereMdxCommand instead of
                    ' WhereClause. If that call returns an empty string, no WHERE is written at
                    ' all, even when WhereClause is set.
                    Dim myWhere As String = GetWhereMdxCommand(MyFilter)
                    If Not String.IsNullOrEmpty(myWhere) Then
                        mystring &= "WHERE|" & myWhere
                    End If
                Else
                    ' Without a filter, the stored slicer is reused unchanged.
                    If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause
                End If

                ' Runs only when every step above succeeded. After an exception, the unoptimized
                ' partial text is returned.
                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            Catch ex As Exception


            End Try
            Return mystring
        End Function

        ''' <summary>
        ''' Moves one hierarchy, named by MyFilter, from rows to columns. Axis 0 becomes
        ''' CrossJoin(columns, Extract(rows, MyFilter)). Axis 1, when MyHeirarchies is non-empty,
        ''' becomes Extract(rows, MyHeirarchies) for the hierarchies that stay. With an empty
        ''' MyHeirarchies, the whole row set is cross-joined into columns and no axis 1 is written.
        ''' </summary>
        Public Function GetMoveToColumnsMdx(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", myDimensionProperty As String = "", myCrossJoinDimensionProperty As String = ""
            Dim myloop As Integer

            Try
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"


                mystring &= "SELECT|"

                ' The column axis keeps the NON EMPTY setting it already had.
                If IsNonEmptyDefinedOnColumn Then mystring &= "NON EMPTY|"
                If QueryAxisObjects.Count > 0 Then
                    mystring &= "CrossJoin" & "|"
                    mystring &= "(|"


                    mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                    myCrossJoinDimensionProperty &= QueryAxisObjects(0).DimensionPropertiesString(True)
                    If QueryAxisObjects.Count > 1 Then
                        ' Row properties whose text starts with MyFilter travel with the moved
                        ' hierarchy to axis 0. The loop further down keeps the complementary set
                        ' for axis 1. An empty MyFilter matches every property, so all of them go
                        ' to columns.
                        If QueryAxisObjects(1).DimensionProperties.StringsCount > 0 Then
                            For Each myDimensionPropertyQueryField As String In QueryAxisObjects(1).DimensionProperties
                                If myDimensionPropertyQueryField.StartsWith(MyFilter) Then
                                    If myCrossJoinDimensionProperty <> "" Then
                                        ' Property names are joined by a newline, a comma and a
                                        ' newline.
                                        myCrossJoinDimensionProperty &= ControlChars.NewLine & "," & ControlChars.NewLine & myDimensionPropertyQueryField
                                    Else
                                        myCrossJoinDimensionProperty &= myDimensionPropertyQueryField
                                    End If
                                End If
                            Next
                        End If
                    End If
                    mystring &= ",|"
                    Dim tempstring As String = ""
                    mystring &= ControlChars.NewLine

                    ' No remaining hierarchies means the entire row set moves. Otherwise only the
                    ' MyFilter part of the rows is extracted into the CrossJoin.
                    If MyHeirarchies.Count = 0 Then
                        mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                        mystring &= ")|"
                    Else
                        mystring &= "Extract|"
                        mystring &= ControlChars.NewLine
                        mystring &= "(|"
                        mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                        mystring &= ",|"
                        tempstring = ""
                        mystring &= MyFilter & "|"

                        mystring &= ")|"
                        ' The first parenthesis closes Extract and the second closes CrossJoin.
                        mystring &= ")|"
                    End If
                    ' The merged list of column and moved row properties is placed after the
                    ' CrossJoin.
                    If myCrossJoinDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES|" & ControlChars.NewLine & myCrossJoinDimensionProperty & "|" & ControlChars.NewLine

                    mystring &= "ON AXIS(0)|"
                End If

                If QueryAxisObjects.Count > 1 Then

                    ' An empty hierarchy list writes no axis 1, so the result becomes a one-axis
                    ' query.
                    If MyHeirarchies.Count = 0 Then

                    Else
                        mystring &= ",|"
                        If IsNonEmptyDefinedOnRow Then mystring &= "NON EMPTY|"
                        mystring &= "Extract|"
                        mystring &= "(|"
                        mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                        ' Reset so that axis 1 collects only the row properties that did not move
                        ' to columns.
                        myCrossJoinDimensionProperty = ""
                        If QueryAxisObjects(1).DimensionProperties.StringsCount > 0 Then
                            For Each myDimensionPropertyQueryField As String In QueryAxisObjects(1).DimensionProperties
                                If myDimensionPropertyQueryField.StartsWith(MyFilter) Then Continue For
                                If myCrossJoinDimensionProperty <> "" Then
                                    myCrossJoinDimensionProperty &= ControlChars.NewLine & "," & ControlChars.NewLine & myDimensionPropertyQueryField
                                Else
                                    myCrossJoinDimensionProperty &= myDimensionPropertyQueryField
                                End If
                            Next
                        End If
                        mystring &= ",|"
                        Dim tempstring As String = ""
                        For myloop = 0 To MyHeirarchies.Count - 1
                            If tempstring <> "" Then tempstring &= ","
                            tempstring &= MyHeirarchies(myloop)
                        Next
                        mystring &= tempstring & "|"
                        mystring &= ")|"
                        ' These are the row properties of the remaining hierarchies, placed after
                        ' the row Extract.
                        If myCrossJoinDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & myCrossJoinDimensionProperty & "|" & ControlChars.NewLine & "|"
                        mystring &= "ON AXIS(1)|"

                    End If

                End If


                mystring &= "FROM|"
                mystring &= CubeName & "|"

                'Add the where clause
                If Not String.IsNullOrEmpty(MyFilter) Then
                    ' The stored slicer is used here only when MyFilter is non-empty.
                    ' GetWhereMdxCommand is not consulted.
                    If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause
                End If

                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            Catch ex As Exception

            End Try
            Return mystring
        End Function

        ''' <summary>
        ''' Mirror of GetMoveToColumnsMdx. Axis 0 becomes Extract(columns, MyHeirarchies) for the
        ''' hierarchies that stay on columns. Axis 1 becomes CrossJoin(rows, Extract(columns,
        ''' MyFilter)), or just Extract(columns, MyFilter) when the query had no row axis. Column
        ''' dimension properties are split by the MyFilter prefix between the two axes.
        ''' </summary>
        Public Function GetMoveToRowsMDX(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", myCrossJoinDimensionProperty As String = ""
            Dim myloop As Integer

            Try


                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"


                mystring &= "SELECT|"

                ' Axis 0 keeps its existing NON EMPTY setting.
                If IsNonEmptyDefinedOnColumn Then mystring &= "NON EMPTY|"

                mystring &= "Extract" & "|"
                mystring &= "(|"
                mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                myCrossJoinDimensionProperty = ""
                If QueryAxisObjects(0).DimensionProperties.StringsCount > 0 Then
                    For Each myDimensionPropertyQueryField As String In QueryAxisObjects(0).DimensionProperties
                        ' Properties of the hierarchy being moved are left out of axis 0. They are
                        ' added to axis 1 further down.
                        If myDimensionPropertyQueryField.StartsWith(MyFilter) Then Continue For
                        If myCrossJoinDimensionProperty <> "" Then
                            myCrossJoinDimensionProperty &= ControlChars.NewLine & "," & ControlChars.NewLine & myDimensionPropertyQueryField
                        Else
                            myCrossJoinDimensionProperty &= myDimensionPropertyQueryField
                        End If
                    Next
                End If
                mystring &= ",|"
                Dim tempstring As String = ""
                For myloop = 0 To MyHeirarchies.Count - 1
                    If tempstring <> "" Then tempstring &= ","
                    tempstring &= MyHeirarchies(myloop)
                Next
                mystring &= tempstring & "|"
                mystring &= ")|"
                If myCrossJoinDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & myCrossJoinDimensionProperty & "|" & ControlChars.NewLine & "|"
                mystring &= "ON AXIS(0)|"

                ' The condition is constant, so axis 1 is always written by this method.
                If True Then
                    mystring &= ",|"
                    ' When the query had only columns, the new row axis has no stored NON EMPTY
                    ' flag, so the user is asked with a modal Yes/No box. Building pauses until
                    ' the user answers.
                    If QueryAxisObjects.Count = 1 Then
                        If System.Windows.Forms.MessageBox.Show("Do you want to apply NON EMPTY on Row axis?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                            mystring &= "NON EMPTY|"
                        Else
                        End If
                    End If
                    If IsNonEmptyDefinedOnRow Then mystring &= "NON EMPTY|"

                    If QueryAxisObjects.Count > 0 Then
                        myCrossJoinDimensionProperty = ""
                        ' Existing row properties come first in the axis-1 list. Column properties
                        ' starting with MyFilter are appended after them.
                        If QueryAxisObjects.Count > 1 AndAlso Not QueryAxisObjects(1) Is Nothing Then


                            If QueryAxisObjects(1).DimensionProperties.StringsCount > 0 Then
                                For Each myDimensionPropertyQueryField As String In QueryAxisObjects(1).DimensionProperties

                                    If myCrossJoinDimensionProperty <> "" Then myCrossJoinDimensionProperty &= ControlChars.NewLine & "," & ControlChars.NewLine & myDimensionPropertyQueryField Else myCrossJoinDimensionProperty &= ControlChars.NewLine & myDimensionPropertyQueryField

                                Next
                            End If
                        End If

                        If QueryAxisObjects(0).DimensionProperties.StringsCount > 0 Then
                            For Each myDimensionPropertyQueryField As String In QueryAxisObjects(0).DimensionProperties
                                If myDimensionPropertyQueryField.StartsWith(MyFilter) Then
                                    If myCrossJoinDimensionProperty <> "" Then
                                        myCrossJoinDimensionProperty &= ControlChars.NewLine & "," & ControlChars.NewLine & myDimensionPropertyQueryField
                                    Else
                                        myCrossJoinDimensionProperty &= myDimensionPropertyQueryField
                                    End If
                                End If
                            Next
                        End If

                        ' Existing rows form the left operand of the CrossJoin, so in each row
                        ' tuple the moved hierarchy follows the original row hierarchies.
                        If QueryAxisObjects.Count > 1 Then
                            mystring &= "CrossJoin|"
                            mystring &= "(|"
                            mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                            mystring &= ",|"
                            tempstring = ""

                            mystring &= ControlChars.NewLine
                            mystring &= "Extract" & "|"
                            mystring &= ControlChars.NewLine
                            mystring &= "(|"
                            mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                            mystring &= ",|"
                            tempstring = ""
                            mystring &= MyFilter & "|"
                            mystring &= ")|"
                            mystring &= ")|"
                        Else
                            ' Without an existing row axis, the extracted column hierarchy becomes
                            ' the row set on its own.
                            mystring &= ControlChars.NewLine
                            mystring &= "Extract" & "|"
                            mystring &= ControlChars.NewLine
                            mystring &= "(|"
                            mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                            mystring &= ",|"
                            tempstring = ""
                            mystring &= MyFilter & "|"
                            mystring &= ")|"


                        End If

                        If myCrossJoinDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & "|" & myCrossJoinDimensionProperty & "|" & ControlChars.NewLine
                    End If
                    mystring &= "ON AXIS(1)|"


                End If


                ' The slicer here is the stored WhereClause. MyFilter is used only as a hierarchy
                ' name, not as a filter.
                mystring &= "FROM|"

                mystring &= CubeName & "|"

                'Add the where clause
                If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause

                'Optimize the mdx command
                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            Catch ex As Exception

            End Try


            Return mystring
        End Function

        ''' <summary>
        ''' Rebuilds the current query with rows written without NON EMPTY, while columns keep their
        ''' stored flag. Both axis sets and their dimension properties are otherwise unchanged. The
        ''' method assumes two axes, because axis 1 is read without a count check, and MyHeirarchies
        ''' and MyFilter are not used.
        ''' </summary>
        Public Function GetRemoveNONEMPTYfromRowsMDX(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", tempstring As String = "", MyDimensionProperty As String = ""


            Try
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"

                mystring &= "SELECT|"

                If IsNonEmptyDefinedOnColumn Then mystring &= "NON EMPTY|"

                mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                MyDimensionProperty &= QueryAxisObjects(0).DimensionPropertiesString(True)
                ' Axis 0 dimension properties are written after the set and before ON AXIS(0).
                If MyDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & MyDimensionProperty & ControlChars.NewLine
                mystring &= "ON AXIS(0)|"
                If True Then
                    ' The condition is constant, so axis 1 is always written.
                    mystring &= ",|"

                    If IsNonEmptyDefinedOnRow Then
                    End If
                    ' No NON EMPTY is written on rows, whatever IsNonEmptyDefinedOnRow holds.
                    mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"
                    MyDimensionProperty = QueryAxisObjects(1).DimensionPropertiesString(True)
                    If MyDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & "|" & MyDimensionProperty & "|" & ControlChars.NewLine

                    mystring &= "ON AXIS(1)|"
                End If


                mystring &= "FROM|"
                mystring &= CubeName & "|"


                'Add the where clause
                If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause

                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
                ' CELL PROPERTIES is appended after OptimizeMdxCommand, so that clause never
                ' passes through the optimizer.
                If CellPropertiesClause <> "" Then mystring &= ControlChars.NewLine & ControlChars.NewLine & "CELL PROPERTIES" & ControlChars.NewLine & CellPropertiesClause

            Catch ex As Exception

            End Try
            Return mystring
        End Function

        ''' <summary>
        ''' Returns the mdx command with NON EMPTY added to or removed from the given axis.
        ''' AddFalseRemoveTrue is False to add NON EMPTY and True to remove it.
        ''' </summary>
        Public Function GetRemoveNONEMPTYfromColumnsMDX(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String, Optional ByVal Axis As Integer = 0, Optional ByVal AddFalseRemoveTrue As Boolean = False) As String
            ' Axis selects the axis whose NON EMPTY is forced on or off, and the other axis keeps
            ' its stored flag. For example, Axis = 1 with AddFalseRemoveTrue = False gives columns
            ' per IsNonEmptyDefinedOnColumn and NON EMPTY on rows. An Axis value other than 0 or 1
            ' makes both axes follow their stored flags.
            Dim mystring As String = "", tempstring As String = "", MyDimensionProperty As String = ""


            Try
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"

                mystring &= "SELECT|"

                ' The targeted axis ignores its stored flag, and only AddFalseRemoveTrue decides.
                If Axis = 0 Then
                    If Not AddFalseRemoveTrue Then mystring &= "NON EMPTY|"
                Else
                    If IsNonEmptyDefinedOnColumn Then mystring &= "NON EMPTY|"
                End If

                mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"
                MyDimensionProperty &= QueryAxisObjects(0).DimensionPropertiesString(True)
                If MyDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & MyDimensionProperty & ControlChars.NewLine
                mystring &= "ON AXIS(0)|"

                ' Unlike the rows-only variant, axis 1 is written only when a second axis object
                ' exists.
                If QueryAxisObjects.Count > 1 Then
                    mystring &= ",|"

                    If Axis = 1 Then
                        If Not AddFalseRemoveTrue Then mystring &= "NON EMPTY|"
                    Else
                        If IsNonEmptyDefinedOnRow Then mystring &= "NON EMPTY|"
                    End If


                    mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                    MyDimensionProperty = QueryAxisObjects(1).DimensionPropertiesString(True)
                    If MyDimensionProperty <> "" Then mystring &= "DIMENSION PROPERTIES" & ControlChars.NewLine & "|" & MyDimensionProperty & "|" & ControlChars.NewLine

                    mystring &= "ON AXIS(1)|"
                End If

                mystring &= "FROM|"
                mystring &= CubeName & "|"

                'Add the where clause
                If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause

                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
                ' Appended after optimization, so the CELL PROPERTIES text is not processed by
                ' OptimizeMdxCommand.
                If CellPropertiesClause <> "" Then mystring &= ControlChars.NewLine & ControlChars.NewLine & "CELL PROPERTIES" & ControlChars.NewLine & CellPropertiesClause


            Catch ex As Exception


            End Try

            Return mystring
        End Function

        ''' <summary>
        ''' Same shape as MoveToAnotherAxisMdx: columns are copied and rows become Extract(rows,
        ''' MyHeirarchies). Axis 1 is written only when CPRowQueryHierarchies has more than one
        ''' entry and MyHeirarchies is neither Nothing nor empty. Otherwise the result has columns
        ''' only, so with a single row hierarchy the rows are dropped.
        ''' </summary>
        Public Function GetRowDimensionMdx(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", myDimensionProperty As String = "", myCrossJoinDimensionProperty As String = ""
            Dim myloop As Integer

            Try
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"

                mystring &= "SELECT|"
                mystring &= QueryAxisObjects(0).AxisClause & "|"
                mystring &= "ON AXIS(0)|"
                If CPRowQueryHierarchies.Count > 1 Then
                    Dim myqueryfieldsexistence As Integer
                    If MyHeirarchies Is Nothing Then
                        myqueryfieldsexistence = 0
                    ElseIf MyHeirarchies.Count <= 0 Then
                        myqueryfieldsexistence = 0
                    Else
                        myqueryfieldsexistence = 1
                    End If
                    ' The Integer is used as a condition: 1 counts as True and 0 as False.
                    If myqueryfieldsexistence Then

                        mystring &= ",|"


                        If IsNonEmptyDefinedOnRow Then mystring &= "NON EMPTY|"

                        mystring &= "Extract" & "|"
                        mystring &= "(|"
                        mystring &= QueryAxisObjects(1).NoDimensionPropertiesString & "|"

                        myCrossJoinDimensionProperty &= QueryAxisObjects(1).DimensionPropertiesString(True)

                        mystring &= ",|"
                        Dim tempstring As String = ""

                        For myloop = 0 To MyHeirarchies.Count - 1
                            If tempstring <> "" Then tempstring &= ","
                            tempstring &= MyHeirarchies(myloop)
                        Next
                        mystring &= tempstring & "|"

                        mystring &= ")|"
                        If myCrossJoinDimensionProperty <> "" Then mystring &= CommonRoutines.GetDimensionPropertyClause(myCrossJoinDimensionProperty, MyHeirarchies, "")
                        mystring &= "ON AXIS(1)" & "|"

                    End If
                End If


                mystring &= "FROM|"
                mystring &= CubeName & "|"

                'Add the where clause

                If Not String.IsNullOrEmpty(MyFilter) Then
                    Dim myWhere As String = GetWhereMdxCommand(MyFilter)
                    If Not String.IsNullOrEmpty(myWhere) Then
                        mystring &= "WHERE|" & myWhere
                    End If
                Else
                    If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause
                End If

                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            Catch ex As Exception


            End Try
            Return mystring
        End Function

        ''' <summary>
        ''' Column counterpart of GetRowDimensionMdx. Axis 0 becomes Extract(columns,
        ''' MyHeirarchies), with its DIMENSION PROPERTIES following the Extract, and axis 1 is
        ''' copied unchanged through AxisClause. No count check on MyHeirarchies is made here, so an
        ''' empty list gives Extract an empty second argument.
        ''' </summary>
        Public Function GetColumnDimensionMdx(ByRef MyHeirarchies As CPStrings, ByVal MyFilter As String) As String
            Dim mystring As String = "", myDimensionProperty As String = "", myCrossJoinDimensionProperty As String = ""
            Dim myloop As Integer

            Try
                If WithClause <> "" Then mystring &= "WITH|" & WithClause & "|"


                mystring &= "SELECT|"

                If IsNonEmptyDefinedOnColumn Then mystring &= "NON EMPTY|"
                If QueryAxisObjects.Count > 0 Then
                    mystring &= "Extract" & "|"
                    mystring &= "(|"
                    mystring &= QueryAxisObjects(0).NoDimensionPropertiesString & "|"

                    myCrossJoinDimensionProperty &= QueryAxisObjects(0).DimensionPropertiesString(True)

                    mystring &= ",|"
                    Dim tempstring As String = ""

                    For myloop = 0 To MyHeirarchies.Count - 1
                        If tempstring <> "" Then tempstring &= ","
                        tempstring &= MyHeirarchies(myloop)
                    Next
                    mystring &= tempstring & "|"

                    mystring &= ")|"
                    If myCrossJoinDimensionProperty <> "" Then mystring &= CommonRoutines.GetDimensionPropertyClause(myCrossJoinDimensionProperty, MyHeirarchies, "")
                    mystring &= "ON AXIS(0)" & "|"

                End If

                If QueryAxisObjects.Count > 1 Then

                    mystring &= ",|"
                    mystring &= QueryAxisObjects(1).AxisClause & "|"
                    mystring &= "ON AXIS(1)|"
                End If

                mystring &= "FROM|"
                mystring &= CubeName & "|"

                'Add the where clause
                If Not String.IsNullOrEmpty(MyFilter) Then
                    Dim myWhere As String = GetWhereMdxCommand(MyFilter)
                    If Not String.IsNullOrEmpty(myWhere) Then
                        mystring &= "WHERE|" & myWhere
                    End If
                Else
                    If WhereClause <> "" Then mystring &= "WHERE|" & WhereClause
                End If

                mystring = CommonRoutines.OptimizeMdxCommand(mystring)
            Catch ex As Exception

            End Try
            Return mystring
        End Function


        ''' <summary>
        ''' Produces the slicer text, with the result depending on state. With no selected cube or
        ''' no cell set, the filter is returned as given. When the cell set has no filter axis, the
        ''' stored WhereClause is merged with the filter into one tuple. When it has a filter axis,
        ''' the filter is combined with each filter-axis member whose unique name appears in
        ''' WhereClause.
        ''' </summary>
        Public Function GetWhereMdxCommand(Optional ByVal MyIncludeFilter As String = "", Optional ByVal MyIncludeBrackets As Boolean = True) As String
            Dim myStringToReturn As String = String.Empty
            ' Seeded with the filter, so on the filter-axis path the filter becomes the first item
            ' in the list.
            If Not String.IsNullOrEmpty(MyIncludeFilter) Then myStringToReturn &= MyIncludeFilter

            If mvarSelectedCube Is Nothing Then Return myStringToReturn
            If CellSet Is Nothing Then Return myStringToReturn


            If CellSet.FilterAxis Is Nothing Then
                Dim myWhereClause As String = ""
                If WhereClause <> "" Then
                    myWhereClause = Trim(WhereClause)
                    ' Removes every enclosing pair of outer parentheses. For example, "( ([G].[X])
                    ' )" becomes "([G].[X])" after one pass and "[G].[X]" after the next. The
                    ' length check keeps Substring in range.
                    While myWhereClause.StartsWith("(") AndAlso myWhereClause.EndsWith(")")
                        If (myWhereClause.Length > 1) Then myWhereClause = myWhereClause.Substring(1, myWhereClause.Length - 2)
                        myWhereClause = myWhereClause.Trim
                    End While
                    ' With the filter "[P].[Y]" and brackets on, the example above becomes
                    ' "(|[G].[X]|,|[P].[Y]|)|".
                    myWhereClause = "|" & myWhereClause.Trim & "|,|" & MyIncludeFilter & "|"
                    If MyIncludeBrackets Then myWhereClause = "(" & myWhereClause & ")|"
                    Return myWhereClause
                Else : Return myStringToReturn
                End If
            Else
                ' Without any query filters, only the seeded filter text is returned, even though
                ' a filter axis exists.
                If QueryTableFilters Is Nothing Then Return myStringToReturn
                If QueryTableFilters.Count <= 0 Then Return myStringToReturn
                For Each myPosition As Position In CellSet.FilterAxis.Positions
                    For Each myMember As Member In myPosition.Members
                        ' Contains is a case-sensitive substring test on WhereClause, so a member
                        ' matches whenever its unique name appears anywhere in that text.
                        If WhereClause.Contains(myMember.UniqueName) Then
                            ' Items are separated by " ,|".
                            If myStringToReturn <> "" Then myStringToReturn &= " ,|"
                            myStringToReturn &= myMember.UniqueName
                        End If
                    Next
                Next
                If Not String.IsNullOrEmpty(myStringToReturn) Then
                    ' Brackets are added only when something was collected, so an empty result
                    ' stays empty.
                    If MyIncludeBrackets Then myStringToReturn = "(|" & myStringToReturn & "|)|"
                End If
                If myStringToReturn <> "" Then
                    Return myStringToReturn
                Else : Return String.Empty
                End If
            End If
        End Function

        ''' <summary>
        ''' Turns a Double into text with two decimals, no digit grouping and "." as the decimal
        ''' mark, whatever the user's culture. FormatNumber rounds, groups digits and writes
        ''' negatives with a sign rather than parentheses. The grouping marks are then stripped, and
        ''' the culture's decimal separator is replaced. For example, under a culture using "." for
        ''' grouping and "," for decimals, 1234.567 is formatted as "1.234,57", split at position 6
        ''' into "1.234" and ",57", and returned as "1234.57".
        ''' </summary>
        Friend Function GetStringFromDouble(ByVal MyValue As Double) As String
            Dim myDestinationStr, myIntPart, myDecimalPart As String
            myDestinationStr = "" : myIntPart = "" : myDecimalPart = "" : Dim myCounter As Integer = 0

            Try
                myDestinationStr = FormatNumber(MyValue, 2, TriState.True, TriState.False, TriState.True)
                myCounter = InStr(myDestinationStr, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                If myCounter > 0 Then
                    myIntPart = Left(myDestinationStr, myCounter - 1)
                    ' Mid keeps the separator itself, so the decimal part still begins with the
                    ' culture's mark until it is replaced below.
                    myDecimalPart = Mid(myDestinationStr, myCounter)
                    myIntPart = Replace(myIntPart, Application.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
                    myDecimalPart = Replace(myDecimalPart, Application.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                    myDestinationStr = myIntPart & myDecimalPart
                Else
                    ' Text without a decimal separator only has its grouping marks removed.
                    myDestinationStr = Replace(myDestinationStr, System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberGroupSeparator, "")
                End If

            Catch ex As Exception

            End Try
            Return myDestinationStr
        End Function

        Friend Function GetStringFromDouble1(ByVal MyValue As Double) As String
            ' The "R" round-trip format with the invariant culture keeps full precision and uses
            ' "." with no grouping, so 1234.5678 gives "1234.5678". Very large or very small
            ' values can come out in exponent form, such as "1E+20".
            Return MyValue.ToString("R", System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
        End Function

    End Class
End Namespace
