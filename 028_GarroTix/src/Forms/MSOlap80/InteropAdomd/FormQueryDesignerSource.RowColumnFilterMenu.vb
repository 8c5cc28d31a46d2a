' Configures the context menu of a dimension source control for the item the user has selected.
' The flags passed in enable or disable the "add to rows", "add to columns" and "add to filter"
' entries. The same flags set drag and drop on the form's shared row, column and filter data
' sources. The selected item is stored in each entry's Tag, so the click handlers can read it
' later. For members, levels and hierarchies, the "add members" submenu is enabled as well, and
' the rows and columns entries get their dropdown items rebuilt by the matching data source.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource


#Region "Code"

    ''' <summary>
    ''' Ignores its argument and returns True for every type name.
    ''' </summary>
    Private Function AllowFilter(ByVal myTypeFullName As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' MyData is the selected item, and it is never reassigned here. The enable flags decide both
    ''' the menu state and the drag and drop state. The dropdowns are rebuilt only after the Enabled
    ''' values are set, because that rebuild is gated on them.
    ''' </summary>
    Protected Overridable Sub SetRowColumnFilterMenu(ByVal MySender As QueryDesignerDimensionSource, ByVal MyAllowRow As Boolean, ByVal MyAllowColumn As Boolean, ByVal MyAllowFilter As Boolean, ByRef MyData As Object)

        ' The member properties entry is always disabled here, whatever the flags say, and its Tag
        ' is cleared.
        MySender.menuOlapAddToRows.Enabled = MyAllowRow
        MySender.menuOlapAddToColumns.Enabled = MyAllowColumn
        MySender.menuOlapAddToFilter.Enabled = MyAllowFilter
        MySender.menuOlapAddToMemberProperties.Enabled = False
        ' Drag and drop is set on the form-level data sources rather than on the sender. A later
        ' call for another sender therefore overwrites these values for the whole designer.
        RowDataSource.AllowDragDrop = MyAllowRow
        ColumnDataSource.AllowDragDrop = MyAllowColumn
        FilterDataSource.AllowDragDrop = MyAllowFilter
        ' Every Tag receives MyData even when its entry is disabled, so a Tag alone does not show
        ' whether the entry can be used.
        MySender.menuOlapAddToRows.Tag = MyData
        MySender.menuOlapAddToColumns.Tag = MyData
        MySender.menuOlapAddToFilter.Tag = MyData
        MySender.menuOlapAddToMemberProperties.Tag = Nothing

        If MyAllowFilter AndAlso mvarQueryDesigner.Cube.ServerType = OlapServerType.Parallel AndAlso FilterDataSource.DataItems.Count > 0 Then

            If FilterDataSource.IsInnerQueryPresent() AndAlso False Then
                MySender.menuOlapAddToFilter.Enabled = False
                FilterDataSource.AllowDragDrop = False
                MySender.menuOlapAddToFilter.Tag = Nothing
            End If
        End If

        ' The match uses the exact runtime type, so subclasses do not match. For Nothing or any
        ' other type, including calculated members and sets, the "add members" entries are
        ' disabled and their Tag cleared.
        If Not MyData Is Nothing AndAlso MyData.GetType() Is GetType(Member) Then
            ' The parent entry is enabled when any one target is allowed. For example, with only
            ' MyAllowRow set to True, the parent and the Rows child are enabled and Columns and
            ' Filter are disabled, yet all three child Tags still hold MyData.
            MySender.menuOlapAddMembers.Enabled = MyAllowRow OrElse MyAllowColumn OrElse MyAllowFilter
            MySender.menuOlapAddMembersToRows.Enabled = MyAllowRow
            MySender.menuOlapAddMembersToColumns.Enabled = MyAllowColumn
            MySender.menuOlapAddMembersToFilter.Enabled = MyAllowFilter
            MySender.menuOlapAddMembersToRows.Tag = MyData
            MySender.menuOlapAddMembersToColumns.Tag = MyData
            MySender.menuOlapAddMembersToFilter.Tag = MyData
        ElseIf Not MyData Is Nothing AndAlso MyData.GetType() Is GetType(Level) Then
            MySender.menuOlapAddMembers.Enabled = MyAllowRow OrElse MyAllowColumn OrElse MyAllowFilter
            MySender.menuOlapAddMembersToRows.Enabled = MyAllowRow
            MySender.menuOlapAddMembersToColumns.Enabled = MyAllowColumn
            MySender.menuOlapAddMembersToFilter.Enabled = MyAllowFilter
            MySender.menuOlapAddMembersToRows.Tag = MyData
            MySender.menuOlapAddMembersToColumns.Tag = MyData
            MySender.menuOlapAddMembersToFilter.Tag = MyData
        ElseIf Not MyData Is Nothing AndAlso MyData.GetType() Is GetType(Heirarchy) Then
            MySender.menuOlapAddMembers.Enabled = MyAllowRow OrElse MyAllowColumn OrElse MyAllowFilter
            MySender.menuOlapAddMembersToRows.Enabled = MyAllowRow
            MySender.menuOlapAddMembersToColumns.Enabled = MyAllowColumn
            MySender.menuOlapAddMembersToFilter.Enabled = MyAllowFilter
            MySender.menuOlapAddMembersToRows.Tag = MyData
            MySender.menuOlapAddMembersToColumns.Tag = MyData
            MySender.menuOlapAddMembersToFilter.Tag = MyData

        Else
            ' Clearing the Tags here stops a later click from acting on an item left over from an
            ' earlier selection.
            MySender.menuOlapAddMembers.Enabled = False
            MySender.menuOlapAddMembersToRows.Enabled = False
            MySender.menuOlapAddMembersToColumns.Enabled = False
            MySender.menuOlapAddMembersToFilter.Enabled = False
            MySender.menuOlapAddMembersToRows.Tag = Nothing
            MySender.menuOlapAddMembersToColumns.Tag = Nothing
            MySender.menuOlapAddMembersToFilter.Tag = Nothing
        End If

        ' The dropdown is cleared before it is rebuilt, so items from the previous selection never
        ' carry over. If MyData is Nothing or a type not listed below, the entry stays enabled but
        ' its dropdown is left empty.
        If MySender.menuOlapAddToRows.Enabled Then

            MySender.menuOlapAddToRows.DropDownItems.Clear()

            If Not MyData Is Nothing Then

                Select Case MyData.GetType() Is GetType(Member)
                    Case True
                        ' Members, hierarchies, local calculated members and local calculated sets
                        ' all go through the member menu builder. Only a level uses the level
                        ' builder.
                        RowDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, Member), MySender.menuOlapAddToRows)
                    Case Else

                        Select Case MyData.GetType() Is GetType(Heirarchy)
                            Case True
                                RowDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, Heirarchy), MySender.menuOlapAddToRows)
                            Case Else

                                Select Case MyData.GetType() Is GetType(Level)
                                    Case True
                                        RowDataSource.PrepareExtendedLevelMenuExternal(CType(MyData, Level), MySender.menuOlapAddToRows)
                                    Case Else

                                        Select Case MyData.GetType() Is GetType(LocalCalculatedMember)
                                            Case True
                                                RowDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, LocalCalculatedMember), MySender.menuOlapAddToRows)
                                            Case Else

                                                Select Case MyData.GetType() Is GetType(LocalCalculatedSet)
                                                    Case True
                                                        RowDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, LocalCalculatedSet), MySender.menuOlapAddToRows)
                                                End Select

                                        End Select

                                End Select

                        End Select

                End Select

            End If

        End If

        ' This block mirrors the rows block, but it tests hierarchy first. The tests compare exact
        ' types, so at most one branch can match, and the changed order does not change the
        ' result. The filter entry gets no dropdown rebuild in this method.
        If MySender.menuOlapAddToColumns.Enabled Then

            MySender.menuOlapAddToColumns.DropDownItems.Clear()

            If Not MyData Is Nothing Then

                Select Case MyData.GetType() Is GetType(Heirarchy)
                    Case True
                        ColumnDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, Heirarchy), MySender.menuOlapAddToColumns)
                    Case Else

                        Select Case MyData.GetType() Is GetType(Member)
                            Case True
                                ColumnDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, Member), MySender.menuOlapAddToColumns)
                            Case Else

                                Select Case MyData.GetType() Is GetType(Level)
                                    Case True
                                        ' A level gets the level-specific dropdown builder here,
                                        ' just as it does for rows.
                                        ColumnDataSource.PrepareExtendedLevelMenuExternal(CType(MyData, Level), MySender.menuOlapAddToColumns)
                                    Case Else

                                        Select Case MyData.GetType() Is GetType(LocalCalculatedMember)
                                            Case True
                                                ColumnDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, LocalCalculatedMember), MySender.menuOlapAddToColumns)
                                            Case Else

                                                Select Case MyData.GetType() Is GetType(LocalCalculatedSet)
                                                    Case True
                                                        ColumnDataSource.PrepareExtendedMemberMenuExternal(CType(MyData, LocalCalculatedSet), MySender.menuOlapAddToColumns)
                                                End Select

                                        End Select

                                End Select

                        End Select

                End Select

            End If

        End If

    End Sub

#End Region 'Code

End Class
End Namespace
