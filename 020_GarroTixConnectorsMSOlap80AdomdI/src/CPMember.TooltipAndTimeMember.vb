' Builds a localized, cached tooltip text for a cube-player member, resolves a time member for it
' from the cube, and turns five-part relative date codes into captions. The SelectedLanguage
' setter picks a culture; ShortTooltip reads the main form's language by reflection, pushes that
' culture into the CubePlayerLocalization resources and rebuilds its cached text when the language
' changes or after ResetToolTip. ExtractTimeMember walks the ParentCPMember chain to choose which
' unique name to look up, then caches a TimeMember that TimeMember and TimeMember_Member expose.
' YMDCaption uses the same localized resources as the tooltip.
Imports System.Reflection
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Strings
Imports System.Globalization

Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.AnalysisServices

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

    ''' <summary>
    ''' Language of this member; the setter also sets mvarCulture, which ShortTooltip copies into
    ''' the localization resources. Setting the same value again does nothing, so the culture is
    ''' only rebuilt on a real change.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                ' When no culture exists yet, one is created here, so the field is never left
                ' Nothing even if the Select below matches no case.
                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                ' Any enum value not listed below keeps whatever culture was in place before.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Emptying the cache makes the next ShortTooltip read rebuild the whole text from current
    ''' captions and names.
    ''' </summary>
    Public Sub ResetToolTip()
        Me.mvarShortTooltip = ""
    End Sub

    ' p o z o r   ! ! ! ! ! ! ! !
    ' m o r a   i d e n t i c no d o l j e   u   OpenCube i CubePlayer
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get

            ' Reads the language from the open form named "FormMain" through reflection. If that
            ' form is not open or has no such property, the exception is swallowed and the tooltip
            ' is built with the resource culture already in effect.
            Try
                Dim myForm As Form = Application.OpenForms("FormMain")
                Dim myPropertyInfo As PropertyInfo = myForm.GetType().GetProperty("SelectedLanguage")
                Dim TempSelLanguage As Object = myPropertyInfo.GetValue(myForm, Nothing)
                Dim TempSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = CType(TempSelLanguage, GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)

                ' A language change also clears the cached text, so the text below is rebuilt in
                ' the new culture rather than returned stale.
                If TempSelectedLanguage <> SelectedLanguage Then
                    SelectedLanguage = TempSelectedLanguage
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception

            End Try

            ' The text is only built when the cache is empty; otherwise the earlier text is
            ' returned unchanged.
            If mvarShortTooltip = "" Then

                ' The name line prefers CPmemberCaption_New and falls back to Caption when it is
                ' empty.
                If CPmemberCaption_New <> "" Then
                    Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & " : " & CPmemberCaption_New & vbCrLf
                Else
                    Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & " : " & Caption & vbCrLf
                End If


                ' Tuples get no dimension, hierarchy or level lines, because their hierarchies are
                ' listed under the Tuple case. Sets get dimension and hierarchy but no level line.
                If mvarCPOption <> CPOption.CPOption_Tuple Then
                    Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & " : " & Parent.Dimension.Name & vbCrLf
                    Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & " : " & Parent.Heirarchy.Name & vbCrLf
                    If mvarCPOption <> CPOption.CPOption_Set Then
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_LEVEL & " : " & Parent.Level.Name & vbCrLf
                    End If
                End If

                ' Adds one type line per option. Math adds two type lines, the literal "Math" and
                ' then MathOperation. InnerFunction adds a line only when CPInnerFunction is set,
                ' and options with no case add none.
                Select Case mvarCPOption

                    Case CPOption.CPOption_Math
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Math" & vbCrLf
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : " & MathOperation & vbCrLf

                    Case CPOption.CPOption_Children
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Children" & vbCrLf

                    Case CPOption.CPOption_Descendants
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Descendants" & vbCrLf

                    Case CPOption.CPOption_Filter
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Filter" & vbCrLf

                    Case CPOption.CPOption_NextMember
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : NextMember" & vbCrLf

                    Case CPOption.CPOption_PrevMember
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : PrevMember" & vbCrLf

                    Case CPOption.CPOption_LastPeriods
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : LastPeriods" & vbCrLf

                    Case CPOption.CPOption_FirstChild
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : FirstChild" & vbCrLf

                    Case CPOption.CPOption_FirstSibling

                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : FirstSibling" & vbCrLf

                    Case CPOption.CPOption_LastChild
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : LastChild" & vbCrLf

                    Case CPOption.CPOption_LastSibling
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : LastSibling" & vbCrLf

                    Case CPOption.CPOption_Tuple
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Tuple" & vbCrLf
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & " : " & vbCrLf

                        ' Each tuple hierarchy goes on its own line, indented under the hierarchy
                        ' label.
                        For Each MyItem As String In TupleHierarchiesStrings
                            Me.mvarShortTooltip = mvarShortTooltip & "                 " & MyItem & vbCrLf
                        Next


                    Case CPOption.CPOption_Set
                        Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : Set" & vbCrLf

                    Case CPOption.CPOption_InnerFunction

                        If Not (CPInnerFunction Is Nothing) Then

                            Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_TYPE & " : " & CPInnerFunction.FunctionItemName & vbCrLf

                        End If

                End Select
                Me.mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_EXPRESSION & "  : " & vbCrLf
                ' The expression is the optimized MDX of CPmemberUniqueName_New, or of UniqueName
                ' when the new name is empty.
                If CPmemberUniqueName_New <> "" Then
                    mvarShortTooltip &= CommonRoutines.OptimizeMdxCommand(CPmemberUniqueName_New)
                Else
                    mvarShortTooltip &= CommonRoutines.OptimizeMdxCommand(UniqueName)
                End If

                ' Trimming drops the final line break. A Children member yields lines for name,
                ' dimension, hierarchy, level, type "Children" and expression, with labels from
                ' the current resource culture.
                mvarShortTooltip = mvarShortTooltip.Trim()
            End If

            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Collects every ancestor reached through ParentCPMember, nearest parent first and the root
    ''' last. A member with no parent gets an empty collection.
    ''' </summary>
    Private Function GetParentMembers() As CPMembers
        Dim retVal As CPMembers = New CPMembers()
        ' najprije cemo trebati dohvatiti parenta koji je uvijek samo jedan
        ' ... a taj parent member ima jos jedan parent member ... itd sve do  
        ' ... taj parent member koji nema vise parent membera -
        ' i njih sve skupa cemo dodati u members collection

        Dim mm As CPMember = Nothing

        If ParentCPMember Is Nothing Then
            Return retVal
        End If

        mm = ParentCPMember

        While Not mm Is Nothing
            retVal.Add(mm, True)
            If Not mm.ParentCPMember Is Nothing Then
                mm = mm.ParentCPMember
            Else
                mm = Nothing
            End If
        End While

        Return retVal
    End Function


    ''' <summary>
    ''' Holds Nothing until ExtractTimeMember succeeds.
    ''' </summary>
    Public ReadOnly Property TimeMember() As TimeMember
        Get
            Return mvarTimeMember
        End Get
    End Property
    ''' <summary>
    ''' Fills mvarTimeMember once. It does nothing when a time member already exists or Parent is
    ''' Nothing. Any failure is swallowed and leaves the field Nothing, so a later call tries again.
    ''' </summary>
    Public Sub ExtractTimeMember()
        'ako ovdje vec postoji, ili je Parent null, nema posla
        If mvarTimeMember Is Nothing AndAlso Not Parent Is Nothing Then
            Try
                Dim bExtractSucceeded As Boolean = False
                Dim TimeMemberMember As Member = Nothing
                Dim parentsCPMember As CPMember = Nothing

                ' Searches up the ancestor chain for the first member whose option is PreviousYMD.
                ' If none is found, bExtractSucceeded stays False and the fallback block below
                ' decides the lookup.
                If Not ParentCPMember Is Nothing Then
                    parentsCPMember = ParentCPMember
                    While Not parentsCPMember Is Nothing
                        If (Not parentsCPMember Is Nothing) AndAlso (parentsCPMember.CPMemberOption = CPOption.CPOption_PreviousYMD) Then
                            ' With a non-empty Parent unique name, the cube member is fetched by
                            ' Parent's name and then relabelled with this member's UniqueName, or
                            ' with ParentCPMember's name when this one is empty.
                            If (Not Parent Is Nothing) AndAlso (Not Parent.UniqueName = "") Then
                                TimeMemberMember = Parent.Cube.MemberFromUniqueName(Parent.UniqueName)
                                If UniqueName = "" Then
                                    TimeMemberMember.UniqueName = ParentCPMember.UniqueName
                                    bExtractSucceeded = True
                                    Exit While
                                Else
                                    TimeMemberMember.UniqueName = UniqueName
                                    bExtractSucceeded = True
                                    Exit While
                                End If
                            Else
                                ' An empty Parent unique name falls back to looking up and
                                ' labelling by this member's own UniqueName.
                                TimeMemberMember = Parent.Cube.MemberFromUniqueName(UniqueName)
                                TimeMemberMember.UniqueName = UniqueName
                                bExtractSucceeded = True
                                Exit While
                            End If
                        Else
                            If Not parentsCPMember.ParentCPMember Is Nothing Then
                                parentsCPMember = parentsCPMember.ParentCPMember
                            Else
                                Exit While
                            End If
                        End If
                    End While
                Else
                    ' A member without ancestors uses its own option. If it is PreviousYMD, it is
                    ' fetched by Parent's name as above, but an empty own name is replaced by
                    ' Parent's name rather than an ancestor's.
                    If (Not Me Is Nothing) AndAlso (Me.CPMemberOption = CPOption.CPOption_PreviousYMD) Then
                        If (Not Parent Is Nothing) AndAlso (Not Parent.UniqueName = "") Then
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(Parent.UniqueName)
                            If UniqueName = "" Then
                                TimeMemberMember.UniqueName = Parent.UniqueName
                                bExtractSucceeded = True
                            Else
                                TimeMemberMember.UniqueName = UniqueName
                                bExtractSucceeded = True
                            End If
                        Else
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(UniqueName)
                            TimeMemberMember.UniqueName = UniqueName
                            bExtractSucceeded = True
                        End If
                    Else
                        ' A root member that is not PreviousYMD is looked up and labelled by its
                        ' own UniqueName.
                        TimeMemberMember = Parent.Cube.MemberFromUniqueName(UniqueName)
                        TimeMemberMember.UniqueName = UniqueName
                        bExtractSucceeded = True
                    End If
                End If

                ' Reached only when the ancestor walk found no PreviousYMD member. This member's
                ' own option then decides: PreviousYMD repeats the root-member rules, and any
                ' other option uses its UniqueName, or Parent's name when that is empty.
                If Not bExtractSucceeded Then
                    If (Not Me Is Nothing) AndAlso (Me.CPMemberOption = CPOption.CPOption_PreviousYMD) Then
                        If (Not Parent Is Nothing) AndAlso (Not Parent.UniqueName = "") Then
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(Parent.UniqueName)
                            If UniqueName = "" Then
                                TimeMemberMember.UniqueName = Parent.UniqueName
                            Else
                                TimeMemberMember.UniqueName = UniqueName
                            End If
                        Else
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(UniqueName)
                            TimeMemberMember.UniqueName = UniqueName
                        End If
                    Else
                        If UniqueName = "" Then
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(Parent.UniqueName)
                            TimeMemberMember.UniqueName = Parent.UniqueName
                        Else
                            TimeMemberMember = Parent.Cube.MemberFromUniqueName(UniqueName)
                            TimeMemberMember.UniqueName = UniqueName
                        End If
                    End If
                End If

                ' The member's caption is overwritten with this member's Caption before wrapping,
                ' and the TimeMember is created with Nothing as its second argument. A failure
                ' here also leaves mvarTimeMember Nothing.
                If TimeMemberMember IsNot Nothing Then
                    Try
                        TimeMemberMember.MemberCaption = Caption
                        mvarTimeMember = New TimeMember(TimeMemberMember, Nothing)
                    Catch ex As Exception
                    End Try
                End If

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no time member has been extracted and when the extracted one holds
    ''' no member.
    ''' </summary>
    Public ReadOnly Property TimeMember_Member As Member
        Get
            If mvarTimeMember Is Nothing Then
                Return Nothing
            Else
                If mvarTimeMember.Member Is Nothing Then
                    Return Nothing
                Else
                    Return mvarTimeMember.Member
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base hierarchy with the one from mvarDescendantLevel, so that field must be
    ''' set before this is read or a NullReferenceException follows.
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarDescendantLevel.Heirarchy
        End Get
    End Property


    ''' <summary>
    ''' Read by ShortTooltip for the InnerFunction option, which skips the type line while this is
    ''' Nothing.
    ''' </summary>
    Public Property CPInnerFunction() As CPInnerFunction
        Get
            Return mvarCPInnerFunction
        End Get
        Set(ByVal Value As CPInnerFunction)
            mvarCPInnerFunction = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs at least five elements. Slot 0 holds the year code, or "W" or "Q" for week or quarter
    ''' forms, slot 2 the month, and slot 4 the day. Slots 1 and 3 take "-1" for the previous
    ''' quarter and week. Matching is exact string comparison, so "-0" and "+0" are different codes.
    ''' </summary>
    Public Function YMDCaption(ByVal MyNameArray() As String) As String
        ' Danas
        If MyNameArray(0) = "+0" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_TODAY & ")"
        End If

        ' Jucer
        If MyNameArray(0) = "+0" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "-1" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_YESTERDAY & ")"
        End If

        ' Prosli tjedan
        If MyNameArray(0) = "W" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "-1" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_WEEK & ")"
        End If

        ' Prosli mjesec
        If MyNameArray(0) = "+0" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "-1" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_MONTH & ")"
        End If

        ' Prosli kvartal
        If MyNameArray(0) = "Q" AndAlso MyNameArray(1) = "-1" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_QUARTER & ")"
        End If

        ' Prosla godina
        If MyNameArray(0) = "-1" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_PREVIOUS_YEAR & ")"
        End If

        ' Ovaj tjedan
        If MyNameArray(0) = "W" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_THIS_WEEK & ")"
        End If

        ' Ovaj mjesec
        If MyNameArray(0) = "+0" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "-0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_THIS_MONTH & ")"
        End If

        ' Ovaj kvartal
        If MyNameArray(0) = "Q" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_THIS_QUARTER & ")"
        End If

        ' Ova godina
        If MyNameArray(0) = "-0" AndAlso MyNameArray(1) = "+0" AndAlso MyNameArray(2) = "+0" AndAlso MyNameArray(3) = "+0" AndAlso MyNameArray(4) = "+0" Then
            Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_THIS_YEAR & ")"
        End If

        ' Konkretan tjedan, mjesec, godina
        Return My.Resources.CubePlayerLocalization.Z00002_DATE & "(" & My.Resources.CubePlayerLocalization.Z00002_YEAR & " " & MyNameArray(0) & ", " & My.Resources.CubePlayerLocalization.Z00002_MONTH & " " & MyNameArray(2) & ", " & My.Resources.CubePlayerLocalization.Z00002_DAY & " " & MyNameArray(4) & ")"
    End Function


End Class
