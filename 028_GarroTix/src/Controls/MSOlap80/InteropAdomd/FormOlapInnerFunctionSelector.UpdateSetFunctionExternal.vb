' Rebuilds the parameter list of the shared parser function object, mvarParserFunction, from the
' dialog's current state, according to which entry is selected in ComboBoxFunction. Each Select
' Case branch creates one or two CPInnerFunctionParameter objects, fills their expression, members
' expression, operator and numeric fields from the form's properties and controls, and appends
' them. The filter and membership branches build MDX fragments such as NOT ( h.CurrentMember IS m
' OR ... ) by resolving each pipe-separated member unique name through mvarCube. The drill-down
' branches also write the opening of an MDX expression into FunctionExpression, paired with the
' closing text stored in the parameter. The old parameters are cleared first, so the list reflects
' only the latest call.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class FormOlapInnerFunctionSelector
        Inherits Forms.FormBase.DialogPopupBaseNoTab


        Private Sub UpdateSetFunction_External()
            ' Empty by default, so when mvarHierarchy is Nothing the item branch (Case 11)
            ' produces just ".CurrentMember.Name" with no hierarchy in front of it.
            Dim mvarCurrentHierarchy As String = ""

            If Not mvarHierarchy Is Nothing Then
                mvarCurrentHierarchy = mvarHierarchy
            End If

            ' With no selection the method returns before anything is cleared. FunctionIsLocal,
            ' the existing parameters and WithExpression keep their previous values.
            If Me.ComboBoxFunction.SelectedIndex < 0 Then
                Exit Sub
            End If

            ' Every path that gets past the selection guard marks the function as not local,
            ' whichever case follows.
            mvarParserFunction.FunctionIsLocal = False

            ' Clearing here means each call replaces the list instead of adding to it. When
            ' FunctionParameters is Nothing, or already empty, the clear is skipped.
            If Not mvarParserFunction.FunctionParameters Is Nothing Then
                If mvarParserFunction.FunctionParameters.Count > 0 Then
                    mvarParserFunction.FunctionParameters.Clear()
                End If
            End If

            ' Cases are matched by value, not by position, so the order of the Case blocks does
            ' not matter. Indices 15, 16 and anything above 22 match no Case. For those, only the
            ' FunctionIsLocal flag, the clearing and the WithExpression copy take effect.
            Select Case Me.ComboBoxFunction.SelectedIndex
                ' Cases 0 through 5 each add one parameter built in the same way: the form's
                ' ParameterExpression and ParameterMembersExpression copied as-is, plus
                ' GetFunctionValue(). The resulting list is therefore identical for these six
                ' indices. Nothing in this method stores which index was chosen.
                Case 0
                    'unchecked
                    Dim mvarParameterFunctionUnchecked As New CPInnerFunctionParameter
                    With mvarParameterFunctionUnchecked
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionUnchecked)
                Case 1
                    'checked
                    Dim mvarParameterFunctionChecked As New CPInnerFunctionParameter
                    With mvarParameterFunctionChecked
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionChecked)
                Case 2
                    'null 
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                Case 3
                    'null 
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                Case 4
                    'null 
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                Case 5
                    'null 
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                ' Cases 6, 7 and 22 set only the numeric value. The parameter's expression,
                ' members and operator fields keep whatever the CPInnerFunctionParameter
                ' constructor gives them.
                Case 6
                    'null
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                Case 7
                    'null
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                ' Placed after Case 7 but matched purely by value, so selecting index 22 lands
                ' here.
                Case 22
                    'null
                    Dim mvarParameterFunctionNull As New CPInnerFunctionParameter

                    With mvarParameterFunctionNull
                        .ParameterValueNumeric = GetFunctionValue()
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionNull)
                ' Produces two parameters in a fixed order. The first carries the set expression
                ' with the Order_CP operator. The second carries the REMOVE_CP operator and the
                ' sort keyword, so consumers see the expression before the direction.
                Case 8
                    'order
                    Dim mvarParameterFunctionOrder As New CPInnerFunctionParameter

                    ' Both order parameters use the NONE_CP connector and start with an empty
                    ' ParameterValueExpression. The second one gets its keyword from the
                    ' checkboxes below.
                    With mvarParameterFunctionOrder
                        .ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.NONE_CP
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.Order_CP
                        .ParameterValueExpression = ""
                    End With
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionOrder)

                    ' Reassigning the variable does not affect the first parameter. The list
                    ' already holds a reference to that object, and this New creates a separate
                    ' one.
                    mvarParameterFunctionOrder = New CPInnerFunctionParameter
                    With mvarParameterFunctionOrder
                        .ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.NONE_CP
                        .ParameterValueExpression = ""
                        .ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.REMOVE_CP
                    End With
                    ' Maps the two checkboxes to an MDX Order flag. Ascending and Hierarchy both
                    ' checked gives ASC; Ascending only gives BASC; Hierarchy only gives DESC;
                    ' neither gives BDESC. ASC and DESC keep the hierarchy, while BASC and BDESC
                    ' break it.
                    If Me.checkAscending.CheckState = CheckState.Checked Then
                        If Me.checkHierarchy.CheckState = CheckState.Checked Then
                            mvarParameterFunctionOrder.ParameterValueExpression = "ASC"
                        Else
                            mvarParameterFunctionOrder.ParameterValueExpression = "BASC"
                        End If
                    Else
                        If Me.checkHierarchy.CheckState = CheckState.Checked Then
                            mvarParameterFunctionOrder.ParameterValueExpression = "DESC"
                        Else
                            mvarParameterFunctionOrder.ParameterValueExpression = "BDESC"
                        End If
                    End If
                    mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionOrder)
                ' The condition combo picks the filter style. Its index is shifted by one, so
                ' indices 6, 7 and 8 become operators 7, 8 and 9 and take the special branches
                ' below. Every other index takes the plain copy in the final Else.
                Case 9
                    'filter
                    Dim mvarParameterFunctionFilter As New CPInnerFunctionParameter

                    With mvarParameterFunctionFilter
                        ' Example: cmbCondition index 0 gives operator 1, and index 6 gives
                        ' operator 7. With nothing selected the index is -1, which gives 0 and
                        ' falls to the final Else.
                        .ParameterOperator = Me.cmbCondition.SelectedIndex + 1
                        ' Operator 7 turns the selected members into an excluding OR condition of
                        ' the form NOT ( h1.Currentmember IS m1 OR h2.Currentmember IS m2 ).
                        If .ParameterOperator = 7 Then

                            'in in we will have to manage the members selection (CONTAINS)
                            Try
                                Dim tempParameterMembers As String = ""
                                Dim tempParameterExpression As String = ""
                                Dim tempI As Integer = 0
                                Dim arraySelectedItems() As String
                                Dim tempArraySelectedItems As String = ""
                                Dim tempCaptions As String = ""

                                ' The members string is a pipe-separated list of member unique
                                ' names. TrimEnd drops trailing pipes so the split produces no
                                ' empty last element. Example: "[D].[a]|[D].[b]|" splits into
                                ' "[D].[a]" and "[D].[b]".
                                tempArraySelectedItems = Me.ParameterMembersExpression
                                arraySelectedItems = tempArraySelectedItems.TrimEnd("|"c).Split(CChar("|"))
                                ' Trace for the two members above, both resolved with hierarchy
                                ' [D]: "NOT ( [D].Currentmember IS [D].[a] OR [D].Currentmember IS
                                ' [D].[b] )", with a CRLF after each piece.
                                tempParameterMembers &= vbCrLf & "NOT " & vbCrLf & "( " & vbCrLf
                                For tempI = 0 To arraySelectedItems.Length - 1
                                    If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                        'get the current member hierarchy
                                        Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                        ' Each name is looked up in the cube to get its hierarchy
                                        ' and caption. When the lookup returns Nothing, the raw
                                        ' name is used as the caption and name & ".Hierarchy" as
                                        ' the hierarchy expression, so the condition still reads
                                        ' [D].[a].Hierarchy.Currentmember IS [D].[a].
                                        tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                        If tempOlapObject Is Nothing Then
                                            tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                            tempCaptions &= arraySelectedItems(tempI)
                                        Else
                                            tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                            tempCaptions &= tempOlapObject.Caption
                                        End If
                                        ' Only the last element omits " OR ". The captions list
                                        ' gets a pipe after each non-last element, so captions
                                        ' stay aligned one-to-one with the members that were kept.
                                        If tempI = arraySelectedItems.Length - 1 Then
                                            tempParameterMembers &= tempParameterExpression & ".Currentmember IS " & arraySelectedItems(tempI) & vbCrLf
                                        Else
                                            tempParameterMembers &= tempParameterExpression & ".Currentmember IS " & arraySelectedItems(tempI) & " OR " & vbCrLf
                                            tempCaptions &= "|"
                                        End If
                                    End If
                                Next
                                tempParameterMembers &= ")" & vbCrLf
                                ' Stores the original expression, then the literal marker
                                ' "CAPTIONS", then the pipe-joined captions. Example:
                                ' "[M].[Sales]CAPTIONSBikes|Cars". The generated MDX condition
                                ' goes into ParameterMembersExpression.
                                .ParameterExpression = ParameterExpression & "CAPTIONS" & tempCaptions
                                .ParameterMembersExpression = tempParameterMembers
                                .ParameterValueNumeric = GetFunctionValue()
                                ' The Add sits inside the Try. An exception raised anywhere while
                                ' building this condition, such as from a cube lookup, is caught,
                                ' and no filter parameter is added for this call.
                                mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionFilter)
                            Catch ex As Exception
                                Dim tempParameterExpression As String = ""
                            End Try
                        ' Operator 8 builds a tuple test: NOT IsEmpty(( expr, m1, m2 )). The tuple
                        ' starts with the form's ParameterExpression, and each selected member
                        ' follows after a comma.
                        ElseIf .ParameterOperator = 8 Then
                            'not in
                            Try
                                Dim tempParameterMembers As String = ""
                                Dim tempParameterExpression As String = ""
                                Dim tempI As Integer = 0
                                Dim arraySelectedItems() As String
                                Dim tempArraySelectedItems As String = ""
                                Dim tempCaptions As String = ""

                                tempArraySelectedItems = Me.ParameterMembersExpression
                                ' No TrimEnd is applied here. Empty elements from a trailing pipe
                                ' are instead skipped by the Nothing-or-empty test inside the
                                ' loop.
                                arraySelectedItems = tempArraySelectedItems.Split(CChar("|"))
                                Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                ' ParameterExpression is resolved as a member so its caption can
                                ' head the captions list. Its Caption is read without a Nothing
                                ' check, so a name that does not resolve ends in the Catch and no
                                ' parameter is added.
                                tempOlapObject = mvarCube.MemberFromUniqueName(Me.ParameterExpression)
                                ' Trace: ParameterExpression "[M].[Sales]" with members
                                ' "[D].[a]|[D].[b]" gives "NOT IsEmpty(( [M].[Sales], [D].[a],
                                ' [D].[b]))". The captions become "Sales|a-caption|b-caption".
                                tempParameterMembers &= vbCrLf & "NOT IsEmpty((" & " " & Me.ParameterExpression
                                tempCaptions &= tempOlapObject.Caption & "|"
                                For tempI = 0 To arraySelectedItems.Length - 1
                                    If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                        'get the current member hierarchy
                                        tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                        If tempOlapObject Is Nothing Then
                                            tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                            tempCaptions &= arraySelectedItems(tempI)
                                        Else
                                            tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                            tempCaptions &= tempOlapObject.Caption
                                        End If

                                        ' Both branches append the same ", member" text. The
                                        ' last-element test only controls whether a pipe separator
                                        ' follows the caption.
                                        If tempI = arraySelectedItems.Length - 1 Then
                                            tempParameterMembers &= ", " & arraySelectedItems(tempI)
                                        Else
                                            tempParameterMembers &= ", " & arraySelectedItems(tempI)
                                            tempCaptions &= "|"
                                        End If
                                    End If
                                Next
                                ' The two closing parentheses close the tuple and the IsEmpty call
                                ' that were opened before the loop.
                                tempParameterMembers &= "))" & vbCrLf
                                .ParameterExpression = ParameterExpression & "CAPTIONS" & tempCaptions
                                .ParameterMembersExpression = tempParameterMembers
                                .ParameterValueNumeric = GetFunctionValue()
                                mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionFilter)
                            Catch ex As Exception

                            End Try
                        ' Operator 9 builds the same tuple as operator 8 but compares it to null:
                        ' NOT (( expr, m1, m2) = null).
                        ElseIf .ParameterOperator = 9 Then
                            'is null / Is not empty
                            Try
                                Dim tempParameterMembers As String = ""
                                Dim tempParameterExpression As String = ""
                                Dim tempI As Integer = 0
                                Dim arraySelectedItems() As String
                                Dim tempArraySelectedItems As String = ""
                                Dim tempCaptions As String = ""

                                tempArraySelectedItems = Me.ParameterMembersExpression
                                arraySelectedItems = tempArraySelectedItems.Split(CChar("|"))
                                Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                tempOlapObject = mvarCube.MemberFromUniqueName(Me.ParameterExpression)
                                ' Unlike operator 8, there is no IsEmpty call, so the matching
                                ' close after the loop is ") = null)". That close ends the tuple,
                                ' applies the null comparison and closes the outer NOT
                                ' parenthesis.
                                tempParameterMembers &= vbCrLf & "NOT ((" & " " & Me.ParameterExpression
                                tempCaptions &= tempOlapObject.Caption & "|"
                                For tempI = 0 To arraySelectedItems.Length - 1
                                    If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                        'get the current member hierarchy
                                        tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                        If tempOlapObject Is Nothing Then
                                            tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                            tempCaptions &= arraySelectedItems(tempI)
                                        Else
                                            tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                            tempCaptions &= tempOlapObject.Caption
                                        End If

                                        If tempI = arraySelectedItems.Length - 1 Then
                                            tempParameterMembers &= ", " & arraySelectedItems(tempI)
                                        Else
                                            tempParameterMembers &= ", " & arraySelectedItems(tempI)
                                            tempCaptions &= "|"
                                        End If
                                    End If
                                Next
                                ' Example: "[M].[Sales]" with "[D].[a]" gives "NOT (( [M].[Sales],
                                ' [D].[a]) = null)".
                                tempParameterMembers &= ") = null)" & vbCrLf
                                .ParameterExpression = ParameterExpression & "CAPTIONS" & tempCaptions
                                .ParameterMembersExpression = tempParameterMembers
                                .ParameterValueNumeric = GetFunctionValue()
                                mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionFilter)
                            Catch ex As Exception

                            End Try

                        Else
                            ' Operators other than 7, 8 and 9 need no member expansion. The form's
                            ' expression and members are copied unchanged, and the parameter is
                            ' added outside any Try.
                            .ParameterExpression = ParameterExpression
                            .ParameterMembersExpression = ParameterMembersExpression
                            .ParameterValueNumeric = GetFunctionValue()
                            mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionFilter)
                        End If
                    End With

                ' Adds a single parameter whose ParameterValueExpression holds the direction. Only
                ' checkAscending is read here; checkHierarchy is not used.
                Case 10
                    'hierarchize
                    Dim mvarParameterFunctionHierarchize As New CPInnerFunctionParameter

                    With mvarParameterFunctionHierarchize
                        .ParameterValueNumeric = GetFunctionValue()
                        ' The parameter is added before its direction is set. Because the list
                        ' holds a reference to the same object, the assignments below still reach
                        ' the stored parameter.
                        mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionHierarchize)
                        If Me.checkAscending.CheckState = CheckState.Checked Then
                            .ParameterValueExpression = "ASC"
                        Else
                            .ParameterValueExpression = "DESC"
                        End If

                        ' A FunctionType of exactly "Hierarchize" forces ASC and overrides the
                        ' checkbox.
                        If FunctionType = "Hierarchize" Then
                            .ParameterValueExpression = "ASC"
                        End If
                    End With

                ' Builds a name expression for the current member instead of using the form's
                ' expression. ParameterMembersExpression is set to empty and the numeric value to
                ' 0.
                Case 11
                    'item
                    Dim mvarParameterFunctionItem As New CPInnerFunctionParameter
                    With mvarParameterFunctionItem
                        .ParameterOperator = Me.cmbCondition.SelectedIndex + 1
                        Try
                            Dim tempParameterExpression As String = ""
                            ' Example: mvarHierarchy "[Time]" gives "[Time].CurrentMember.Name"
                            ' followed by CRLF.
                            tempParameterExpression &= mvarCurrentHierarchy & ".CurrentMember.Name" & vbCrLf
                            .ParameterExpression = tempParameterExpression
                            .ParameterMembersExpression = ""
                            .ParameterValueNumeric = 0
                            ' Same four-way checkbox mapping as the order case (ASC, BASC, DESC,
                            ' BDESC), here stored on the single item parameter.
                            If Me.checkAscending.CheckState = CheckState.Checked Then
                                If Me.checkHierarchy.CheckState = CheckState.Checked Then
                                    .ParameterValueExpression = "ASC"
                                Else
                                    .ParameterValueExpression = "BASC"
                                End If
                            Else
                                If Me.checkHierarchy.CheckState = CheckState.Checked Then
                                    .ParameterValueExpression = "DESC"
                                Else
                                    .ParameterValueExpression = "BDESC"
                                End If
                            End If
                            mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionItem)
                        Catch ex As Exception
                            Dim tempParameterExpression As String = ""
                        End Try
                    End With
                ' Like the filter case with operator 7, but the member list can come from two
                ' places. FunctionMoreThenOneMemberString is used when it is non-empty; otherwise
                ' FunctionMembersString is used.
                Case 12
                    'in
                    Dim mvarParameterFunctionIn As New CPInnerFunctionParameter
                    With mvarParameterFunctionIn
                        .ParameterOperator = Me.cmbCondition.SelectedIndex + 1
                        If .ParameterOperator = 7 Then
                            'in in we will have to manage the members selection
                            Try
                                Dim tempParameterMembers As String = ""
                                Dim tempParameterExpression As String = ""
                                Dim tempI As Integer = 0
                                Dim arraySelectedItems() As String
                                Dim tempArraySelectedItems As String = ""
                                Dim tempCaptions As String = ""

                                tempArraySelectedItems = Me.ParameterMembersExpression

                                'need to split the members
                                Dim tempParameterListMembers As String = ""
                                ' The prebuilt multi-member string takes priority. An empty string
                                ' makes the code fall back to splitting the plain pipe-separated
                                ' FunctionMembersString.
                                If Not Me.FunctionMoreThenOneMemberString = "" Then
                                    ' The two Replace calls turn each ".CurrentMember IS " marker
                                    ' into a pipe, so the split alternates hierarchy and member.
                                    ' The loop below reads only odd indices (Step 2). Example:
                                    ' "[H].CurrentMember IS [a]" becomes "[H]|[a]", which puts [a]
                                    ' at index 1.
                                    tempParameterListMembers = FunctionMoreThenOneMemberString.Replace(".CurrentMember IS ", "|")
                                    tempParameterListMembers = tempParameterListMembers.Replace(" OR |", "|")
                                    arraySelectedItems = tempParameterListMembers.Split(CChar("|"))
                                Else
                                    arraySelectedItems = FunctionMembersString.Split(CChar("|"))
                                End If


                                tempParameterMembers &= vbCrLf & "NOT " & vbCrLf & "( " & vbCrLf
                                ' When the prebuilt condition exists, it is copied verbatim inside
                                ' NOT ( ... ). The following loop then only gathers captions and
                                ' does not append any MDX.
                                If Not Me.FunctionMoreThenOneMemberString = "" Then
                                    tempParameterMembers &= Me.FunctionMoreThenOneMemberString & vbCrLf
                                    For tempI = 1 To arraySelectedItems.Length - 1 Step 2
                                        If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                            'get the current member hierarchy
                                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                            tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                            If tempOlapObject Is Nothing Then
                                                tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                                tempCaptions &= arraySelectedItems(tempI)
                                            Else
                                                tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                                tempCaptions &= tempOlapObject.Caption
                                            End If
                                            ' The empty Then is intentional in effect: the last
                                            ' odd element gets no trailing pipe, while every
                                            ' earlier one does.
                                            If tempI = arraySelectedItems.Length - 1 Then
                                            Else
                                                tempCaptions &= "|"
                                            End If
                                        End If
                                    Next
                                Else
                                    ' This path builds the OR chain the same way as the filter
                                    ' case with operator 7. It starts at index 0 and resolves
                                    ' every non-empty element.
                                    For tempI = 0 To arraySelectedItems.Length - 1
                                        If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                            'get the current member hierarchy
                                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                            ' The lookup has its own Try here, so a name the cube
                                            ' rejects is handled per element instead of ending the
                                            ' whole branch.
                                            Try
                                                tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))
                                            Catch ex As Exception

                                            End Try

                                            If tempOlapObject Is Nothing Then
                                                tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                                tempCaptions &= arraySelectedItems(tempI)
                                            Else
                                                tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                                tempCaptions &= tempOlapObject.Caption
                                            End If
                                            If tempI = arraySelectedItems.Length - 1 Then
                                                tempParameterMembers &= tempParameterExpression & ".CurrentMember IS " & arraySelectedItems(tempI) & vbCrLf
                                            Else
                                                tempParameterMembers &= tempParameterExpression & ".CurrentMember IS " & arraySelectedItems(tempI) & " OR " & vbCrLf
                                                tempCaptions &= "|"
                                            End If
                                        End If
                                    Next
                                End If


                                ' Closes the NOT ( opened above. ParameterExpression then gets the
                                ' same "CAPTIONS" suffix as in the filter case.
                                tempParameterMembers &= ")" & vbCrLf
                                .ParameterExpression = ParameterExpression & "CAPTIONS" & tempCaptions
                                .ParameterMembersExpression = tempParameterMembers
                                .ParameterValueNumeric = GetFunctionValue()
                                mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionIn)
                            Catch ex As Exception
                                Dim tempParameterExpression As String = ""
                            End Try
                        Else
                            .ParameterExpression = ParameterExpression
                            .ParameterMembersExpression = ParameterMembersExpression
                            .ParameterValueNumeric = GetFunctionValue()
                            mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionIn)
                        End If

                    End With
                ' Mirrors Case 12 step for step, except that the condition is not negated. With
                ' operator 7 the result is ( h.CurrentMember IS m1 OR ... ), which keeps the
                ' listed members instead of excluding them.
                Case 13
                    Dim mvarParameterFunctionInMembers As New CPInnerFunctionParameter
                    With mvarParameterFunctionInMembers
                        .ParameterOperator = Me.cmbCondition.SelectedIndex + 1
                        If .ParameterOperator = 7 Then
                            Try
                                Dim tempParameterMembers As String = ""
                                Dim tempParameterExpression As String = ""
                                Dim tempI As Integer = 0
                                Dim arraySelectedItems() As String
                                Dim tempArraySelectedItems As String = ""
                                Dim tempCaptions As String = ""

                                tempArraySelectedItems = Me.ParameterMembersExpression

                                'need to split the members
                                Dim tempParameterListMembers As String = ""
                                If Not Me.FunctionMoreThenOneMemberString = "" Then
                                    tempParameterListMembers = FunctionMoreThenOneMemberString.Replace(".CurrentMember IS ", "|")
                                    tempParameterListMembers = tempParameterListMembers.Replace(" OR |", "|")
                                    arraySelectedItems = tempParameterListMembers.Split(CChar("|"))
                                Else
                                    arraySelectedItems = FunctionMembersString.Split(CChar("|"))
                                End If


                                ' This opening has no "NOT " in front, which is the only textual
                                ' difference from Case 12's condition. The closing ")" after the
                                ' loop is shared.
                                tempParameterMembers &= vbCrLf & "( " & vbCrLf
                                If Not Me.FunctionMoreThenOneMemberString = "" Then
                                    tempParameterMembers &= Me.FunctionMoreThenOneMemberString & vbCrLf
                                    For tempI = 1 To arraySelectedItems.Length - 1 Step 2
                                        If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                            'get the current member hierarchy
                                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                            tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                            If tempOlapObject Is Nothing Then
                                                tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                                tempCaptions &= arraySelectedItems(tempI)
                                            Else
                                                tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                                tempCaptions &= tempOlapObject.Caption
                                            End If
                                            If tempI = arraySelectedItems.Length - 1 Then
                                            Else
                                                tempCaptions &= "|"
                                            End If
                                        End If
                                    Next
                                Else
                                    For tempI = 0 To arraySelectedItems.Length - 1
                                        If Not (arraySelectedItems(tempI) Is Nothing Or arraySelectedItems(tempI) = "") Then
                                            'get the current member hierarchy
                                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
                                            tempOlapObject = mvarCube.MemberFromUniqueName(arraySelectedItems(tempI))

                                            If tempOlapObject Is Nothing Then
                                                tempParameterExpression = arraySelectedItems(tempI) & ".Hierarchy"
                                                tempCaptions &= arraySelectedItems(tempI)
                                            Else
                                                tempParameterExpression = tempOlapObject.HierarchyUniqueName
                                                tempCaptions &= tempOlapObject.Caption
                                            End If
                                            If tempI = arraySelectedItems.Length - 1 Then
                                                tempParameterMembers &= tempParameterExpression & ".CurrentMember IS " & arraySelectedItems(tempI) & vbCrLf
                                            Else
                                                tempParameterMembers &= tempParameterExpression & ".CurrentMember IS " & arraySelectedItems(tempI) & " OR " & vbCrLf
                                                tempCaptions &= "|"
                                            End If
                                        End If
                                    Next
                                End If


                                tempParameterMembers &= ")" & vbCrLf
                                .ParameterExpression = ParameterExpression & "CAPTIONS" & tempCaptions
                                .ParameterMembersExpression = tempParameterMembers
                                .ParameterValueNumeric = GetFunctionValue()
                                mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionInMembers)
                            Catch ex As Exception
                                Dim tempParameterExpression As String = ""
                            End Try
                        Else
                            .ParameterExpression = ParameterExpression
                            .ParameterMembersExpression = ParameterMembersExpression
                            .ParameterValueNumeric = GetFunctionValue()
                            mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionInMembers)
                        End If

                    End With
                ' The pushnonempty case passes the form's expression, members and numeric value
                ' through unchanged. It is added directly, with no Try.
                Case 14
                    'pushnonempty
                    Dim mvarParameterFunctionPushnonempty As New CPInnerFunctionParameter
                    With mvarParameterFunctionPushnonempty
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        .ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionPushnonempty)
                    End With
                ' Builds a Descendants call from the hierarchy of FunctionDDLevel. It stores the
                ' call after a "||" marker in ParameterMembersExpression, behind the level's
                ' ".AllMembers" set.
                Case 17
                    'DDSelf
                    Dim mvarParameterFunctionDDSelf As New CPInnerFunctionParameter
                    With mvarParameterFunctionDDSelf
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        Try
                            Dim tempFunction As String = ""
                            Dim tempParameterMembers As String = ""
                            Dim tempI As Integer = 0
                            Dim arraySelectedItems() As String
                            Dim tempArraySelectedItems As String = ""
                            Dim tempCaptions As String = ""

                            tempArraySelectedItems = Me.ParameterMembersExpression
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".AllMembers", "", , , CompareMethod.Binary)
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".Members", "", , , CompareMethod.Binary)
                            ' FunctionDDLevel supplies both the hierarchy name and the level
                            ' unique name used below. If it is not set, the Try catches the
                            ' failure, and the parameter still gets added with the values assigned
                            ' at the top of this case.
                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.FunctionDDLevel

                            tempParameterMembers = tempOlapObject.HierarchyUniqueName
                            If Not tempOlapObject Is Nothing Then
                                .ParameterMembersExpression = tempOlapObject.UniqueName & ".AllMembers"
                            End If

                            If Not tempParameterMembers Is Nothing Then
                                ' The extended definition always uses SELF and tags the parameter
                                ' "(+)". Otherwise FunctionType "10H" selects SELF_AND_BEFORE and
                                ' tags the parameter "10H", and any other FunctionType uses SELF
                                ' without a tag.
                                If Not IsItExtendedDefinition Then

                                    tempFunction &= "Descendants"
                                    tempFunction &= vbCrLf & "(" & vbCrLf
                                    tempFunction &= tempParameterMembers
                                    ' Example: level "[Time].[Year]" in hierarchy "[Time]" with
                                    ' FunctionType "10H" gives Descendants( [Time], [Time].[Year],
                                    ' SELF_AND_BEFORE ), with CRLFs between the parts.
                                    If FunctionType = "10H" Then
                                        tempFunction &= vbCrLf & "," & FunctionDDLevel.UniqueName & ", SELF_AND_BEFORE" & vbCrLf & ")"
                                        .ParameterValueExpression = "10H"
                                    Else
                                        tempFunction &= vbCrLf & "," & FunctionDDLevel.UniqueName & ", SELF" & vbCrLf & ")"
                                    End If
                                Else
                                    tempFunction &= "Descendants"
                                    tempFunction &= vbCrLf & "(" & vbCrLf
                                    tempFunction &= tempParameterMembers
                                    tempFunction &= vbCrLf & "," & FunctionDDLevel.UniqueName & ", SELF" & vbCrLf & ")"
                                    .ParameterValueExpression = "(+)"
                                End If

                            End If
                            ' Overwrites the expression copied at the top of the case with the
                            ' hierarchy unique name. The members field then becomes
                            ' "[Time].[Year].AllMembers||Descendants(...)".
                            .ParameterExpression = tempParameterMembers
                            .ParameterMembersExpression &= "||" & tempFunction
                        Catch ex As Exception

                        End Try
                        ' The numeric value and the Add are outside the Try, so this parameter is
                        ' added even when building the Descendants text failed part-way.
                        .ParameterValueNumeric = GetFunctionValue()
                        mvarParserFunction.FunctionParameters.Add(mvarParameterFunctionDDSelf)
                        Dim tempFictiveExpression As String = ""

                    End With
                ' The drill-down cases split one MDX expression in two. FunctionExpression
                ' receives the opening (Hierarchize, Filter, DrilldownMember) and the parameter's
                ' ParameterMembersExpression receives the text that follows. A change to either
                ' half needs a matching change to the other.
                Case 19
                    'level drill down
                    Dim mvarParserFunctionLevelDrillDown As New CPInnerFunctionParameter
                    With mvarParserFunctionLevelDrillDown
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        Try
                            Dim tempFunction As String = ""
                            Dim tempParameterMembers As String = ""
                            Dim tempI As Integer = 0
                            Dim arraySelectedItems() As String
                            Dim tempArraySelectedItems As String = ""
                            Dim tempCaptions As String = ""

                            tempArraySelectedItems = Me.ParameterMembersExpression
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".AllMembers", "", , , CompareMethod.Binary)
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".Members", "", , , CompareMethod.Binary)
                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.FunctionDDLevel

                            ' Only the level's hierarchy name is used as the left side of the
                            ' CurrentMember comparisons. The member itself comes from
                            ' FunctionMembersString.
                            tempParameterMembers = tempOlapObject.HierarchyUniqueName
                            If Not tempParameterMembers Is Nothing Then
                                ' For "10" the Descendants flag is "SELF " (with a trailing
                                ' space), and for "10H" it is "SELF_AND_BEFORE". In both cases the
                                ' tail ends with "}" to close the set opened by the Hierarchize
                                ' prefix.
                                If FunctionType = "10" Or FunctionType = "10H" Then
                                    Dim tempSortType As String = "SELF "
                                    If FunctionType = "10H" Then
                                        tempSortType = "SELF_AND_BEFORE"
                                    End If
                                    If IsItExtendedDefinition Then
                                        tempFunction &= vbCrLf & "Descendants" & vbCrLf & "(" & vbCrLf & Me.FunctionMembersString & ", " & tempOlapObject.UniqueName & ", " & tempSortType & vbCrLf & ")" & vbCrLf & "}"
                                    Else
                                        ' Example, non-extended: hierarchy "[Geo]", member
                                        ' "[Geo].[EU]", level "[Geo].[Country]", type "10". The
                                        ' tail is "NOT [Geo].CurrentMember IS [Geo].[EU]),
                                        ' Descendants([Geo].[EU], [Geo].[Country], SELF )}". The
                                        ' prefix ends with "Filter(", so Filter's set argument has
                                        ' to come between the two halves.
                                        tempFunction &= vbCrLf & "NOT " & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                        tempFunction &= vbCrLf & "Descendants" & vbCrLf & "(" & vbCrLf & Me.FunctionMembersString & ", " & tempOlapObject.UniqueName & ", " & tempSortType & vbCrLf & ")" & vbCrLf & "}"
                                    End If
                                    ' Both "10" and "10H" tag the parameter "10H" in this case.
                                    .ParameterValueExpression = "10H"
                                Else
                                    ' Without "10" or "10H", the tail is a braced member set. In
                                    ' the non-extended form it also closes the DrilldownMember
                                    ' call and adds the outer Filter's condition "NOT
                                    ' h.CurrentMember IS m". That condition pairs with the
                                    ' "Filter(DrilldownMember(" prefix set below.
                                    tempFunction &= vbCrLf & "{"
                                    If IsItExtendedDefinition Then
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}"
                                    Else
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                        tempFunction &= vbCrLf & ","
                                        tempFunction &= vbCrLf & "NOT " & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString
                                    End If
                                End If
                            End If

                            ' The selected member string becomes the parameter expression, and the
                            ' built tail becomes its members expression. Both are left unchanged
                            ' if the Try failed earlier.
                            .ParameterExpression = Me.FunctionMembersString
                            .ParameterMembersExpression = tempFunction
                        Catch ex As Exception

                        End Try
                        Dim tempFunctionName As String = ""
                        ' The numeric value is fixed at 100 in three of the four combinations.
                        ' Only the non-extended, non-"10" path takes it from GetFunctionValue().
                        If FunctionType = "10" Or FunctionType = "10H" Then
                            If IsItExtendedDefinition Then
                                .ParameterValueNumeric = 100
                                tempFunctionName = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = 100
                                tempFunctionName = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        Else
                            If IsItExtendedDefinition Then
                                .ParameterValueNumeric = 100
                                tempFunctionName = "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = GetFunctionValue()
                                tempFunctionName = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        End If
                        ' The prefix is written to the shared parser function itself, not to the
                        ' parameter, so the parameter added next has to supply the matching tail.
                        mvarParserFunction.FunctionExpression = tempFunctionName
                        mvarParserFunction.FunctionParameters.Add(mvarParserFunctionLevelDrillDown)
                    End With
                ' Same structure as Case 19, but the "10" form works one level up. It excludes
                ' members whose Parent is the selected member's Parent, and adds that parent as a
                ' set element.
                Case 20
                    'level drill down member
                    Dim mvarParserFunctionLevelDrillDownMember As New CPInnerFunctionParameter
                    With mvarParserFunctionLevelDrillDownMember
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        Try
                            Dim tempFunction As String = ""
                            Dim tempParameterMembers As String = ""
                            Dim tempI As Integer = 0
                            Dim arraySelectedItems() As String
                            Dim tempArraySelectedItems As String = ""
                            Dim tempCaptions As String = ""

                            tempArraySelectedItems = Me.ParameterMembersExpression
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".AllMembers", "", , , CompareMethod.Binary)
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".Members", "", , , CompareMethod.Binary)
                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.FunctionDDLevel

                            tempParameterMembers = tempOlapObject.HierarchyUniqueName
                            If Not tempParameterMembers Is Nothing Then
                                If FunctionType = "10" Then
                                    ' Example: member "[Geo].[EU]" gives "NOT
                                    ' [Geo].CurrentMember.Parent IS [Geo].[EU].Parent)," followed
                                    ' by "[Geo].[EU].Parent}".
                                    tempFunction &= vbCrLf & "NOT " & tempParameterMembers & ".CurrentMember.Parent IS " & Me.FunctionMembersString & ".Parent" & vbCrLf & "),"
                                    tempFunction &= vbCrLf & "" & Me.FunctionMembersString & ".Parent}"
                                Else
                                    tempFunction &= vbCrLf & "{"
                                    If IsItExtendedDefinition Then
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}"
                                    Else
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                        tempFunction &= vbCrLf & ","
                                        tempFunction &= vbCrLf & "NOT " & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString
                                    End If
                                End If
                            End If
                            .ParameterExpression = Me.FunctionMembersString
                            .ParameterMembersExpression = tempFunction
                        Catch ex As Exception

                        End Try
                        Dim tempFunctionName As String = ""
                        ' Here only "10" takes the Hierarchize prefix. "10H" falls to the
                        ' DrilldownMember branches, unlike Case 19, which treats "10H" like "10".
                        If FunctionType = "10" Then
                            .ParameterValueNumeric = 100
                            tempFunctionName = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                        Else
                            If IsItExtendedDefinition Then
                                .ParameterValueNumeric = 100
                                tempFunctionName = "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = GetFunctionValue()
                                tempFunctionName = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        End If


                        mvarParserFunction.FunctionExpression = tempFunctionName
                        mvarParserFunction.FunctionParameters.Add(mvarParserFunctionLevelDrillDownMember)
                    End With
                ' Identical to Case 20 except that both CurrentMember comparisons lose their "NOT
                ' ". The filter keeps the matching members instead of removing them.
                Case 21
                    'level drill down member2
                    Dim mvarParserFunctionLevelDrillDownMember2 As New CPInnerFunctionParameter
                    With mvarParserFunctionLevelDrillDownMember2
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        Try
                            Dim tempFunction As String = ""
                            Dim tempParameterMembers As String = ""
                            Dim tempI As Integer = 0
                            Dim arraySelectedItems() As String
                            Dim tempArraySelectedItems As String = ""
                            Dim tempCaptions As String = ""

                            tempArraySelectedItems = Me.ParameterMembersExpression
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".AllMembers", "", , , CompareMethod.Binary)
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".Members", "", , , CompareMethod.Binary)
                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.FunctionDDLevel

                            tempParameterMembers = tempOlapObject.HierarchyUniqueName
                            If Not tempParameterMembers Is Nothing Then
                                If FunctionType = "10" Then
                                    tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & ".Parent" & vbCrLf & "),"
                                    tempFunction &= vbCrLf & "" & Me.FunctionMembersString & ".Parent}"
                                Else
                                    tempFunction &= vbCrLf & "{"
                                    If IsItExtendedDefinition Then
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}"
                                    Else
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                        tempFunction &= vbCrLf & ","
                                        tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString
                                    End If
                                End If
                            End If
                            .ParameterExpression = Me.FunctionMembersString
                            .ParameterMembersExpression = tempFunction
                        Catch ex As Exception

                        End Try
                        Dim tempFunctionName As String = ""
                        ' With FunctionType "10", this case assigns no numeric value, so
                        ' ParameterValueNumeric keeps the default from CPInnerFunctionParameter.
                        If FunctionType = "10" Then
                            tempFunctionName = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                        Else
                            If IsItExtendedDefinition Then
                                .ParameterValueNumeric = 100
                                tempFunctionName = "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = GetFunctionValue()
                                tempFunctionName = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        End If


                        mvarParserFunction.FunctionExpression = tempFunctionName
                        mvarParserFunction.FunctionParameters.Add(mvarParserFunctionLevelDrillDownMember2)
                    End With
                ' Builds its tail in three FunctionType branches ("10", "10H", other). Each branch
                ' starts with the condition "h.CurrentMember IS m" followed by "),", which closes
                ' a Filter opened by the prefix chosen below.
                Case 18
                    'level drill down self
                    Dim mvarParserFunctionLevelDrillDownCurrent As New CPInnerFunctionParameter
                    With mvarParserFunctionLevelDrillDownCurrent
                        .ParameterExpression = ParameterExpression
                        .ParameterMembersExpression = ParameterMembersExpression
                        Try
                            Dim tempFunction As String = ""
                            Dim tempParameterMembers As String = ""
                            Dim tempI As Integer = 0
                            Dim arraySelectedItems() As String
                            Dim tempArraySelectedItems As String = ""
                            Dim tempCaptions As String = ""

                            tempArraySelectedItems = Me.ParameterMembersExpression
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".AllMembers", "", , , CompareMethod.Binary)
                            tempArraySelectedItems = Replace(tempArraySelectedItems, ".Members", "", , , CompareMethod.Binary)
                            Dim tempOlapObject As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Me.FunctionDDLevel

                            tempParameterMembers = tempOlapObject.HierarchyUniqueName
                            ' For "10", the tail continues with the level and "SELF " as further
                            ' Descendants arguments. Only the extended form adds the closing ")"
                            ' and "}". Only the non-extended form tags the parameter "10H".
                            If FunctionType = "10" Then
                                If Not tempParameterMembers Is Nothing Then
                                    Dim tempSortType As String = "SELF "
                                    If IsItExtendedDefinition Then
                                        tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                        tempFunction &= vbCrLf & tempOlapObject.UniqueName & ", " & tempSortType
                                        tempFunction &= vbCrLf & ")" & vbCrLf & "}"
                                    Else
                                        tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                        tempFunction &= vbCrLf & tempOlapObject.UniqueName & ", " & tempSortType

                                        .ParameterValueExpression = "10H"
                                    End If
                                End If

                            ElseIf FunctionType = "10H" Then
                                ' "10H" uses "SELF_AND_BEFORE " with a trailing space, adds no
                                ' closing brackets and leaves ParameterValueExpression unset.
                                If Not tempParameterMembers Is Nothing Then
                                    Dim tempSortType As String = "SELF_AND_BEFORE "
                                    tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                    tempFunction &= vbCrLf & tempOlapObject.UniqueName & ", " & tempSortType
                                End If
                            Else
                                ' For other types, the extended form appends a braced member set.
                                ' The non-extended form also closes DrilldownMember and adds the
                                ' outer Filter's "NOT" condition, as in Case 19.
                                If Not tempParameterMembers Is Nothing Then
                                    If IsItExtendedDefinition Then

                                        tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                        tempFunction &= vbCrLf & "{"
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}"
                                    Else
                                        tempFunction &= vbCrLf & "" & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString & vbCrLf & "),"
                                        tempFunction &= vbCrLf & "{"
                                        tempFunction &= vbCrLf & "" & Me.FunctionMembersString & "}" & vbCrLf & ")"
                                        tempFunction &= vbCrLf & ","
                                        tempFunction &= vbCrLf & "NOT " & tempParameterMembers & ".CurrentMember IS " & Me.FunctionMembersString
                                    End If
                                End If
                            End If


                            .ParameterExpression = Me.FunctionMembersString
                            .ParameterMembersExpression = tempFunction
                        Catch ex As Exception

                        End Try

                        Dim tempFunctionName As String = ""
                        ' For "10" and "10H" the numeric value is 0. The extended prefix first
                        ' lists the member itself in braces and then opens Descendants(Filter(, so
                        ' the result includes the member alongside its descendants.
                        If FunctionType = "10" Or FunctionType = "10H" Then
                            If IsItExtendedDefinition Then
                                .ParameterValueNumeric = 0
                                tempFunctionName = "Hierarchize" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "{" & Me.FunctionMembersString & "}" & vbCrLf & ","
                                tempFunctionName &= "Descendants" & vbCrLf & "(" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = 0
                                tempFunctionName = "Descendants" & vbCrLf & "(" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        Else
                            If IsItExtendedDefinition Then
                                ' Other types use DrilldownMember(Filter( when extended, or wrap
                                ' that in an extra outer Filter( when not. These prefixes match
                                ' the tails built in the final Else above.
                                .ParameterValueNumeric = 100
                                tempFunctionName = "DrilldownMember" & vbCrLf & "(" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                            Else
                                .ParameterValueNumeric = GetFunctionValue()
                                tempFunctionName = "Filter" & vbCrLf & "(" & vbCrLf & "DrilldownMember" & vbCrLf & "(" & vbCrLf & "Filter" & vbCrLf & "(" & vbCrLf & ""
                            End If
                        End If

                        ' As in the other drill-down cases, the prefix goes on the parser function
                        ' and the tail on the parameter added right after.
                        mvarParserFunction.FunctionExpression = tempFunctionName
                        mvarParserFunction.FunctionParameters.Add(mvarParserFunctionLevelDrillDownCurrent)
                    End With

            End Select

            ' Runs after every branch, including indices with no matching Case, so WithExpression
            ' always reflects the form's current WithMemberExpression once the selection guard is
            ' passed.
            mvarParserFunction.WithExpression = WithMemberExpression
        End Sub
    End Class

End Namespace
