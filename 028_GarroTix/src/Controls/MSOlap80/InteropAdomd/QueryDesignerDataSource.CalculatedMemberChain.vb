' Folds the rows of a ListView onto a starting calculated member, nesting a new math CPMember
' around the previous result for each row it processes. The exact runtime type of a row's Tag
' selects a CPMember factory (CreateLevel, CreateCPRangeMember, CreateCPTimeMember,
' CreateCPMemberLCM or CreateCPSet), and for most kinds CreateCPMemberAggregate then wraps the
' result before it becomes the added side of the new link. Only myCPmember carries a result from
' one row to the next, so row order fixes nesting depth, and the last processed row ends up
' outermost. The enclosing class supplies IsAllMember, and the imported aliases supply the period
' option enum that range and time rows are tested against.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports SP_MenuItem = GarroTix.Connectors.MSOlap80.Common.Menu.SP_MenuItem

Imports Time_Range = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember
Imports CPOptions_Periods = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod.CPOption


Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd


Partial Public Class QueryDesignerDataSource

    Inherits AdomdControlBase.BaseToolBarListView

#Region "internal declerations"

#End Region

#Region "private methods"

    ''' <summary>
    ''' Builds a chain of math calculated members, one link per row of Lview. Each link combines the
    ''' result so far (the base) with the object in that row's Tag (the added operand). The caption,
    ''' format string, solve order and operator are applied to every link, not just the last one.
    ''' </summary>
    Private Function ReturnCPmember( _
    ByVal Lview As ListView, _
    ByVal myCPmember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember, _
    ByVal myMemberName As String, _
    ByVal myFormatString As String, _
    ByVal mySolveOrder As String, _
    ByVal myOperator As String _
    ) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember

        ' Lview must hold at least one row whose Tag has one of the exact types tested below, or
        ' the function returns Nothing.
        Dim myCPmemberAggregate As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        ' Reused across rows. Each case that reads this, or myCPmemberAggregate, writes it first,
        ' so a value left over from an earlier row never reaches a later link.
        Dim myChildCPMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        Dim myOldOption As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption
        ' Assigned as soon as a link is constructed, before any of its properties are set, so
        ' whatever it holds when the loop stops is what the function returns.
        Dim newCPmember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = Nothing
        Dim memberType As String = ".Members"
        If Me.IsAllMember Then memberType = ".AllMembers"

        ' Every link gets the math option, whatever kind of object was added.
        myOldOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_CALCULATED_MATH

        ' Any exception is swallowed. The function then returns the last link completed before the
        ' failure, or Nothing if none was finished.
        Try

            ' Starts at -1 so the first pass through the loop sees index 0.
            Dim listIndex As Integer = -1

            ' Rows are visited in list order, so moving a row changes which link it ends up nested
            ' inside.
            For Each lviItem As System.Windows.Forms.ListViewItem In Lview.Items
                listIndex += 1
                ' With two or more rows the first row is skipped. With exactly one row, that row
                ' is combined with myCPmember. For rows [X, A, B], only A and B become links.
                If listIndex = 0 AndAlso Lview.Items.Count > 1 Then
                    Continue For
                End If

                ' Cases compare the exact runtime type with Is, so a Tag whose type derives from
                ' one of these types matches no case and is ignored. A row whose Tag is Nothing
                ' throws here, and the catch ends the loop.
                Select Case True

                    ' A plain member is used directly as the added operand, without an aggregate
                    ' around it.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

                        ' The constructor receives the current myCPmember, so each new link is
                        ' built on the previous link's result rather than on the original
                        ' argument.
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        ' The casts on newCPmember change nothing, since it is already declared as
                        ' CPMember. Unlike most other cases, this branch never sets
                        ' MCPBaseElement, so only the base caption, unique name and expression
                        ' describe the previous link.
                        DirectCast(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        ' The solve order is passed on as the string the caller supplied.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        ' The base fields must be read before myCPmember is reassigned below.
                        ' Otherwise a link would describe itself as its own base.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        ' The casts go up to BaseOlapElement for Caption and to BaseObject for
                        ' UniqueName. All three added values are read from the row's own Member.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = DirectCast(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement).Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = DirectCast(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = (DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)).WithMemberExpression

                        ' Chaining step. With rows [X, A, B], the link for A wraps the caller's
                        ' member, the link for B wraps the A link, and the B link is returned.
                        myCPmember = newCPmember

                    ' Select Case True takes the first case that is true. Because each case tests
                    ' one exact type, at most one case can match a given Tag.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)

                        ' The level is expanded using this panel's IsAllMember. The new link takes
                        ' IsAllMember from the current myCPmember instead.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateLevel(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level), Me.IsAllMember)
                        ' A level contributes the aggregate built over its members, not the level
                        ' itself.
                        myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)

                        ' The constructor reads Parent, IsAllMember and IsShortName from the
                        ' previous link, not from the caller's original member.
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        ' The previous link is kept as the base element in addition to its
                        ' caption, unique name and expression.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        ' All three added fields come from the aggregate, so nothing of the
                        ' level's own caption or unique name is stored on the link.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember

                    ' Because the test is on the exact type, a CPLevel never falls into the Level
                    ' case above, whatever the relation between the two types.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)

                        ' A CPLevel is handled the same way as a Level: expanded, then aggregated.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateLevel(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel), Me.IsAllMember)
                        ' The result depends only on the row and this panel's IsAllMember, not on
                        ' the link built so far.
                        myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)

                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember

                    ' Range rows go through CreateCPRangeMember, then either keep that result or
                    ' wrap it, depending on the test below.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)

                        Dim name As String = CheckAndReturnWithName("")

                        ' The range is turned into a member first. Whether it is then aggregated
                        ' depends on its DefaultAction.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPRangeMember(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember))

                        ' A range whose DefaultAction is CurrentMemberColl is used as it is. Any
                        ' other action wraps it in an aggregate.
                        If (DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)).DefaultAction <> CPOptions_Periods.CurrentMemberColl Then
                            ' Example: with any DefaultAction other than CurrentMemberColl,
                            ' MathAddedMemberUniqueName becomes the aggregate's UniqueName. With
                            ' CurrentMemberColl it becomes the range CP member's own UniqueName.
                            myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)
                        Else
                            myCPmemberAggregate = myChildCPMember
                        End If

                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        ' From a link built in this case, MCPBaseElement leads to the very object
                        ' the link was built on. Walking it back stops at the first link that came
                        ' from the Member case or from the plain CPMember branch, since neither
                        ' sets it.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember

                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)

                        ' A time member follows the same DefaultAction rule as a range.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPTimeMember(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember))
                        ' CPOptions_Periods is the imported alias for CPParallelPeriod.CPOption,
                        ' so range and time rows are tested against the same enum value.
                        If (DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)).DefaultAction <> CPOptions_Periods.CurrentMemberColl Then
                            myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)
                        Else
                            ' Example: rows [X, L (a Level), T (a TimeMember whose DefaultAction
                            ' is CurrentMemberColl)]. The first link has the caller's member as
                            ' base and the aggregate of L's expanded level as added operand. The
                            ' second link has the first link as base and T's CP time member itself
                            ' as added operand, and the second link is returned.
                            myCPmemberAggregate = myChildCPMember
                        End If
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        ' The added fields here are taken from myCPmemberAggregate, as for a range.
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember

                    ' Only a Tag whose type is exactly CPMember reaches this case. Subclasses fall
                    ' through to no case.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)

                        ' This is the only case where the row's object can itself become the added
                        ' operand, with no conversion.
                        myChildCPMember = DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)

                        ' Calculated members with one of these options are set- or tuple-like, so
                        ' they are aggregated before use. Any other option uses the member's own
                        ' caption, unique name and expression.
                        If ( _
                        myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_NONE _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_NONE _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_DRILL_DOWN_LEVEL _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_TUPLE _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_COLL _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_DRILL_DOWN_MEMBER _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_CROSS_JOIN _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_UNION _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_INTERSECT _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_EXCEPT _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_SET_FILTER _
                        Or myChildCPMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CP_MEMBER_PARALLEL_PERIOD _
                        ) Then

                            Dim name As String = CheckAndReturnWithName("")

                            ' The aggregate, not myChildCPMember, supplies the added operand for
                            ' the listed options.
                            myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)

                            ' For the listed options, the link has the same shape as the level and
                            ' set cases: base fields from the previous link and added fields from
                            ' the aggregate.
                            newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                            myCPmember = newCPmember

                        Else

                            ' This link is built on the current myCPmember like the others, with
                            ' the added fields read straight from the Tag.
                            newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                            ' Example: a link returned earlier by this function has exact type
                            ' CPMember and option CP_MEMBER_CALCULATED_MATH. That option is not in
                            ' the list above, so putting such a link in a row reaches this branch,
                            ' and its own fields become the added operand.
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).Caption
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).UniqueName
                            CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).WithMemberExpression

                            ' This branch, like the Member case, leaves MCPBaseElement unset on
                            ' the new link.
                            myCPmember = newCPmember

                        End If

                    ' A local calculated member is always aggregated, whatever its content, unlike
                    ' a CPMember row, whose option is checked first.
                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)

                        ' A local calculated member is first converted into a CPMember, then
                        ' aggregated.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberLCM(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))
                        myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember


                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)

                        ' A local calculated set is converted with this panel's IsAllMember, then
                        ' aggregated into a single added operand.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPSet(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet), Me.IsAllMember, Nothing)
                        ' Set rows, like level and local calculated member rows, always pass
                        ' through CreateCPMemberAggregate. Only Member rows, CPMember rows with
                        ' unlisted options, and range or time rows with CurrentMemberColl skip it.
                        myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        myCPmember = newCPmember

                    Case lviItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)

                        ' A named set follows the same path as a local calculated set.
                        myChildCPMember = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPSet(DirectCast(lviItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet), Me.IsAllMember, Nothing)
                        myCPmemberAggregate = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CreateCPMemberAggregate(myChildCPMember)
                        ' The previous link is read here, before the reassignment at the end of
                        ' this case, just as in the other cases.
                        newCPmember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember(myCPmember.Parent, myCPmember, myCPmember.IsAllMember, myCPmember.IsShortName)
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).CPMemberOption = myOldOption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathSolveOrder = mySolveOrder
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MCPBaseElement = myCPmember
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathCaptionByUser = myMemberName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathFormatStringByUser = myFormatString
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathOperationType = myOperator

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberCaption = myCPmember.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberUniqueName = myCPmember.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathBaseMemberWithExpression = myCPmember.WithMemberExpression

                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberCaption = myCPmemberAggregate.Caption
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberUniqueName = myCPmemberAggregate.UniqueName
                        CType(newCPmember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).MathAddedMemberWithExpression = myCPmemberAggregate.WithMemberExpression

                        ' After the last processed row, myCPmember and newCPmember point to the
                        ' same link, and that link is what the function returns.
                        myCPmember = newCPmember

                End Select
            Next lviItem

        Catch ex As Exception

        End Try

        ' Returns the last link built, or Nothing when no link was completed: an empty list, only
        ' unmatched Tag types, or a failure before the first link. myCPmember is not returned, so
        ' a caller never gets back the member it passed in.
        Return newCPmember

    End Function

#End Region


End Class
End Namespace
