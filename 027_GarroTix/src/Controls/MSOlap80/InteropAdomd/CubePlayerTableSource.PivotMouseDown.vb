' Handles a mouse-down on a pivot grid header cell by toggling the expand state of the clicked
' OLAP member, then either passing the new state to the designer or rebuilding the pivot query.
' The state is kept in two three-level dictionaries, one for row hierarchies and one for column
' hierarchies. Both are keyed by upper-cased hierarchy, level and member unique names and hold
' "active" or "passive". Each map is read from the style store, else from the class field, else
' seeded with every query hierarchy's All member marked active at its first level. After a click
' each map is written back to the style store and to QueryTableResult. In designer mode the
' clicked hierarchy's state is flattened to a delimited string for DesignerCommandClick; otherwise
' GeneatePivotTableMDX rebuilds the query from the stored maps.
Option Strict Off
Option Explicit On
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports System.Drawing
Imports System.Drawing.Printing
Imports GarroTix.Orion
Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports GrapLib = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports System.Runtime.InteropServices
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Orion.Utility
Imports GarroTix.Orion.Core
Imports System.Security.Permissions


Imports C1.Win.C1Chart.MouseActionEnum
Imports C1.C1Preview
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports GarroTix.Orion.Container


Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle
#Region "Pivot Table"
        ''' <summary>
        ''' A cell in the fixed columns below the fixed rows is a row header and updates the row
        ''' map; any other accepted cell updates the column map. Exits before the first Try leave
        ''' all stored state untouched.
        ''' </summary>
        Public Sub OnPivotMouseDown(row As Integer, col As Integer)
            Dim gridMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim mvarGridRowMemberHeirarchyName As String = ""
            Dim mbolIsDesigner As Boolean
            Dim mvarHierarchyName As String
            Dim mvarGridRowMemberUniqueName As String = ""
            Dim mvarGridRowMemberLevelName As String
            Dim mvarGridRowMemberLevelDepth As Integer
            Dim isRow As Boolean = False


            mvarHierarchyName = ""
            mvarGridRowMemberLevelName = ""
            mvarGridRowMemberLevelDepth = 0


            ' Example: with 1 fixed row and 2 fixed columns, cell (3, 1) is a row header and cell
            ' (0, 4) is not. Cell (0, 0) also counts as a column click, because its row lies
            ' inside the fixed rows.
            If (row >= QueryTableResult.FixedRowCount AndAlso col < QueryTableResult.FixedColumnCount) Then
                isRow = True
            End If

            ' The type test is exact, so only an ADOMD Member in user data is accepted; any other
            ' object, or none, ends the click.
            If GridQueryControl.GetUserData(row, col) IsNot Nothing AndAlso GridQueryControl.GetUserData(row, col).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                gridMember = GridQueryControl.GetUserData(row, col)

                ' A member cell without an image is ignored, so only cells that show an image
                ' react to the click.
                If GridQueryControl.GetCellImage(row, col) Is Nothing Then
                    Return
                End If
            Else
                Return
            End If
            If gridMember Is Nothing Then
                Exit Sub
            End If
            ' The upper-cased forms of the unique name and level name become the member and level
            ' keys of the state maps below.
            mvarGridRowMemberUniqueName = gridMember.UniqueName
            mvarGridRowMemberLevelName = gridMember.LevelName
            mvarGridRowMemberLevelDepth = gridMember.LevelDepth
            ' The level is looked up by the member's LevelName, and its HierarchyUniqueName
            ' becomes the outer map key. If the cube does not resolve the level, the click is
            ' ignored.
            Dim mvarGridRowMemberLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = mvarCurrentCube.LevelFromUniqueName(mvarGridRowMemberLevelName)
            If mvarGridRowMemberLevel Is Nothing Then
                Exit Sub
            End If
            mvarHierarchyName = mvarGridRowMemberLevel.HierarchyUniqueName
            ' Members of the measures hierarchy are never toggled, so clicks on them end here.
            If mvarGridRowMemberLevel.Heirarchy IsNot Nothing AndAlso mvarGridRowMemberLevel.Heirarchy.IsMeasureHierarchy Then

                Exit Sub
            End If
            ' The designer flag is captured once, because each designer branch below clears
            ' IsItDesigner before calling DesignerCommandClick.
            CheckForDesigner()
            mbolIsDesigner = IsItDesigner
            ' yy, zz and dic are the hierarchy, level and member layers of a state map. zz and dic
            ' are reused as cursors while seeding and toggling.
            Dim yy As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
            Dim zz As New Dictionary(Of String, Dictionary(Of String, String))
            Dim dic As New Dictionary(Of String, String)


            Try
                ' The row map comes from the style store first, then from the PivotHrows field,
                ' then from a fresh seed. The store wins when both hold a map.
                If Not IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows") Is Nothing Then
                    yy = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows")
                ElseIf (Not PivotHrows Is Nothing) Then
                    yy = PivotHrows
                Else
                    ' Seeding gives each row hierarchy one entry: its first level keyed to a map
                    ' that holds its All member as "active". For example, hierarchy H with first
                    ' level L and All member A yields H -> L -> A = "active".
                    For Each Heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult.CPRowQueryHierarchies
                        If Not yy.ContainsKey(Heirarchy.UniqueName.ToUpper()) Then
                            zz = New Dictionary(Of String, Dictionary(Of String, String))
                            dic = New Dictionary(Of String, String)
                            dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                            zz.Add(Heirarchy.Levels(0).UniqueName.ToUpper(), dic)
                            yy.Add(Heirarchy.UniqueName.ToUpper(), zz)
                        Else
                            ' When a hierarchy name repeats in the list, the maps last built in
                            ' this loop are extended instead of creating a new entry.
                            If Not zz.ContainsKey(Heirarchy.Levels(0).UniqueName.ToUpper()) Then
                                dic = New Dictionary(Of String, String)
                                dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                                zz.Add(Heirarchy.Levels(0).UniqueName.ToUpper(), dic)
                                yy(Heirarchy.UniqueName.ToUpper()) = zz
                            Else
                                If Not dic.ContainsKey(Heirarchy.Levels(0).UniqueName.ToUpper()) Then
                                    dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                                    zz(Heirarchy.Levels(0).UniqueName.ToUpper()) = dic
                                    yy(Heirarchy.UniqueName.ToUpper()) = zz
                                End If
                            End If
                        End If
                    Next
                    ' The seed is saved at once, so later clicks read it from the store instead of
                    ' seeding again, even when this click was on a column.
                    IQueryTableStyle.SetValue("PivotHrows", yy)
                End If
                ' Only row-header clicks change the row map. A column click still passes through,
                ' so the stored row map and the pivot flag are refreshed too.
                If isRow Then
                    If yy Is Nothing Then
                        Exit Sub
                    End If
                    If yy.ContainsKey(mvarHierarchyName.ToUpper()) Then
                        zz = yy(mvarHierarchyName.ToUpper())
                        If zz.ContainsKey(mvarGridRowMemberLevelName.ToUpper()) Then
                            dic = zz(mvarGridRowMemberLevelName.ToUpper())
                            If dic Is Nothing Then
                                Exit Sub
                            End If
                            ' A member stored as "active" becomes "passive", any other stored
                            ' value becomes "active", and an absent member is added as "active".
                            ' Three clicks on one member go absent -> active -> passive -> active.
                            If dic.ContainsKey(mvarGridRowMemberUniqueName.ToUpper()) Then
                                If dic(mvarGridRowMemberUniqueName.ToUpper()) = "active" Then
                                    dic(mvarGridRowMemberUniqueName.ToUpper()) = "passive"
                                Else
                                    dic(mvarGridRowMemberUniqueName.ToUpper()) = "active"
                                End If
                            Else
                                dic(mvarGridRowMemberUniqueName.ToUpper()) = "active"
                            End If
                        Else
                            ' A level not yet in the hierarchy gets a new map holding only the
                            ' clicked member as active.
                            dic = New Dictionary(Of String, String)
                            dic.Add(mvarGridRowMemberUniqueName.ToUpper(), "active")
                            zz.Add(mvarGridRowMemberLevelName.ToUpper(), dic)
                        End If
                    Else
                        ' A hierarchy not yet in the map gets an entry with only the clicked
                        ' member at its level, without the All member that seeding adds.
                        zz = New Dictionary(Of String, Dictionary(Of String, String))
                        dic = New Dictionary(Of String, String)
                        dic.Add(mvarGridRowMemberUniqueName.ToUpper(), "active")
                    End If
                    If dic Is Nothing Then
                        Exit Sub
                    End If
                    ' These writes attach the maps built for a new hierarchy; for existing entries
                    ' they reassign the same objects.
                    zz(mvarGridRowMemberLevelName.ToUpper()) = dic
                    yy(mvarHierarchyName.ToUpper()) = zz
                End If

                ' The clicked cell, the row map and the pivot flag go to both the style store and
                ' QueryTableResult, keeping the two in step.
                IQueryTableStyle.SetValue("PivotLastClickRow", row)
                IQueryTableStyle.SetValue("PivotLastClickColumn", col)
                IQueryTableStyle.SetValue("PivotHrows", yy)
                IQueryTableStyle.SetValue("IsPivotTable", True)
                QueryTableResult.IsPivotTable = True
                QueryTableResult.PivotHrows = yy
                ' For a row click in designer mode, only the clicked hierarchy's levels are
                ' serialized. The method then returns without touching the column map or
                ' regenerating MDX.
                If isRow And mbolIsDesigner Then
                    Dim userMemberMDX As String = ""
                    Dim zz1 As New Dictionary(Of String, Dictionary(Of String, String))
                    Dim dic1 As New Dictionary(Of String, String)
                    zz1 = yy(mvarHierarchyName.ToUpper())
                    Dim cell As Integer
                    Dim mdxstring As String
                    For Each kvp As KeyValuePair(Of String, Dictionary(Of String, String)) In zz1
                        cell = 0
                        mdxstring = ""
                        ' Each level is written as its key, "||MS€MS||", its member entries, then
                        ' "||L€L||".
                        userMemberMDX = userMemberMDX + (kvp.Key + ("||MS€MS||"))
                        For Each kvp1 As KeyValuePair(Of String, String) In kvp.Value
                            ' Each member entry is written as its key, "||status€||", its state,
                            ' then "||M€M||".
                            mdxstring = mdxstring + (kvp1.Key + ("||status€||" + (kvp1.Value + "||M€M||")))
                            cell = 0
                        Next
                        ' "||M€M||" is seven characters, so this drops the separator after the
                        ' last member. One active member M gives "M||status€||active", and its
                        ' level L becomes "L||MS€MS||M||status€||active||L€L||".
                        If mdxstring.Length > 7 Then
                            mdxstring = mdxstring.Substring(0, mdxstring.Length - 7)
                        End If
                        userMemberMDX = userMemberMDX + (mdxstring + ("||L€L||"))
                    Next


                    If mbolIsDesigner Then
                        Try
                            ' IsItDesigner is cleared before the call, while mbolIsDesigner keeps
                            ' the earlier value. Errors from the call go to E, and the method
                            ' still returns.
                            IsItDesigner = False
                            DesignerCommandClick(Me, Nothing, "PivotExpandRows", False, mvarHierarchyName, Nothing, "", userMemberMDX, Nothing, Nothing)
                        Catch exx As Exception
                            E(exx)
                        End Try
                        Return
                    End If
                End If
            Catch ex As Exception
                ' A failure in the row stage is reported and stops the method, so the column stage
                ' and MDX regeneration are skipped.
                E(ex)
                Return
            End Try
            ' Fresh maps ensure that seeding the column map does not extend the row maps still
            ' held in yy, zz and dic.
            yy = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
            zz = New Dictionary(Of String, Dictionary(Of String, String))
            dic = New Dictionary(Of String, String)
            Try

                ' The column map uses the same source order and seeding as rows, with the
                ' PivotHcolumns key and field and the column query hierarchies.
                If Not IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns") Is Nothing Then
                    yy = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns")
                ElseIf Not PivotHcolumns Is Nothing Then
                    yy = PivotHcolumns
                Else
                    For Each Heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In QueryTableResult.CPColumnQueryHierarchies
                        If Not yy.ContainsKey(Heirarchy.UniqueName.ToUpper()) Then
                            zz = New Dictionary(Of String, Dictionary(Of String, String))
                            dic = New Dictionary(Of String, String)
                            dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                            zz.Add(Heirarchy.Levels(0).UniqueName.ToUpper(), dic)
                            yy.Add(Heirarchy.UniqueName.ToUpper(), zz)
                        Else
                            If Not zz.ContainsKey(Heirarchy.Levels(0).UniqueName.ToUpper()) Then
                                dic = New Dictionary(Of String, String)
                                dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                                zz.Add(Heirarchy.Levels(0).UniqueName.ToUpper(), dic)
                                yy(Heirarchy.UniqueName.ToUpper()) = zz
                            Else
                                If Not dic.ContainsKey(Heirarchy.Levels(0).UniqueName.ToUpper()) Then
                                    dic.Add(Heirarchy.AllMember.ToUpper(), "active")
                                    zz(Heirarchy.Levels(0).UniqueName.ToUpper()) = dic
                                    yy(Heirarchy.UniqueName.ToUpper()) = zz
                                End If
                            End If
                        End If
                    Next
                    IQueryTableStyle.SetValue("PivotHcolumns", yy)
                End If

                ' Column clicks follow the same toggle rules as rows: "active" becomes "passive",
                ' and any other value, or an absent member, becomes "active".
                If Not isRow Then
                    If yy Is Nothing Then
                        Exit Sub
                    End If
                    If yy.ContainsKey(mvarHierarchyName.ToUpper()) Then
                        zz = yy(mvarHierarchyName.ToUpper())
                        If zz.ContainsKey(mvarGridRowMemberLevelName.ToUpper()) Then
                            dic = zz(mvarGridRowMemberLevelName.ToUpper())
                            If dic Is Nothing Then
                                Exit Sub
                            End If
                            If dic.ContainsKey(mvarGridRowMemberUniqueName.ToUpper()) Then
                                If dic(mvarGridRowMemberUniqueName.ToUpper()) = "active" Then
                                    dic(mvarGridRowMemberUniqueName.ToUpper()) = "passive"
                                Else
                                    dic(mvarGridRowMemberUniqueName.ToUpper()) = "active"
                                End If
                            Else
                                dic(mvarGridRowMemberUniqueName.ToUpper()) = "active"
                            End If
                        Else
                            dic = New Dictionary(Of String, String)
                            dic.Add(mvarGridRowMemberUniqueName.ToUpper(), "active")
                            zz.Add(mvarGridRowMemberLevelName.ToUpper(), dic)
                        End If
                    Else
                        zz = New Dictionary(Of String, Dictionary(Of String, String))
                        dic = New Dictionary(Of String, String)
                        dic.Add(mvarGridRowMemberUniqueName.ToUpper(), "active")
                    End If
                    If dic Is Nothing Then
                        Exit Sub
                    End If
                    zz(mvarGridRowMemberLevelName.ToUpper()) = dic
                    yy(mvarHierarchyName.ToUpper()) = zz
                End If

                ' As in the row stage, the column map is stored even after a row click. A
                ' non-designer row click therefore refreshes both maps before regeneration.
                IQueryTableStyle.SetValue("PivotLastClickRow", row)
                IQueryTableStyle.SetValue("PivotLastClickColumn", col)
                IQueryTableStyle.SetValue("PivotHcolumns", yy)
                IQueryTableStyle.SetValue("IsPivotTable", True)
                QueryTableResult.IsPivotTable = True
                QueryTableResult.PivotHcolumns = yy
                ' For a column click in designer mode, the same serialized format is sent under
                ' the "PivotExpandCols" command.
                If Not isRow And mbolIsDesigner Then
                    Dim userMemberMDX As String = ""
                    Dim zz1 As New Dictionary(Of String, Dictionary(Of String, String))
                    Dim dic1 As New Dictionary(Of String, String)
                    zz1 = yy(mvarHierarchyName.ToUpper())
                    Dim cell As Integer
                    Dim mdxstring As String
                    For Each kvp As KeyValuePair(Of String, Dictionary(Of String, String)) In zz1
                        cell = 0
                        mdxstring = ""
                        userMemberMDX = userMemberMDX + (kvp.Key + ("||MS€MS||"))
                        For Each kvp1 As KeyValuePair(Of String, String) In kvp.Value
                            mdxstring = mdxstring + (kvp1.Key + ("||status€||" + (kvp1.Value + "||M€M||")))
                            cell = 0
                        Next
                        If mdxstring.Length > 7 Then
                            mdxstring = mdxstring.Substring(0, mdxstring.Length - 7)
                        End If
                        userMemberMDX = userMemberMDX + (mdxstring + ("||L€L||"))
                    Next


                    If mbolIsDesigner Then
                        Try
                            IsItDesigner = False
                            DesignerCommandClick(Me, Nothing, "PivotExpandCols", False, mvarHierarchyName, Nothing, "", userMemberMDX, Nothing, Nothing)
                        Catch exx As Exception
                            E(exx)
                        End Try
                        Return
                    End If
                End If
            Catch ex As Exception
                ' A failure here is reported and skips regeneration, though the row map stored
                ' earlier stays in place.
                E(ex)
                Return
            End Try
            ' Reached outside designer mode.
            GeneatePivotTableMDX()
            ' This flag is cleared only after regeneration; designer returns and error returns
            ' leave it as it was.
            clickToExpandColapse = False


        End Sub


#End Region

    End Class
End Namespace
