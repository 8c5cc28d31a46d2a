' Builds an in-memory catalogue of MDX query functions and exposes it two ways: grouped by
' category and grouped by first letter. The constructor creates the category collection and calls
' Init. Init empties it and runs twelve List methods in a fixed order. Each List method fills one
' QueryFunctionGroup with QueryFunction entries carrying a name, display name, description,
' syntax, comment and example, and then adds that group. AZFunctionGroups builds its letter index
' the first time it is read while empty: one group per letter A to Z, each filled by
' ExtractFunctions with the same QueryFunction references the category groups hold. Because the
' index is filled only while empty, it reflects the catalogue as it stood at that read.
Imports GarroTix.Common.Utilities.CommonDefinitions

Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction
''' <summary>
''' Owns both collections. A new instance is fully populated by its constructor, so callers can read
''' QueryFunctionGroups at once without calling Init themselves. The letter index costs nothing
''' until AZFunctionGroups is first read.
''' </summary>
Public Class QueryClient

#Region " *** Private Variables ***"
    ''' <summary>
    ''' Category catalogue: one group per List method, 160 entries in total. It is created once in
    ''' the constructor and afterwards only cleared and refilled, never reassigned. The reference
    ''' handed out by QueryFunctionGroups therefore stays the same object across later Init calls.
    ''' </summary>
    Private mvarQueryFunctionGroups As QueryFunctionGroups
    ''' <summary>
    ''' Letter index built on demand by AZFunctionGroups. It stays Nothing until that property is
    ''' first read. From then on it holds 26 groups, and nothing in this class clears or rebuilds
    ''' it, Init included.
    ''' </summary>
    Private mvarAZFunctionGroups As QueryFunctionGroups
#End Region

#Region " *** Constants ***"
    Private Const QUERY_FUNCTION_GROUPS As String = "QueryFunctionGroups"
    Private Const QUERY_FUNCTION_GROUP As String = "QueryFunctionGroup"
    Private Const QUERY_FUNCTIONS As String = "QueryFunctions"
    Private Const QUERY_FUNCTION As String = "QueryFunction"
#End Region

#Region " *** Constructors ***"
    ''' <summary>
    ''' Every group created in this class, and both collections, receive Me as their first
    ''' constructor argument.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The collection must exist before Init runs, because Init reads its Count and every List
        ' method adds a group to it. Swapping this line with the Init call would fail on the first
        ' Count check with a null reference.
        mvarQueryFunctionGroups = New QueryFunctionGroups(Me)
        Init()
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the category catalogue from scratch. Clearing first means a repeated call yields
    ''' the same twelve groups again rather than a second copy of each. The List calls then add
    ''' their groups in exactly the order written below, and ExtractFunctions later walks the groups
    ''' in that order. Each call creates fresh group and function objects, so references taken from
    ''' an earlier build are not reused.
    ''' </summary>
    Public Sub Init()
        ' Clear is reached only when groups are present. On a repeated call it removes all twelve
        ' groups built last time before they are rebuilt below.
        If mvarQueryFunctionGroups.Count > 0 Then
            mvarQueryFunctionGroups.Clear()
        End If
        ' Each List method creates its own group, fills it and adds it as its last step, so the
        ' methods share no state and do not depend on one another. Reordering them changes only
        ' the order of groups in the catalogue and the order of entries inside each letter bucket.
        ListOlapArrayFunctions()
        ListOlapDimensionFunctions()
        ListOlapHierarchyFunctions()
        ' Level Functions is the first group added that has a Name starting with A. That is why
        ' its Ancestors entry opens the A bucket, ahead of the Member group's Ancestor.
        ListOlapLevelFunctions()
        ListOlapLogicalFunctions()
        ListOlapMemberFunctions()
        ' Numeric is added before Set and String. Where String repeats a Numeric Name
        ' (CalculationPassValue, CoalesceEmpty, IIf, LookupCube), the Numeric copy therefore comes
        ' first in the letter bucket.
        ListOlapNumericFunctions()
        ListOlapSetFunctions()
        ListOlapStringFunctions()
        ListOlapTupleFunctions()
        ' KPI Functions is added eleventh, just before the single-entry Other group. Its six
        ' entries are the only K names in the catalogue.
        ListKPIFunctions()
        ' Added last, so its single entry, Call, comes after every other C entry when the letter
        ' index is built.
        ListOlapOtherFunctions()
    End Sub
    
    ''' <summary>
    ''' Returns the live collection held in the field, not a snapshot. A caller that adds or removes
    ''' groups here changes what ExtractFunctions scans whenever the letter index is next filled.
    ''' </summary>
    Public ReadOnly Property QueryFunctionGroups() As QueryFunctionGroups
        Get
            Return mvarQueryFunctionGroups
        End Get
    End Property
    ''' <summary>
    ''' Returns the alphabetic index, building it only on a read that finds it empty. That first
    ''' read creates 26 letter groups and makes 26 full passes over the catalogue: with 160 entries
    ''' that is 4,160 name checks. Later reads return the cached collection at once. The index is
    ''' not refreshed by Init, so it keeps the QueryFunction objects that existed when it was
    ''' filled.
    ''' </summary>
    Public ReadOnly Property AZFunctionGroups() As QueryFunctionGroups
        Get
            ' The field is never set back to Nothing in this class, so this branch runs at most
            ' once per instance.
            If mvarAZFunctionGroups Is Nothing Then
                mvarAZFunctionGroups = New QueryFunctionGroups(Me)
            End If

            ' One variable is reused for all 26 letters. Each group is added to the index before
            ' the next New replaces the reference, so no group is lost.
            Dim oGroup As QueryFunctionGroup

            ' Filling depends on Count = 0, not on the Nothing check above. An index the caller
            ' has emptied is therefore rebuilt on the next read from the catalogue as it then is,
            ' while an index holding even one group is returned untouched.
            If mvarAZFunctionGroups.Count = 0 Then

                ' ExtractFunctions compares each function Name's first character with this group's
                ' Name, so the bucket fills only if that Name is the single letter. With the
                ' current catalogue A gets 10 entries in category order, not alphabetical:
                ' Ancestors (Level), Ancestor (Member), Aggregate and Avg (Numeric), then
                ' AddCalculatedMembers, the two Ancestors, the two AllMembers and Ascendants
                ' (Set).
                oGroup = New QueryFunctionGroup(Me, "A", "A", "A", GroupTypeEnum.Server)
                ' The group is filled before it is added, so it is complete when it enters the
                ' index. The order of letters in the index follows the order of these blocks.
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' B receives BottomCount, BottomPercent and BottomSum, all from the Set group.
                oGroup = New QueryFunctionGroup(Me, "B", "B", "B", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' C is the largest bucket after D, with 19 entries. In order: ClosingPeriod,
                ' Cousin and CurrentMember (Member); ten Numeric entries including four named
                ' Count; Children and CrossJoin (Set); CalculationPassValue and CoalesceEmpty
                ' again from String; Current (Tuple); and finally Call (Other).
                oGroup = New QueryFunctionGroup(Me, "C", "C", "C", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' D gets 19 entries: the five Dimension-group entries first, then DataMember and
                ' DefaultMember, DistinctCount, and eleven Set entries from Descendants - Level to
                ' DrillupMember. Three of them share the Name Dimension, so inside the bucket only
                ' DisplayName and Syntax tell them apart.
                oGroup = New QueryFunctionGroup(Me, "D", "D", "D", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' E holds only Except and Extract from the Set group.
                oGroup = New QueryFunctionGroup(Me, "E", "E", "E", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' F gets FirstChild and FirstSibling from the Member group, followed by Filter
                ' from the Set group.
                oGroup = New QueryFunctionGroup(Me, "F", "F", "F", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' G holds only the two Generate entries, whose Names carry the suffixes " - Set"
                ' and " - String".
                oGroup = New QueryFunctionGroup(Me, "G", "G", "G", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' H gets the Hierarchy group's two Hierarchy entries, then Head and Hierarchize
                ' from the Set group.
                oGroup = New QueryFunctionGroup(Me, "H", "H", "H", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                oGroup = New QueryFunctionGroup(Me, "I", "I", "I", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' No Name in the catalogue starts with J, so this group stays empty. It is still
                ' added, which is why the index always has exactly 26 groups whatever the
                ' catalogue holds.
                oGroup = New QueryFunctionGroup(Me, "J", "J", "J", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' K receives all six KPI entries, in the order ListKPIFunctions adds them, and
                ' nothing else.
                oGroup = New QueryFunctionGroup(Me, "K", "K", "K", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' L gets 16 entries: Level and two Levels; LinkMember, Lag, LastChild, LastSibling
                ' and Lead; the five LinReg entries and LookupCube; LastPeriods; and LookupCube
                ' again from String. LinkMember comes before Lag because the Member group lists it
                ' earlier.
                oGroup = New QueryFunctionGroup(Me, "L", "L", "L", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' M gets nine entries: Members (Member); Max, Median and Min; Members - Dimension,
                ' - Hierarchy and - Level plus Mtd (Set); and MemberToStr (String). That makes
                ' four Members variants in one bucket.
                oGroup = New QueryFunctionGroup(Me, "M", "M", "M", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' N gets seven entries: NextMember, then NameToSet and NonEmptyCrossJoin, then the
                ' four String-group Name entries.
                oGroup = New QueryFunctionGroup(Me, "N", "N", "N", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' O gets OpeningPeriod, Ordinal and Order, one each from the Member, Numeric and
                ' Set groups.
                oGroup = New QueryFunctionGroup(Me, "O", "O", "O", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' P gets ParallelPeriod, Parent and PrevMember, then Predict, PeriodsToDate and
                ' Properties, six in all.
                oGroup = New QueryFunctionGroup(Me, "P", "P", "P", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' Q holds only Qtd.
                oGroup = New QueryFunctionGroup(Me, "Q", "Q", "Q", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' R holds Rank and RollupChildren, both from the Numeric group.
                oGroup = New QueryFunctionGroup(Me, "R", "R", "R", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' S gets 14 entries, opening with SetToArray because the Array group is added
                ' first. They run through StrToMember, the six Numeric S entries, four Set entries
                ' and SetToStr, and end with StrToTuple from the Tuple group.
                oGroup = New QueryFunctionGroup(Me, "S", "S", "S", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' T gets Tail, ToggleDrillState, TopCount, TopPercent and TopSum from the Set
                ' group, then TupleToStr from String.
                oGroup = New QueryFunctionGroup(Me, "T", "T", "T", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' U gets seven entries: UniqueName from the Hierarchy group first, Union, then
                ' UserName and four UniqueName entries from the String group. Two of those share
                ' both Name and DisplayName.
                oGroup = New QueryFunctionGroup(Me, "U", "U", "U", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' V gets ValidMeasure, then Value, Var, Variance, VarianceP and VarP, and finally
                ' VisualTotals.
                oGroup = New QueryFunctionGroup(Me, "V", "V", "V", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' W holds only Wtd.
                oGroup = New QueryFunctionGroup(Me, "W", "W", "W", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' No Name starts with X, so this group is added empty.
                oGroup = New QueryFunctionGroup(Me, "X", "X", "X", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' Y holds only Ytd.
                oGroup = New QueryFunctionGroup(Me, "Y", "Y", "Y", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

                ' No Name starts with Z. This last group is added empty, closing the 26-group
                ' index.
                oGroup = New QueryFunctionGroup(Me, "Z", "Z", "Z", GroupTypeEnum.Server)
                ExtractFunctions(oGroup)
                mvarAZFunctionGroups.Add(oGroup)

            End If

            ' The same live collection is returned whether it was just built or cached. Clearing
            ' it through this reference causes the next read to rebuild it.
            Return mvarAZFunctionGroups
        End Get
    End Property
    ''' <summary>
    ''' Appends to MyGroup every catalogue entry whose Name starts with MyGroup.Name, ignoring case.
    ''' It walks groups in catalogue order and entries in insertion order, appending matches as
    ''' found, so a bucket is never sorted, and a Name present in two categories is appended twice.
    ''' Only MyGroup.QueryFunctions changes. MyGroup is never reassigned, so the caller's variable
    ''' still refers to the same object after the ByRef call.
    ''' </summary>
    Private Sub ExtractFunctions(ByRef MyGroup As QueryFunctionGroup)
        ' If the catalogue is missing or empty, MyGroup is left as it was, which for a new letter
        ' group means empty.
        If Not Me.QueryFunctionGroups Is Nothing Then
            If Me.QueryFunctionGroups.Count > 0 Then

                For Each grpFun As QueryFunctionGroup In Me.QueryFunctionGroups
                    ' A category group whose function list is Nothing or empty is skipped rather
                    ' than enumerated.
                    If Not grpFun.QueryFunctions Is Nothing AndAlso grpFun.QueryFunctions.Count > 0 Then

                        For Each groupFunctions As QueryFunction In grpFun.QueryFunctions
                            ' Entries with a Nothing or empty Name are skipped before Left is
                            ' reached, so they never land in any letter bucket, whatever their
                            ' DisplayName.
                            If Not groupFunctions.Name Is Nothing AndAlso groupFunctions.Name <> "" Then

                                If Left(groupFunctions.Name.ToUpper, 1).Equals(MyGroup.Name.ToUpper) Then
                                    ' The QueryFunction reference held by the category group is
                                    ' passed as is. This method creates no new function objects.
                                    MyGroup.QueryFunctions.Add(groupFunctions)
                                End If

                            End If
                        Next

                    End If
                Next

            End If
        End If

    End Sub

#Region " *** TMDL Query Functions *** "

#Region " *** OLAP Array Functions *** "
    ''' <summary>
    ''' Builds the single-entry array group. Its one entry, SetToArray, becomes the first S entry in
    ''' the letter index, because this group is added first.
    ''' </summary>
    Private Sub ListOlapArrayFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        ' GroupTypeEnum.Server is used for every group in this class, letter groups included, so
        ' the type does not distinguish category groups from letter groups.
        oGroup = New QueryFunctionGroup(Me, "Array Functions", "Array Functions", "Array Functions", GroupTypeEnum.Server)

        ' Each entry is constructed with the group it is about to join. Name must be set before
        ' the letter index is built, because ExtractFunctions drops entries whose Name is Nothing
        ' or empty.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "SetToArray"
        oFunction.DisplayName = "SetToArray"
        oFunction.Description = "Converts one or more sets to an array for use in a user-defined function."
        oFunction.Syntax = "SetToArray(«Set»[, «Set»]...[, «Numeric_Expression»])"
        ' Empty text fields are assigned "" explicitly. ExtractFunctions checks only Name, so an
        ' empty Comment or Example has no effect on indexing.
        oFunction.Comment = ""
        oFunction.Example = "SetToArray(Geography.Members, Measures.Sale)"
        oGroup.QueryFunctions.Add(oFunction)

        ' Adding the group is the last step. Without it the entries built above would be reachable
        ' neither through QueryFunctionGroups nor through the letter index.
        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** OLAP Dimension Functions *** "
    ''' <summary>
    ''' Five entries: three share the Name Dimension and two share Dimensions, differing only in
    ''' DisplayName and Syntax. A lookup keyed on Name alone finds several matches. All five land
    ''' together at the front of the D bucket.
    ''' </summary>
    Private Sub ListOlapDimensionFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Dimension Functions", "Dimension Functions", "Dimension Functions", GroupTypeEnum.Server)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "Dimension"
        oFunction.DisplayName = "Dimension - Hierarchy"
        oFunction.Description = "Returns the dimension that contains a specified hierarchy."
        oFunction.Syntax = "«Hierarchy».Dimension"
        oFunction.Comment = ""
        oFunction.Example = "FiscalYear.Dimension returns FiscalYear"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "Dimension"
        oFunction.DisplayName = "Dimension - Level"
        oFunction.Description = "Returns the dimension that contains a specified level."
        oFunction.Syntax = "«Level».Dimension"
        oFunction.Comment = ""
        oFunction.Example = "Year.Dimension returns Time"
        oGroup.QueryFunctions.Add(oFunction)

        ' Third entry named Dimension. Its DisplayName suffix (Member, after Hierarchy and Level)
        ' is what separates it from the other two.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "Dimension"
        oFunction.DisplayName = "Dimension - Member"
        oFunction.Description = "Returns the dimension that contains a specified member."
        oFunction.Syntax = "«Member».Dimension"
        oFunction.Comment = ""
        oFunction.Example = "[1998].Dimension returns Time"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "Dimensions"
        oFunction.DisplayName = "Dimension - Numeric"
        oFunction.Description = "Returns the dimension whose zero-based position within the cube is specified by a numeric expression."
        oFunction.Syntax = "Dimensions(«Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "If dimensions Time, Region, and Product are added to a cube (in that order), then Dimensions(2) returns Region (Measures is always Dimensions(0))."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.Name = "Dimensions"
        oFunction.DisplayName = "Dimension - String"
        oFunction.Description = "Returns the dimension whose name is specified by a string."
        oFunction.Syntax = "Dimensions(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** Hierarch Functions *** "
    ''' <summary>
    ''' Three entries spread over two buckets. Both Hierarchy entries go to H ahead of the Set
    ''' group's Head. UniqueName goes to U, where it comes before Union and the String group's
    ''' UniqueName entries because this group is added third.
    ''' </summary>
    Private Sub ListOlapHierarchyFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Hierarchy Functions", "Hierarchy Functions", "Hierarchy Functions", GroupTypeEnum.Server)

        ' DisplayName is assigned before Name in this and later groups. The order of the two
        ' assignments has no effect, since ExtractFunctions reads Name only when the index is
        ' built, after Init has finished.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Hierarchy - Level"
        oFunction.Name = "Hierarchy"
        oFunction.Description = "Returns a level's hierarchy."
        oFunction.Syntax = "«Level».Hierarchy"
        oFunction.Comment = ""
        oFunction.Example = "[Year].Hierarchy returns Time.FiscalYear"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Hierarchy - Memebr"
        oFunction.Name = "Hierarchy"
        oFunction.Description = "Returns a member's hierarchy."
        oFunction.Syntax = "«Member».Hierarchy"
        oFunction.Comment = ""
        oFunction.Example = "[January].Hierarchy returns Time.FiscalYear"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UniqueName - Hierarchy"
        oFunction.Name = "UniqueName"
        oFunction.Description = "Returns the unique name of a specified hierarchy."
        oFunction.Syntax = "«Hierarchy».UniqueName"
        oFunction.Comment = "The UniqueName function returns the unique name of the object, not the name."
        oFunction.Example = "Time.[Fiscal Year].UniqueName"
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub
#End Region

#Region " *** Level Functions *** "
    ''' <summary>
    ''' Four entries: Ancestors goes to A and opens that bucket, while Level and the two Levels
    ''' entries open the L bucket.
    ''' </summary>
    Private Sub ListOlapLevelFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Level Functions", "Level Functions", "Level Functions", GroupTypeEnum.Server)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ancestors - Level"
        oFunction.Name = "Ancestors"
        ' Description is built in two += steps. The pieces are joined with no separator, so any
        ' break between them has to be written into the text itself, as the <BR> closing the first
        ' piece does here.
        oFunction.Description = "Returns all ancestors of «Member» at the level specified in «Level».<BR>"
        oFunction.Description += "The set of returned members must all be from the same hierarchy, but «Level» does not need to be a level of the same hierarchy as «Member»."
        oFunction.Syntax = "Ancestors(«Member», «Level»)"
        oFunction.Comment = "Unlike the Ancestor function, Ancestors is a set value expression; it returns a set, not a member."
        ' Example is built the same way from three pieces, producing the pieces back to back as
        ' one string.
        oFunction.Example = "If the Geography dimension includes levels Country, State, and City, the following functions return the following values:"
        oFunction.Example += "Ancestors([Los Angeles], Country)  returns  {USA}<BR>"
        oFunction.Example += "Ancestors([Los Angeles], State)  returns  {California}<BR>"
        oGroup.QueryFunctions.Add(oFunction)

        ' Level and the two Levels entries share their first letter with LinkMember and Lag from
        ' the Member group. Because Level Functions is added earlier, these three come first in L.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Level - Member"
        oFunction.Name = "Level"
        oFunction.Description = "Returns a member's level."
        oFunction.Syntax = "«Member».Level"
        oFunction.Comment = ""
        oFunction.Example = "If the Time dimension has levels All, Year, Quarter, Month, Week, and Day, then: <BR><BR> January.Level returns the Month level. <BR> January.Level.Name returns the name of the Month level."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Level - Numeric"
        oFunction.Name = "Levels"
        oFunction.Description = "Returns the level whose position in a dimension is specified by a numeric expression."
        oFunction.Syntax = "«Dimension».Levels(«Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "If the Time dimension has levels All, Year, Quarter, Month, Week, and Day, then: <BR><BR> Time.Levels(2) returns the Quarter level."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Level - String"
        oFunction.Name = "Levels"
        oFunction.Description = "Returns the level whose name is specified by a string expression."
        oFunction.Syntax = "Levels(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "Levels (Year)returns the Year level."
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub
#End Region

#Region " *** Logical Functions *** "
    Private Sub ListOlapLogicalFunctions()
        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Logical Functions", "Logical Functions", "Logical Functions", GroupTypeEnum.Server)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Is"
        oFunction.Name = "Is"
        oFunction.Description = "Returns TRUE if two compared objects are equivalent, FALSE otherwise."
        oFunction.Syntax = "«Object_1» Is «Object_2»"
        oFunction.Comment = "The Is function is typically used for tuples and members to determine whether the objects are idempotent."
        oFunction.Example = "The following example returns FALSE:<BR>"
        oFunction.Example += "Time.[1996] Is NULL"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IsAncestor"
        oFunction.Name = "IsAncestor"
        oFunction.Description = "Returns TRUE if a specified member is an ancestor of another specified member, FALSE otherwise."
        oFunction.Syntax = "IsAncestor(«Member1»,«Member2»)"
        oFunction.Comment = "This function returns TRUE if the member indicated in «Member1» is an ancestor of the member specified in «Member2»."
        oFunction.Example = "The following example returns TRUE if [Time].CurrentMember is an ancestor of [Time].[January]:<BR>"
        oFunction.Example += "IsAncestor([Time].CurrentMember, [Time].[January])"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IsEmpty"
        oFunction.Name = "IsEmpty"
        oFunction.Description = "Determines if an expression evaluates to the empty cell value."
        oFunction.Syntax = "IsEmpty(«Value_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "IsEmpty(Measures.CurrentMember) returns TRUE if Measures.CurrentMember is an empty cell."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IsGeneration"
        oFunction.Name = "IsGeneration"
        oFunction.Description = "Returns TRUE if a specified member is in a specified generation, FALSE otherwise."
        oFunction.Syntax = "IsGeneration(«Member»,«Numeric_Expression»)"
        ' Comment is built from four pieces, each ending in a space, so the sentences stay
        ' separated after concatenation.
        oFunction.Comment = "This function returns TRUE if the member indicated in «Member» is in the generation specified in «Numeric_Expression». "
        oFunction.Comment += "For the purposes of generation indexing, leaf members are generation index 0. "
        oFunction.Comment += "All other members are part of the reunion of their children generation + 1. "
        oFunction.Comment += "Because of this, a specific member could belong to more than one generation."
        oFunction.Example = "The following example returns TRUE if [Time].CurrentMember is part of the second generation:<BR>"
        oFunction.Example += "IsGeneration([Time].CurrentMember, 2)"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IsIsLeaf"
        oFunction.Name = "IsLeaf"
        oFunction.Description = "Returns TRUE if a specified member is a leaf member, FALSE otherwise."
        oFunction.Syntax = "IsLeaf(«Member»)"
        oFunction.Comment = "This function returns TRUE if the member indicated in «Member» is a leaf member."
        oFunction.Example = "The following example returns TRUE if [Time].CurrentMember is a leaf member:<BR>"
        oFunction.Example += "IsLeaf([Time].CurrentMember)"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IsSibling"
        oFunction.Name = "IsSibling"
        oFunction.Description = "Returns TRUE if a specified member is a sibling of another specified member, FALSE otherwise."
        oFunction.Syntax = "IsSibling(«Member1»,«Member2»)"
        oFunction.Comment = "This function returns TRUE if the member indicated in «Member 1» is a sibling of the member specified in «Member 2»."
        oFunction.Example = "The following example returns TRUE if [Time].[1995] is a sibling of [Time].[1997]:<BR>"
        oFunction.Example += "IsSibling([Time].[1995], [Time].[1997])"
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** Member Functions *** "
    ''' <summary>
    ''' Twenty-two entries whose Names span twelve letters (A, C, D, F, I, L, M, N, O, P, S, V).
    ''' They are not in alphabetical order; LinkMember is listed before DefaultMember and Lag. The
    ''' letter index keeps this order, so within L, LinkMember precedes Lag.
    ''' </summary>
    Private Sub ListOlapMemberFunctions()
        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Member Functions", "Member Functions", "Member Functions", GroupTypeEnum.Server)

        ' Becomes the second A entry, right after the Level group's Ancestors. The prefix match
        ' treats the two Names alike even though they differ by the trailing s.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ancestor"
        oFunction.Name = "Ancestor"
        oFunction.Description = "Returns the ancestor of a member at a specified level."
        oFunction.Syntax = "Ancestor(«Member», «Level»)"
        oFunction.Comment = ""
        oFunction.Example = "If the Geography dimension includes levels Country, State, and City, then the following functions return the following values.<BR><BR>Function  Ancestor(Seattle, Country) returns USA<BR>Function  Ancestor(Seattle, State) returns Washington"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "ClosingPeriod"
        oFunction.Name = "ClosingPeriod"
        oFunction.Description = "Returns the last sibling among the descendants of a member at a level."
        oFunction.Syntax = "ClosingPeriod([«Level»[, «Member»]])"
        oFunction.Comment = ""
        oFunction.Example = "ClosingPeriod(Month, [1991]) returns [1991].December."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Cousin"
        oFunction.Name = "Cousin"
        oFunction.Description = "Returns the member with the same relative position under a member as the member specified."
        oFunction.Syntax = "Cousin(«Member1», «Member2»)"
        oFunction.Comment = ""
        oFunction.Example = "Cousin([1996].March, [1994]) <BR><BR>This example yields the member [1994].March."
        oGroup.QueryFunctions.Add(oFunction)

        ' CurrentMember is the third and last Member entry in C, ahead of the ten Numeric C
        ' entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CurrentMember"
        oFunction.Name = "CurrentMember"
        oFunction.Description = "Returns the current member along a dimension during an iteration."
        oFunction.Syntax = "«Dimension».CurrentMember"
        oFunction.Comment = "During an iteration through a set of dimension members, at each step in the iteration the member being operated upon is the current member. This function returns that member."
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DataMember"
        oFunction.Name = "DataMember"
        oFunction.Description = "Returns the system-generated data member that is associated with a nonleaf member of a dimension."
        oFunction.Syntax = "«Member».DataMember"
        oFunction.Comment = "Returns «Member» if «Member» is a leaf member, or if the nonleaf member does not have an associated data member."
        oFunction.Example = "The following example returns the data member for the [Location].[UK] nonleaf member:<BR>"
        ' Example = Example + ... here has the same effect as the += used in other groups: plain
        ' concatenation with no separator.
        oFunction.Example = oFunction.Example + "[Location].[UK].DataMember"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinkMember"
        oFunction.Name = "LinkMember"
        oFunction.Description = "Returns the member equivalent to a specified member in a specified hierarchy."
        oFunction.Syntax = "LinkMember(«Member», «Hierarchy»)"
        oFunction.Comment = "Returns «Member» if «Member» is a leaf member, or if the nonleaf member does not have an associated data member."
        oFunction.Example = "The following example returns [Fiscal Year].[1999].[Qtr1].[Jan].[12]:<BR>"
        oFunction.Example = oFunction.Example + "LinkMember([Calendar].[1999].[Jan].[12], [Fiscal Year])"
        oGroup.QueryFunctions.Add(oFunction)

        ' DefaultMember follows DataMember in the D bucket, after all five Dimension-group
        ' entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DefaultMember"
        oFunction.Name = "DefaultMember"
        oFunction.Description = "Returns the default member of a dimension."
        oFunction.Syntax = "«Dimension».DefaultMember"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "FirstChild"
        oFunction.Name = "FirstChild"
        oFunction.Description = "Returns the first child of a member."
        oFunction.Syntax = "«Member».FirstChild"
        oFunction.Comment = ""
        oFunction.Example = "If the Time dimension has levels (All), Year, Quarter, and Month, and member All-Time, then:<BR><BR> Time.DefaultMember returns All-Time."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "FirstSibling"
        oFunction.Name = "FirstSibling"
        oFunction.Description = "Returns the first child of the parent of a member."
        oFunction.Syntax = "«Member».FirstSibling"
        oFunction.Comment = ""
        oFunction.Example = "May.FirstSibling returns April (assuming that the parent level is quarters)."
        oGroup.QueryFunctions.Add(oFunction)

        ' The bare Name Item is used only here. The Tuple group's two Item entries carry suffixes,
        ' and all three land in I.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Item"
        oFunction.Name = "Item"
        oFunction.Description = "Returns a member from a tuple."
        oFunction.Syntax = "«Tuple».Item(«Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "Time.Year.Members.Item(0) returns [1994] <BR><BR> or <BR><BR>{([1994],Sales), ([1995],Sales), ([1996],Sales)}.Item(0) returns ([1994],Sales)."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Lag"
        oFunction.Name = "Lag"
        oFunction.Description = "Returns a member prior to the specified member along the member's dimension."
        oFunction.Syntax = "«Member».Lag(«Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "If the levels in the Time dimension include Year and Month, then: <BR><BR>[1995].February.Lag(3) returns [1994].November"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LastChild"
        oFunction.Name = "LastChild"
        oFunction.Description = "Returns the last child of a member."
        oFunction.Syntax = "«Member».LastChild"
        oFunction.Comment = ""
        oFunction.Example = "If a Time dimension includes Year, Quarter, Month, Week, and Day, then: <BR><BR>1995.LastChild returns December."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LastSibling"
        oFunction.Name = "LastSibling"
        oFunction.Description = "Returns the last child of the parent of a member."
        oFunction.Syntax = "«Member».LastSibling"
        oFunction.Comment = ""
        oFunction.Example = "May.LastSibling returns June (assuming that the parent level is quarters)."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Lead"
        oFunction.Name = "Lead"
        oFunction.Description = "Returns a member further along the specified member's dimension."
        oFunction.Syntax = "«Member».Lead(«Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = "If the levels in the Time dimension include Year and Month, then: <BR><BR>[1994].November.Lead(3) returns [1995].February."
        oGroup.QueryFunctions.Add(oFunction)

        ' Plain Members, the first entry of the M bucket. The Set group adds three more entries
        ' whose Names start with Members and carry a suffix.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Members"
        oFunction.Name = "Members"
        oFunction.Description = "Returns the set of all members that belong to a specified dimension, hierarchy or level."
        oFunction.Syntax = "«Dimension».Members | «Hierarchy».Members | «Level».Members"
        oFunction.Comment = ""
        oFunction.Example = "Geography.Members returns the set of all members in the Geography dimension.<BR><BR>Time.Quarterly.Members returns the set of all members in the Quarters hierarchy of the Time dimension.<BR><BR>If the Year level contains [1994], [1995], and [1996], then: <BR><BR> Year.Members returns the set {[1994], [1995], [1996]}."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "NextMember"
        oFunction.Name = "NextMember"
        oFunction.Description = "Returns the next member in the level that contains a specified member."
        oFunction.Syntax = "«Member».NextMember"
        oFunction.Comment = ""
        oFunction.Example = "If the Year level consists of 1994, 1995, and 1996, then: <BR><BR> [1994].NextMember returns [1995]."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "OpeningPeriod"
        oFunction.Name = "OpeningPeriod"
        oFunction.Description = "Returns the first sibling among the descendants of a member at a level."
        oFunction.Syntax = "OpeningPeriod([«Level»[, «Member»]])"
        oFunction.Comment = ""
        oFunction.Example = "OpeningPeriod(Month, [1991]) returns [1991].January."
        oGroup.QueryFunctions.Add(oFunction)

        ' Example is assembled from seven pieces. The <BR><BR> tags ending some pieces are the
        ' only separators between its four cases.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "ParallelPeriod"
        oFunction.Name = "ParallelPeriod"
        oFunction.Description = "Returns a member from a prior period in the same relative position as a specified member."
        oFunction.Syntax = "ParallelPeriod([«Level»[, «Numeric_Expression»[, «Member»]]])"
        oFunction.Comment = ""
        oFunction.Example = "ParallelPeriod(Year, 2, [96 Qtr 3]) returns [94 Qtr 3] <BR><BR>"
        oFunction.Example = oFunction.Example + "ParallelPeriod(Year,2) returns the parallel period of Time.CurrentMember, two years ago. "
        oFunction.Example = oFunction.Example + "That is, if Time.CurrentMember is [1993June], then the returned member is [1991June]. <BR><BR>"
        oFunction.Example = oFunction.Example + "ParallelPeriod(Year) returns the parallel period of Time.CurrentMember from last year. "
        oFunction.Example = oFunction.Example + "That is, if Time.CurrentMember is [1993June], then the returned member is [1992June]. <BR><BR> "
        oFunction.Example = oFunction.Example + "ParallelPeriod() <BR> For example, if Time.CurrentMember is [1993June], then the returned member is [1993March]. "
        oFunction.Example = oFunction.Example + "The parent of ([1993June] is Quarter2, whose immediately prior sibling is Quarter1, in which the parallel period is [1993March]."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Parent"
        oFunction.Name = "Parent"
        oFunction.Description = "Returns the parent of a member."
        oFunction.Syntax = "«Member».Parent"
        oFunction.Comment = ""
        oFunction.Example = "If the Geography dimension includes State and Country, then California.Parent returns USA."
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "PrevMember"
        oFunction.Name = "PrevMember"
        oFunction.Description = "Returns the previous member in the level that contains a specified member."
        oFunction.Syntax = "«Member».PrevMember"
        oFunction.Comment = ""
        oFunction.Example = "[1996].PrevMember returns [1995]."
        oGroup.QueryFunctions.Add(oFunction)

        ' StrToMember becomes the second S entry, right after the Array group's SetToArray.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StrToMember"
        oFunction.Name = "StrToMember"
        oFunction.Description = "Returns a member from a string expression in Multidimensional Expressions (MDX) format."
        oFunction.Syntax = "StrToMember(«String_Expression»)"
        oFunction.Comment = "The StrToMember function is typically employed with user-defined functions"
        oFunction.Example = "The following example returns the member Time.[1996]:<BR>"
        oFunction.Example = oFunction.Example + "StrToMember('Time.[1996]')"
        oGroup.QueryFunctions.Add(oFunction)

        ' ValidMeasure is the only Member entry whose Name starts with V, and it opens the V
        ' bucket ahead of the Numeric group's Value and variance entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "ValidMeasure"
        oFunction.Name = "ValidMeasure"
        oFunction.Description = "Returns a valid measure in a virtual cube by forcing inapplicable dimensions to their top level."
        oFunction.Syntax = "ValidMeasure(«Tuple»)"
        oFunction.Comment = "Consider a virtual cube named ExchSales derived from cubes Sales and ExchRate. The Sales cube contains dimensions Time, Products, and Customers, and the measure Sale in dollars. The ExchRate cube contains dimensions Time and Currency, and the measure Rate. To create a calculated member YenSale that returns the value of each sale in Yen, the (All) level must be specified for each dimension not present in the ExchRate cube for there to be a value present in the virtual cube cell. This can be cumbersome for virtual cubes where a number of dimensions are not common between the underlying cubes. The ValidMeasure function ensures the measure's value is taken from the appropriate cell at the (All) level for each dimension not in common. "
        oFunction.Example = "The following two MDX expressions are equivalent: <BR><BR> YenSale = Sum({Descendants(Time.CurrentMember, Day}}, Sale * (Currency.Yen, AllProducts, AllCustomers)) <BR><BR> YenSale = Sum({Descendants(Time.CurrentMember, Day}}, Sale * ValidMeasure(Currency.Yen)) "
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** Numeric Functions *** "
    ''' <summary>
    ''' Thirty-eight entries, the second-largest group. Count appears four times under one Name,
    ''' distinguished by DisplayName and Syntax. IIf, CalculationPassValue, CoalesceEmpty and
    ''' LookupCube recur in the String group, so each of these lands twice in its letter bucket.
    ''' </summary>
    Private Sub ListOlapNumericFunctions()
        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Numeric Functions", "Numeric Functions", "Numeric Functions", GroupTypeEnum.Server)

        ' Aggregate and Avg follow Ancestors and Ancestor in A, ahead of the six Set entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Aggregate"
        oFunction.Name = "Aggregate"
        oFunction.Description = "Returns a calculated value using the appropriate aggregate function, based on the aggregation type of the member."
        oFunction.Syntax = "Aggregate(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Avg"
        oFunction.Name = "Avg"
        oFunction.Description = "Returns the average value of a numeric expression evaluated over a set."
        oFunction.Syntax = "Avg(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CalculationCurrentPass"
        oFunction.Name = "CalculationCurrentPass"
        oFunction.Description = "Returns the current calculation pass of a cube for the specified query context."
        oFunction.Syntax = "CalculationCurrentPass()"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CalculationPassValue"
        oFunction.Name = "CalculationPassValue"
        oFunction.Description = "Returns the value of a Multidimensional Expressions (MDX) expression evaluated over the specified calculation pass of a cube."
        oFunction.Syntax = "CalculationPassValue(«Numeric_Expression», «Pass_Value»[, «Access_Flag»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CoalesceEmpty"
        oFunction.Name = "CoalesceEmpty"
        oFunction.Description = ""
        oFunction.Syntax = "CoalesceEmpty(«Numeric_Expression»[, «Numeric_Expression»]...)"
        oFunction.Comment = ""
        oFunction.Example = "CoalesceEmpty(Measures.CurrentMember, -99)"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Correlation"
        oFunction.Name = "Correlation"
        oFunction.Description = "Returns the correlation of two series evaluated over a set."
        oFunction.Syntax = "Correlation(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' The four entries named Count are added one after another, so they stay consecutive in
        ' the C bucket, directly after Correlation.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Count - Dimension"
        oFunction.Name = "Count"
        oFunction.Description = "Returns the number of dimensions in a cube, including the [Measures] dimension."
        oFunction.Syntax = "Dimensions.Count"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Count - Level"
        oFunction.Name = "Count"
        oFunction.Description = "Returns the number of levels in a dimension or hierarchy, including the [All] level if applicable."
        oFunction.Syntax = "«Dimension»|«Hierarchy».Levels.Count"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Count - Set - Syntax 1"
        oFunction.Name = "Count"
        oFunction.Description = "Returns the number of cells in a set. This syntax allows empty cells to be excluded or included with the use of the ExcludeEmpty or IncludeEmpty flags, respectively."
        oFunction.Syntax = "Count(«Set»[, ExcludeEmpty | IncludeEmpty])"
        oFunction.Comment = ""
        oFunction.Example = "Count({Time.Month.Members})"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Count - Set - Syntax 2"
        oFunction.Name = "Count"
        oFunction.Description = "Returns the number of cells in a set, with empty cells included."
        oFunction.Syntax = "«Set».Count"
        oFunction.Comment = ""
        oFunction.Example = "Time.Month.Members.Count"
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Covariance"
        oFunction.Name = "Covariance"
        oFunction.Description = "Returns the population covariance of two series evaluated over a set, using the biased population formula."
        oFunction.Syntax = "Covariance(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CovarianceN"
        oFunction.Name = "CovarianceN"
        oFunction.Description = "Returns the sample covariance of two series evaluated over a set, using the unbiased population formula."
        oFunction.Syntax = "CovarianceN(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DistinctCount"
        oFunction.Name = "DistinctCount"
        oFunction.Description = "Returns the number of distinct, non-empty tuples in a set."
        oFunction.Syntax = "DistinctCount(«Set»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IIf"
        oFunction.Name = "IIf"
        oFunction.Description = "Returns one of two numeric or string values determined by a logical test."
        oFunction.Syntax = "IIf(«Logical_Expression», «Numeric Expression1», «Numeric Expression2»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)


        ' The five LinReg entries and LookupCube give this group six of the 16 entries in the L
        ' bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinRegIntercept"
        oFunction.Name = "LinRegIntercept"
        oFunction.Description = "Calculates the linear regression of a set and returns the value of b in the regression line y = ax + b."
        oFunction.Syntax = "LinRegIntercept(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinRegPoint"
        oFunction.Name = "LinRegPoint"
        oFunction.Description = "Calculates the linear regression of a set and returns the value of y in the regression line y = ax + b."
        oFunction.Syntax = "LinRegPoint(«Numeric_Expression», «Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinRegR2"
        oFunction.Name = "LinRegR2"
        oFunction.Description = "Calculates the linear regression of a set and returns R2 (the coefficient of determination)."
        oFunction.Syntax = "LinRegR2(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinRegSlope"
        oFunction.Name = "LinRegSlope"
        oFunction.Description = "Calculates the linear regression of a set and returns the value of a in the regression line y = ax + b."
        oFunction.Syntax = "LinRegSlope(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LinRegVariance"
        oFunction.Name = "LinRegVariance"
        oFunction.Description = "Calculates the linear regression of a set and returns the variance associated with the regression line y = ax + b."
        oFunction.Syntax = "LinRegVariance(«Set», «Numeric_Expression»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LookupCube"
        oFunction.Name = "LookupCube"
        oFunction.Description = "Returns the value of a Multidimensional Expressions (MDX) expression evaluated over another specified cube in the same database."
        oFunction.Syntax = "LookupCube(«Cube_String», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Max"
        oFunction.Name = "Max"
        oFunction.Description = "Returns the maximum value of a numeric expression evaluated over a set."
        oFunction.Syntax = "Max(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Median"
        oFunction.Name = "Median"
        oFunction.Description = "Returns the median value of a numeric expression evaluated over a set."
        oFunction.Syntax = "Median(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Min"
        oFunction.Name = "Min"
        oFunction.Description = "Returns the minimum value of a numeric expression evaluated over a set."
        oFunction.Syntax = "Min(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ordinal"
        oFunction.Name = "Ordinal"
        oFunction.Description = "Returns the zero-based ordinal value associated with a level."
        oFunction.Syntax = "«Level».Ordinal"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Predict"
        oFunction.Name = "Predict"
        oFunction.Description = "Returns a value of a numeric expression evaluated over a data mining model."
        oFunction.Syntax = "Predict(«Mining Model Name», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Rank and RollupChildren are the only R entries in the catalogue.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Rank"
        oFunction.Name = "Rank"
        oFunction.Description = "Returns the one-based rank of a specified tuple in a specified set."
        oFunction.Syntax = "Rank(«Tuple», «Set»[, «Calc_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "RollupChildren"
        oFunction.Name = "RollupChildren"
        oFunction.Description = "Returns a value generated by rolling up the values of the children of a specified member using the specified unary operator."
        oFunction.Syntax = "RollupChildren(«Member», «String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Stddev, StddevP, Stdev and StdevP are four entries with distinct Names. All four go to S
        ' in this order, after StrToMember.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Stddev"
        oFunction.Name = "Stddev"
        oFunction.Description = "Returns the sample standard deviation of a numeric expression evaluated over a set, using the unbiased population formula."
        oFunction.Syntax = "Stdev(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StddevP"
        oFunction.Name = "StddevP"
        oFunction.Description = "Returns the population standard deviation of a numeric expression evaluated over a set, using the biased population formula."
        oFunction.Syntax = "StdevP(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Stdev"
        oFunction.Name = "Stdev"
        oFunction.Description = "Returns the sample standard deviation of a numeric expression evaluated over a set, using the unbiased population formula."
        oFunction.Syntax = "Stdev(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StdevP"
        oFunction.Name = "StdevP"
        oFunction.Description = "Returns the population standard deviation of a numeric expression evaluated over a set, using the biased population formula."
        oFunction.Syntax = "StdevP(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StrToValue"
        oFunction.Name = "StrToValue"
        oFunction.Description = "Returns a value from a string expression."
        oFunction.Syntax = "StrToValue(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Sum"
        oFunction.Name = "Sum"
        oFunction.Description = "Returns the sum of a numeric expression evaluated over a set."
        oFunction.Syntax = "Sum(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Value"
        oFunction.Name = "Value"
        oFunction.Description = "Returns the value of a measure."
        oFunction.Syntax = "«Member».Value"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Var, Variance, VarianceP and VarP, together with Value above, are the five Numeric
        ' entries in the V bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Var"
        oFunction.Name = "Var"
        oFunction.Description = "Returns the sample variance of a numeric expression evaluated over a set, using the unbiased population formula."
        oFunction.Syntax = "Var(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Variance"
        oFunction.Name = "Variance"
        oFunction.Description = "Returns the sample variance of a numeric expression evaluated over a set, using the unbiased population formula."
        oFunction.Syntax = "Var(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "VarianceP"
        oFunction.Name = "VarianceP"
        oFunction.Description = "Returns the population variance of a numeric expression evaluated over a set, using the biased population formula."
        oFunction.Syntax = "VarP(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "VarP"
        oFunction.Name = "VarP"
        oFunction.Description = "Returns the population variance of a numeric expression evaluated over a set, using the biased population formula."
        oFunction.Syntax = "VarP(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** Set Functions *** "
    ''' <summary>
    ''' Fifty-three entries, the largest group. Many Names carry a " - " suffix, such as Ancestors -
    ''' Distance or Members - Hierarchy, so Name is not always the bare function keyword.
    ''' ExtractFunctions reads only the first character, so the suffix never changes which bucket an
    ''' entry joins.
    ''' </summary>
    Private Sub ListOlapSetFunctions()
        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Set Functions", "Set Functions", "Set Functions", GroupTypeEnum.Server)

        ' AddCalculatedMembers starts the six Set entries that close the A bucket and bring it to
        ' ten.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "AddCalculatedMembers"
        oFunction.Name = "AddCalculatedMembers"
        oFunction.Description = "Returns a set generated by adding calculated members to a specified set."
        oFunction.Syntax = "AddCalculatedMembers(«Set»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ancestors - Level"
        oFunction.Name = "Ancestors - Level "
        oFunction.Description = "Returns a set of all the ancestors of a member at a specified level or distance."
        oFunction.Syntax = "Ancestors(«Member», «Level»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ancestors - Distance"
        oFunction.Name = "Ancestors - Distance"
        oFunction.Description = "Returns a set of all the ancestors of a member at a specified level or distance."
        oFunction.Syntax = "Ancestors(«Member», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "AllMembers - Dimension"
        oFunction.Name = "AllMembers - Dimension"
        oFunction.Description = "Returns a set containing all members of the specified dimension or level, including calculated members."
        oFunction.Syntax = "«Dimension».AllMembers"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "AllMembers - Level"
        oFunction.Name = "AllMembers - Level"
        oFunction.Description = "Returns a set containing all members of the specified dimension or level, including calculated members."
        oFunction.Syntax = "«Level».AllMembers"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ascendants"
        oFunction.Name = "Ascendants"
        oFunction.Description = "Returns the set of the ascendants of a specified member."
        oFunction.Syntax = "Ascendants(«Member»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' The three Bottom entries are the whole B bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "BottomCount"
        oFunction.Name = "BottomCount"
        oFunction.Description = "Returns a specified number of items from the bottom of a set, optionally ordering the set first."
        oFunction.Syntax = "BottomCount(«Set», «Count»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "BottomPercent"
        oFunction.Name = "BottomPercent"
        oFunction.Description = "Sorts a set and returns the specified number of bottommost elements whose cumulative total is at least a specified percentage."
        oFunction.Syntax = "BottomPercent(«Set», «Percentage», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "BottomSum"
        oFunction.Name = "BottomSum"
        oFunction.Description = "Sorts a set using a numeric expression and returns the specified number of bottommost elements whose sum is at least a specified value."
        oFunction.Syntax = "BottomSum(«Set», «Value», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Children and CrossJoin come after the ten Numeric C entries and before the String
        ' group's C entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Children"
        oFunction.Name = "Children"
        oFunction.Description = "Returns the children of a member."
        oFunction.Syntax = "«Member».Children"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CrossJoin"
        oFunction.Name = "CrossJoin"
        oFunction.Description = "Returns the cross product of two sets."
        oFunction.Syntax = "Crossjoin(«Set1», «Set2»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Descendants - Level starts the eleven Set entries in D, which follow the Dimension,
        ' Member and Numeric D entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Descendants - Level"
        oFunction.Name = "Descendants - Level"
        oFunction.Description = "Returns the set of descendants of a member at a specified level or distance, optionally including or excluding descendants in other levels."
        oFunction.Syntax = "Descendants(«Member», [«Level»[, «Desc_flags»]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Descendants - Distance"
        oFunction.Name = "Descendants - Distance"
        oFunction.Description = "Returns the set of descendants of a member at a specified level or distance, optionally including or excluding descendants in other levels."
        oFunction.Syntax = "Descendants(«Member», «Distance»[, «Desc_flags»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Distinct"
        oFunction.Name = "Distinct"
        oFunction.Description = "Returns a set, removing duplicate tuples from a specified set."
        oFunction.Syntax = "Distinct(«Set»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownLevel"
        oFunction.Name = "DrilldownLevel"
        oFunction.Description = "Drills down the members of a set to one level below the lowest level represented in the set, or to one level below an optionally specified level of a member represented in the set."
        oFunction.Syntax = "DrilldownLevel(«Set»[, {«Level» | , «Index»}])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownLevelBottom"
        oFunction.Name = "DrilldownLevelBottom"
        oFunction.Description = "Drills down the bottommost members of a set, at a specified level, to one level below."
        oFunction.Syntax = "DrilldownLevelBottom(«Set», «Count»[, [«Level»][, «Numeric_Expression»]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownLevelTop"
        oFunction.Name = "DrilldownLevelTop"
        oFunction.Description = "Drills down the topmost members of a set, at a specified level, to one level below."
        oFunction.Syntax = "DrilldownLevelTop(«Set», «Count»[, [«Level»][, «Numeric_Expression»]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownMember"
        oFunction.Name = "DrilldownMember"
        oFunction.Description = "Drills down the members in a specified set that are present in a second specified set."
        oFunction.Syntax = "DrilldownMember(«Set1», «Set2»[, RECURSIVE])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownMemberBottom"
        oFunction.Name = "DrilldownMemberBottom"
        oFunction.Description = "Drills down the members in a specified set that are present in a second specified set, limiting the result set to a specified number of members. Alternatively, it also drills down on a set of tuples."
        oFunction.Syntax = "DrilldownMemberBottom(«Set1», «Set2», «Count»[, [«Numeric_Expression»][, RECURSIVE]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrilldownMemberTop"
        oFunction.Name = "DrilldownMemberTop"
        oFunction.Description = "Drills down the members in a specified set that are present in a second specified set, limiting the result set to a specified number of members."
        oFunction.Syntax = "DrilldownMemberTop(«Set1», «Set2», «Count»[, [«Numeric_Expression»][, RECURSIVE]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrillupLevel"
        oFunction.Name = "DrillupLevel"
        oFunction.Description = "Drills up the members of a set that are below a specified level."
        oFunction.Syntax = "DrillupLevel(«Set»[, «Level»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "DrillupMember"
        oFunction.Name = "DrillupMember"
        oFunction.Description = "Drills up the members in a specified set that are present in a second specified set."
        oFunction.Syntax = "DrillupMember(«Set1», «Set2»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Except and Extract are the whole E bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Except"
        oFunction.Name = "Except"
        oFunction.Description = "Finds the difference between two sets, optionally retaining duplicates."
        oFunction.Syntax = "Except(«Set1», «Set2»[, ALL])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Extract"
        oFunction.Name = "Extract"
        oFunction.Description = "Returns a set of tuples from extracted dimension elements."
        oFunction.Syntax = "Extract(«Set», «Dimension»[, «Dimension»...])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Filter is the last F entry, after FirstChild and FirstSibling.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Filter"
        oFunction.Name = "Filter"
        oFunction.Description = "Returns the set resulting from filtering a specified set based on a search condition."
        oFunction.Syntax = "Filter(«Set», «Search_Condition»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Generate - Set and Generate - String are the only G entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Generate - Set"
        oFunction.Name = "Generate - Set"
        oFunction.Description = "Applies a set to each member of another set and joins the resulting sets by union. Alternatively, returns a concatenated string created by evaluating a string expression over a set."
        oFunction.Syntax = "Generate(«Set1», «Set2»[, ALL])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Generate - String"
        oFunction.Name = "Generate - String"
        oFunction.Description = "Applies a set to each member of another set and joins the resulting sets by union. Alternatively, returns a concatenated string created by evaluating a string expression over a set."
        oFunction.Syntax = "Generate(«Set», «String_Expression»[, «Delimiter»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Head and Hierarchize follow the Hierarchy group's two entries in H.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Head"
        oFunction.Name = "Head"
        oFunction.Description = "Returns the first specified number of elements in a set."
        oFunction.Syntax = "Head(«Set»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Hierarchize"
        oFunction.Name = "Hierarchize"
        oFunction.Description = "Orders the members of a set in a hierarchy."
        oFunction.Syntax = "Hierarchize(«Set»[, POST])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Intersect"
        oFunction.Name = "Intersect"
        oFunction.Description = "Returns the intersection of two input sets, optionally retaining duplicates."
        oFunction.Syntax = "Intersect(«Set1», «Set2»[, ALL])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LastPeriods"
        oFunction.Name = "LastPeriods"
        oFunction.Description = "Returns a set of members prior to and including a specified member."
        oFunction.Syntax = "LastPeriods(«Index»[, «Member»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' These three suffixed Members entries follow Max, Median and Min in M.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Members - Dimension"
        oFunction.Name = "Members - Dimension"
        oFunction.Description = "Returns the set of members in a dimension, level, or hierarchy. Alternatively, returns a member specified by a string expression."
        oFunction.Syntax = "«Dimension».Members"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Members - Hierarchy"
        oFunction.Name = "Members - Hierarchy"
        oFunction.Description = "Returns the set of members in a dimension, level, or hierarchy. Alternatively, returns a member specified by a string expression."
        oFunction.Syntax = "«Hierarchy».Members"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Members - Level"
        oFunction.Name = "Members - Level"
        oFunction.Description = "Returns the set of members in a dimension, level, or hierarchy. Alternatively, returns a member specified by a string expression."
        oFunction.Syntax = "«Level».Members"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Mtd"
        oFunction.Name = "Mtd"
        oFunction.Description = "Returns a set of members from the Month level in a Time dimension starting with the first period and ending with a specified member."
        oFunction.Syntax = "Mtd([«Member»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "NameToSet"
        oFunction.Name = "NameToSet"
        oFunction.Description = "Returns a set containing a single member based on a string expression containing a member name."
        oFunction.Syntax = "NameToSet(«Member_Name»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' NameToSet and NonEmptyCrossJoin follow NextMember in N, ahead of the four String-group
        ' Name entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "NonEmptyCrossJoin"
        oFunction.Name = "NonEmptyCrossJoin"
        oFunction.Description = "Returns the cross product of two or more sets as a set, excluding empty tuples and tuples without associated fact table data."
        oFunction.Syntax = "NonEmptyCrossjoin(«Set1», «Set2»[, «Set3»...][, «Crossjoin_Set_Count»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Order is the last of the three O entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Order"
        oFunction.Name = "Order"
        oFunction.Description = "Arranges members of a specified set, optionally preserving or breaking the hierarchy."
        oFunction.Syntax = "Order(«Set», {«String_Expression» | «Numeric_Expression»} [, ASC | DESC | BASC | BDESC])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' PeriodsToDate follows Predict in P.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "PeriodsToDate"
        oFunction.Name = "PeriodsToDate"
        oFunction.Description = "Returns a set of periods (members) from a specified level starting with the first period and ending with a specified member."
        oFunction.Syntax = "PeriodsToDate([«Level»[, «Member»]])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Qtd, Wtd and Ytd are each the only entry in their letter bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Qtd"
        oFunction.Name = "Qtd"
        oFunction.Description = "Returns a set of members from the Quarter level in a Time dimension starting with the first period and ending with a specified member."
        oFunction.Syntax = "Qtd([«Member»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Siblings, StripCalculatedMembers, StrToSet and Subset sit in S between the Numeric Sum
        ' and the String SetToStr.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Siblings"
        oFunction.Name = "Siblings"
        oFunction.Description = "Returns the siblings of a specified member, including the member itself."
        oFunction.Syntax = "«Member».Siblings"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StripCalculatedMembers"
        oFunction.Name = "StripCalculatedMembers"
        oFunction.Description = "Returns a set generated by removing calculated members from a specified set."
        oFunction.Syntax = "StripCalculatedMembers(«Set»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StrToSet"
        oFunction.Name = "StrToSet"
        oFunction.Description = "Constructs a set from a specified string expression in Multidimensional Expressions (MDX) format."
        oFunction.Syntax = "StrToSet(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Subset"
        oFunction.Name = "Subset"
        oFunction.Description = "Returns a subset of tuples from a specified set."
        oFunction.Syntax = "Subset(«Set», «Start»[, «Count»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Tail"
        oFunction.Name = "Tail"
        oFunction.Description = "Returns a subset from the end of a set."
        oFunction.Syntax = "Tail(«Set»[, «Count»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "ToggleDrillState"
        oFunction.Name = "ToggleDrillState"
        oFunction.Description = "Toggles the drill state of members."
        oFunction.Syntax = "ToggleDrillState(«Set1», «Set2»[, RECURSIVE])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' TopCount, TopPercent and TopSum follow Tail and ToggleDrillState in T, ahead of
        ' TupleToStr.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "TopCount"
        oFunction.Name = "TopCount"
        oFunction.Description = "Returns a specified number of items from the topmost members of a specified set, optionally ordering the set first."
        oFunction.Syntax = "TopCount(«Set», «Count»[, «Numeric_Expression»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "TopPercent"
        oFunction.Name = "TopPercent"
        oFunction.Description = "Sorts a set and returns the topmost elements whose cumulative total is at least a specified percentage."
        oFunction.Syntax = "TopPercent(«Set», «Percentage», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "TopSum"
        oFunction.Name = "TopSum"
        oFunction.Description = "Sorts a set and returns the topmost elements whose cumulative total is at least a specified value."
        oFunction.Syntax = "TopSum(«Set», «Value», «Numeric_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Union lands in U directly after the Hierarchy group's UniqueName.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Union"
        oFunction.Name = "Union"
        oFunction.Description = "Returns a set generated by the union of two sets, optionally retaining duplicate members."
        oFunction.Syntax = "Union(«Set1», «Set2»[, ALL])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' VisualTotals is the last V entry, since no later group has a V name.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "VisualTotals"
        oFunction.Name = "VisualTotals"
        oFunction.Description = "Returns a set generated by dynamically totaling child members in a specified set, optionally using a pattern for the name of the parent member in the result set."
        oFunction.Syntax = "VisualTotals(«Set», «Pattern»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Wtd"
        oFunction.Name = "Wtd"
        oFunction.Description = "Returns a set of members from the Week level in a Time dimension starting with the first period and ending with a specified member."
        oFunction.Syntax = "Wtd([«Member»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Ytd"
        oFunction.Name = "Ytd"
        oFunction.Description = "Returns a set of members from the Year level in a Time dimension starting with the first period and ending with a specified member."
        oFunction.Syntax = "Ytd([«Member»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Added eighth, after Numeric and before String.
        mvarQueryFunctionGroups.Add(oGroup)


    End Sub
#End Region

#Region " *** String Functions *** "
    ''' <summary>
    ''' Seventeen entries. The last two share Name and DisplayName UniqueName and differ only in
    ''' Description and Syntax, and the Hierarchy group holds a third UniqueName, so DisplayName
    ''' alone does not single out an entry here.
    ''' </summary>
    Private Sub ListOlapStringFunctions()


        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "String Functions", "String Functions", "String Functions", GroupTypeEnum.Server)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CalculationPassValue"
        oFunction.Name = "CalculationPassValue"
        oFunction.Description = "Returns the value of a Multidimensional Expressions (MDX) expression evaluated over the specified calculation pass of a cube."
        oFunction.Syntax = "CalculationPassValue(«String_Expression», «Pass_Value»[, «Access_Flag»])"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "CoalesceEmpty"
        oFunction.Name = "CoalesceEmpty"
        oFunction.Description = "Coalesces an empty cell value to a number or string and returns the coalesced value."
        oFunction.Syntax = "CoalesceEmpty(«String_Expression»[, «String_Expression»]...)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "IIf"
        oFunction.Name = "IIf"
        oFunction.Description = "Returns one of two numeric or string values determined by a logical test."
        oFunction.Syntax = "IIf(«Logical_Expression», «String_Expression1», «String_Expression2»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' This LookupCube is the last L entry, after the Set group's LastPeriods.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "LookupCube"
        oFunction.Name = "LookupCube"
        oFunction.Description = "Returns the value of a Multidimensional Expressions (MDX) expression evaluated over another specified cube in the same database."
        oFunction.Syntax = "LookupCube(«Cube_String», «String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' MemberToStr closes the nine-entry M bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "MemberToStr"
        oFunction.Name = "MemberToStr"
        oFunction.Description = "Returns a string in Multidimensional Expressions (MDX) format from a member."
        oFunction.Syntax = "MemberToStr(«Member»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' The four Name entries are the last seven N entries' final four, after NextMember,
        ' NameToSet and NonEmptyCrossJoin.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Name - Dimension"
        oFunction.Name = "Name - Dimension"
        oFunction.Description = "Returns the name of a dimension."
        oFunction.Syntax = "«Dimension».Name"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Name - Level"
        oFunction.Name = "Name - Level"
        oFunction.Description = "Returns the name of a level."
        oFunction.Syntax = "«Level».Name"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Name - Member"
        oFunction.Name = "Name - Member"
        oFunction.Description = "Returns the name of a member."
        oFunction.Syntax = "«Member».Name"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Name - Hierarchy"
        oFunction.Name = "Name - Hierarchy"
        oFunction.Description = "Returns the name of a hierarchy."
        oFunction.Syntax = "«Hierarchy».Name"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Properties closes the six-entry P bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Properties"
        oFunction.Name = "Properties"
        oFunction.Description = "Returns a string containing a member property value."
        oFunction.Syntax = "«Member».Properties(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' UserName lands in U after Union and before the four UniqueName entries that follow in
        ' this group.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UserName"
        oFunction.Name = "UserName"
        oFunction.Description = "Returns the domain name and user name of the current connection."
        oFunction.Syntax = "UserName"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' SetToStr follows the Set group's Subset in S, just before StrToTuple.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "SetToStr"
        oFunction.Name = "SetToStr"
        oFunction.Description = "Constructs a string in Multidimensional Expressions (MDX) format from a set."
        oFunction.Syntax = "SetToStr(«Set»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "TupleToStr"
        oFunction.Name = "TupleToStr"
        oFunction.Description = "Returns a string in Multidimensional Expressions (MDX) format from a specified tuple."
        oFunction.Syntax = "TupleToStr(«Tuple»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' UniqueName - Dimension and UniqueName - Level carry suffixes in both Name and
        ' DisplayName, unlike the two plain UniqueName entries after them.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UniqueName - Dimension"
        oFunction.Name = "UniqueName - Dimension"
        oFunction.Description = "Returns the unique name of a specified dimension."
        oFunction.Syntax = "«Dimension».UniqueName"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UniqueName - Level"
        oFunction.Name = "UniqueName - Level"
        oFunction.Description = "Returns the unique name of a specified level."
        oFunction.Syntax = "«Level».UniqueName"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UniqueName"
        oFunction.Name = "UniqueName"
        oFunction.Description = "Returns the unique name of a specified member."
        oFunction.Syntax = "«Member».UniqueName"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "UniqueName"
        oFunction.Name = "UniqueName"
        oFunction.Description = "Returns the unique name of a specified hierarchy."
        oFunction.Syntax = "«Hierarchy».UniqueName"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#Region " *** Tuple Functions *** "
    Private Sub ListOlapTupleFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Tuple Functions", "Tuple Functions", "Tuple Functions", GroupTypeEnum.Server)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Current"
        oFunction.Name = "Current"
        oFunction.Description = "Returns the current tuple from a set during an iteration."
        oFunction.Syntax = "«Set».Current"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Item - Member"
        oFunction.Name = "Item - Member"
        oFunction.Description = "Returns a member from the tuple specified in Tuple."
        oFunction.Syntax = "«Tuple».Item(«Index»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Item - Tuple"
        oFunction.Name = "Item - Tuple"
        oFunction.Description = "Returns a tuple from the set specified in Set."
        oFunction.Syntax = "«Set».Item(«String_Expression»[, «String_Expression»...] | «Index»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' StrToTuple is the final entry of the fourteen-entry S bucket.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "StrToTuple"
        oFunction.Name = "StrToTuple"
        oFunction.Description = "Constructs a tuple from a specified string expression in Multidimensional Expressions (MDX) format."
        oFunction.Syntax = "StrToTuple(«String_Expression»)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub
#End Region

#Region " *** OLAP KPI Functions *** "
    ''' <summary>
    ''' Six entries whose Names all start with KPI, which makes this group the entire K bucket.
    ''' Syntax here writes KPI_Name without the «» marks used around placeholders in other groups.
    ''' </summary>
    Private Sub ListKPIFunctions()

        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "KPI Functions", "KPI Functions", "KPI Functions", GroupTypeEnum.Server)

        ' The K bucket keeps this order: KPIGoal, KPIStatus, KPITrend, KPIWeight,
        ' KPICurrentTimeMember, KPIValue.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPIGoal"
        oFunction.Name = "KPIGoal"
        oFunction.Description = "Returns the member that calculates the value for the goal portion of the specified Key Performance Indicator (KPI)"
        oFunction.Syntax = "KPIGoal(KPI_Name)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPIStatus"
        oFunction.Name = "KPIStatus"
        oFunction.Description = "Returns a normalized value that represents the status portion of the specified Key Performance Indicator (KPI)"
        oFunction.Syntax = "KPIStatus(KPI_Name)"
        oFunction.Comment = "The status value is generally a normalized value between -1 and 1"
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPITrend"
        oFunction.Name = "KPITrend"
        oFunction.Description = "Returns the normalized value that represents the trend portion of the specified Key Performance Indicator (KPI)."
        oFunction.Syntax = "KPITrend(KPI_Name)"
        oFunction.Comment = "The trend value is generally a normalized value between -1 and 1."
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPIWeight"
        oFunction.Name = "KPIWeight"
        oFunction.Description = "Returns the weight of the specified Key Performance Indicator (KPI)"
        oFunction.Syntax = "KPIWeight(KPI_Name)"
        oFunction.Comment = "The value returned is the contribution of the KPI to the parent"
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPICurrentTimeMember"
        oFunction.Name = "KPICurrentTimeMember"
        oFunction.Description = "Returns the current time member of the specified Key Performance Indicator (KPI)"
        oFunction.Syntax = "KPICurrentTimeMember(KPI_Name)"
        oFunction.Comment = "A KPI can have a different time member from the default member of the time dimension."
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "KPIValue"
        oFunction.Name = "KPIValue"
        oFunction.Description = "Returns the member that calculates the value of the specified Key Performance Indicator (KPI)."
        oFunction.Syntax = "KPIValue(KPI_Name)"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        mvarQueryFunctionGroups.Add(oGroup)

    End Sub
#End Region

#Region " *** OLAP Other Functions *** "
    ''' <summary>
    ''' The last group Init adds, holding one entry.
    ''' </summary>
    Private Sub ListOlapOtherFunctions()


        Dim oFunction As QueryFunction
        Dim oGroup As QueryFunctionGroup

        oGroup = New QueryFunctionGroup(Me, "Other Functions", "Other Functions", "Other Functions", GroupTypeEnum.Server)


        ' Call is appended after Current from the Tuple group, making it the last of the 19 C
        ' entries.
        oFunction = New QueryFunction(oGroup, FuntionTypeEnum.Server)
        oFunction.DisplayName = "Call"
        oFunction.Name = "Call"
        oFunction.Description = "Executes a void-returning user-defined function."
        oFunction.Syntax = "Call «UDF_Name»"
        oFunction.Comment = ""
        oFunction.Example = ""
        oGroup.QueryFunctions.Add(oFunction)

        ' Adding this group completes the catalogue of 160 entries in twelve groups before the
        ' constructor returns.
        mvarQueryFunctionGroups.Add(oGroup)

    End Sub

#End Region

#End Region
End Class
End Namespace
