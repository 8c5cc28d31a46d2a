' Rebuilds the ribbon's organize-members menu from the current QueryResult. It clears the menu,
' then adds one button for each hierarchy on the columns axis, followed by one for each hierarchy
' on the rows axis, in collection order. Each button stores its hierarchy in Tag and is wired to
' OnMenuOrganizeMembers, so the click handler can read the hierarchy back from the clicked button.
' Hierarchies that stand for a whole dimension are labelled with the dimension name and get an
' icon chosen from the dimension's flags. Other hierarchies are labelled with their unique name,
' brackets removed, and get an icon chosen from server type and hierarchy origin.
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable

Imports C1.Win.C1Ribbon

Imports GarroTix
Imports GarroTix.Utility
Imports GarroTix.Utility.ErrorHandling
Imports GarroTix.Utility.Forms
Imports GarroTix.Utility.Forms.Controls
Imports GarroTix.Utility.Tooltips
Imports GarroTix.Forms.MSOlap80.Tooltips

Imports GarroTix.Forms.MSOlap80.DimensionTree
Imports GarroTix.Forms.MSOlap80.DockingManager

Imports GarroTix.Controls.ControlBase.DocumentBase

Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Forms.MSOlap80.CubePlayerResizeBar
Imports GarroTix.Forms.MSOlap80.DimensionTree.Forms
Imports GarroTix.Forms.MSOlap80.CubesPlayer.Forms
Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

Imports GarroTix.Controls.ControlBase

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants

Imports GarroTix.CommonDefinitions
Imports GarroTix.CommonDefinitions.ErrorInfo

Imports C1.C1Excel

Imports GarroTix.CubesPlayerOLAP.Constants

Imports Microsoft.ReportingServices.RdlExpressions.ExpressionHostObjectModel

Imports GarroTix.ReportingServices

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Core.Output
Imports GarroTix.Orion.Data
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.UI

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
        Implements GarroTix.Orion.Applications.IApplication
        Implements GarroTix.Orion.Core.IParticle

        ''' <summary>
        ''' The menu is cleared first so that every early return below leaves an empty menu, not
        ''' buttons tied to hierarchies from an earlier query result.
        ''' </summary>
        Private Sub PrepareOrganizeMembersMenus()
            Me.MenuTableOrganizeMembers.Items.Clear()

            ' If there is no query result, or the column list is missing or empty, the method
            ' returns with the menu empty and never looks at the row hierarchies.
            If Object.Equals(QueryResult, Nothing) Then
                Return
            End If

            If Object.Equals(QueryResult.CPColumnQueryHierarchies, Nothing) Then
                Return
            End If

            If QueryResult.CPColumnQueryHierarchies.Count <= 0 Then
                Return
            End If

            ' item, MemberMenuItem and strItemName are shared by both loops and carry over between
            ' iterations.
            Dim item As Server.Heirarchy
            Dim MemberMenuItem As C1.Win.C1Ribbon.RibbonButton
            Dim strItemName As String = ""

            For Each item In QueryResult.CPColumnQueryHierarchies

                ' MemberMenuItem is reset on each iteration so the Nothing check at the end adds
                ' only a button built for the current hierarchy.
                MemberMenuItem = Nothing

                ' When a hierarchy's unique name matches its dimension's, for example "[Product]"
                ' against "[Product]", it is treated as the dimension itself and labelled with the
                ' dimension's display Name.
                If item.UniqueName.Equals(item.Dimension.UniqueName) Then
                    ' ndt is True, so each Select Case below works as an If on a Boolean flag: the
                    ' first Case runs when the flag is True, and Case Else runs otherwise.
                    Dim ndt As Boolean = True
                    ' The flags are tested in order: standard, then time, then measure. The first
                    ' True flag picks the icon, so a dimension flagged both standard and time gets
                    ' image 6. A dimension with none of the three flags also gets image 6.
                    Select Case item.Dimension.IsStandardDimension
                        Case ndt
                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(6))

                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                        Case Else
                            Select Case item.Dimension.IsTimeDimension
                                Case ndt
                                    MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(9))

                                    AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                Case Else
                                    Select Case item.Dimension.IsMeasureDimension
                                        Case ndt
                                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(10))

                                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                        Case Else
                                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(6))

                                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                    End Select
                            End Select
                    End Select
                Else

                    ' strItemName still holds the previous iteration's value until it is
                    ' reassigned from the unique name just below.
                    strItemName = ""

                    strItemName = item.UniqueName

                    ' Replace removes every occurrence of each bracket character, so
                    ' "[Time].[Fiscal]" becomes "Time.Fiscal". Brackets inside a name part are
                    ' removed as well.
                    strItemName = Replace(strItemName, "[", "")
                    strItemName = Replace(strItemName, "]", "")

                    ' HierarchyOrigin is checked only for relational-server hierarchies. Every
                    ' other server type gets image 11 whatever its origin.
                    If item.ServerType = Server.OlapServerType.Relational Then
                        Select Case item.HierarchyOrigin
                            Case Server.HierarchyOriginEnum.UserDefined
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(48))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            Case Server.HierarchyOriginEnum.AttributeOrNamedSet
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(47))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            ' NotSet and any origin not listed here share image 46.
                            Case Server.HierarchyOriginEnum.NotSet
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(46))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            Case Else
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(46))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                        End Select
                    Else
                        MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(11))

                        AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                    End If
                End If

                ' Tag holds the hierarchy object itself, which is how OnMenuOrganizeMembers knows
                ' which hierarchy the clicked button stands for.
                If Not Object.Equals(MemberMenuItem, Nothing) Then
                    MemberMenuItem.Tag = item
                    Me.MenuTableOrganizeMembers.Items.Add(MemberMenuItem)
                End If
            Next

            ' The row pass runs only after the column pass. A missing or empty row list ends the
            ' method and leaves the column buttons in place.
            If Object.Equals(QueryResult.CPRowQueryHierarchies, Nothing) Then
                Return
            End If

            If QueryResult.CPRowQueryHierarchies.Count <= 0 Then
                Return
            End If

            ' The same labelling and icon rules as the column pass apply here. A hierarchy found
            ' in both collections therefore gets a button in each pass.
            For Each item In QueryResult.CPRowQueryHierarchies

                MemberMenuItem = Nothing

                ' As in the column pass, a matching dimension unique name means the button uses
                ' the dimension's display Name, not the hierarchy's unique name.
                If item.UniqueName.Equals(item.Dimension.UniqueName) Then

                    Dim ndt As Boolean = True
                    ' The standard, time and measure flags are again tested in that order, and
                    ' image 6 is both the standard icon and the fallback.
                    Select Case item.Dimension.IsStandardDimension
                        Case ndt
                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(6))

                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                        Case Else
                            Select Case item.Dimension.IsTimeDimension
                                Case ndt
                                    MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(9))

                                    AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                Case Else
                                    Select Case item.Dimension.IsMeasureDimension
                                        Case ndt

                                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(10))

                                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                        Case Else
                                            MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(item.Dimension.Name, ImageList16Olap.Images(6))

                                            AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                                    End Select
                            End Select
                    End Select
                Else

                    strItemName = ""

                    strItemName = item.UniqueName

                    ' These steps give the same bracket-free label as the column pass, so a
                    ' hierarchy looks the same in either part of the menu.
                    strItemName = Replace(strItemName, "[", "")
                    strItemName = Replace(strItemName, "]", "")

                    ' The relational-origin mapping matches the column pass: user-defined gets 48,
                    ' attribute or named set gets 47, and anything else gets 46.
                    If item.ServerType = Server.OlapServerType.Relational Then
                        Select Case item.HierarchyOrigin
                            Case Server.HierarchyOriginEnum.UserDefined
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(48))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            Case Server.HierarchyOriginEnum.AttributeOrNamedSet
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(47))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            Case Server.HierarchyOriginEnum.NotSet
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(46))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                            Case Else
                                MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(46))

                                AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                        End Select
                    Else
                        MemberMenuItem = New C1.Win.C1Ribbon.RibbonButton(strItemName, ImageList16Olap.Images(11))

                        AddHandler MemberMenuItem.Click, AddressOf OnMenuOrganizeMembers
                    End If
                End If

                ' Row buttons are appended after all column buttons, so the menu lists the column
                ' hierarchies first.
                If Not Object.Equals(MemberMenuItem, Nothing) Then
                    MemberMenuItem.Tag = item
                    Me.MenuTableOrganizeMembers.Items.Add(MemberMenuItem)
                End If
            Next
        End Sub

    End Class
End Namespace
