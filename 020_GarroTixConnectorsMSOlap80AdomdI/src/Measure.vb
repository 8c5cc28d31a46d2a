' Models one measure of a measure group and turns it into MDX text. WithMemberExpression renders a
' user-defined measure as a "|"-separated WITH MEMBER clause. The default MeasureTemplate property
' derives a new user-defined calculated measure from this one by template code: arithmetic on two
' operand measures, threshold filters, relative, rank and share measures over query axes,
' parallel-period growth, and period-to-date sums or averages. Level, dimension, cube, server and
' client are reached only through the owning measure group. ExtractRelatedWithExpression gathers
' the WITH clauses of the measures this one references, and Clone copies a measure, optionally
' under a new name. Tooltip text is cached and rebuilt in the language reported by the main form.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.Constants

Partial Public Class Measure
    Inherits BaseMember
    Implements IHierarchy, ILocalization

    ''' <summary>
    ''' Owning measure group. Level, Heirarchy, Dimension, Cube, Database, Server and Client all
    ''' read through it, so each of them throws a NullReferenceException when it is Nothing.
    ''' MeasureTemplate also places every derived measure in this same group.
    ''' </summary>
    Private mvarMeasureGroup As CPMeasureGroup
    ''' <summary>
    ''' Fixed at construction and exposed read-only. Only UserDefined measures emit a WITH MEMBER
    ''' clause in WithMemberExpression. MeasureTemplate refuses a UserDefined source for any code
    ''' that sorts below "300" as text.
    ''' </summary>
    Private mvarMeasureScope As MeasureScopeEnum

    ''' <summary>
    ''' A measure of a measure group: read from the server (Server scope) or defined by the user.
    ''' </summary>
    Public Sub New(ByRef MyMeasureGroup As CPMeasureGroup, ByVal MyMeasureScope As MeasureScopeEnum)
        ' The base constructor runs before any field is set. Every new measure starts included and
        ' visible. MeasureTemplate never changes these two flags, so derived measures keep them
        ' True, while Clone overwrites them with its source's values.
        MyBase.New()
        mvarMeasureGroup = MyMeasureGroup
        mvarMeasureScope = MyMeasureScope
        mvarIncluded = True
        mvarVisible = True
    End Sub


    ''' <summary>
    ''' Set True on the source measure once MeasureTemplate gets past its group check, whatever the
    ''' requested template. Nothing in this class sets it back to False.
    ''' </summary>
    Private mvarIsTemplate As Boolean
    ''' <summary>
    ''' Kept as text and pasted unquoted after "SOLVE_ORDER = " in WithMemberExpression. An empty
    ''' value leaves the whole SOLVE_ORDER part out of the clause.
    ''' </summary>
    Private mvarSolveOrder As String

    Private mvarIsMemberProperty As Boolean


    ''' <summary>
    ''' Joined WITH clauses of the measures this one depends on. ExtractRelatedWithExpression writes
    ''' it on every call, and MDXAtAll reads and writes the same field, so both names always show
    ''' the same value.
    ''' </summary>
    Public MDXwithALL As String
    Private mvarIsItDesignerLocalObject As Boolean
    Private mvarIsItMasterCatalogObject As Boolean

    ''' <summary>
    ''' Tuple state. When IsItTuple is True, WithMemberExpression appends
    ''' TupleWithMemberExpressionMDX after its own clause, and MeasureTemplate uses TupleMDX instead
    ''' of UniqueName as the template base of a derived measure.
    ''' </summary>
    Private mvarIsItTuple As Boolean
    Private mvarTupleHierarchies As String
    Private mvarTupleMDX As String
    Private mvarTupleWithMemberExpressionMDX As String

    ''' <summary>
    ''' Template code held as text, such as "200" or "305". IsTemplateTypeGreaterThen299,
    ''' IsRelativeMeasureType and IsItTemplate compare it with fixed code lists. The relative cases
    ''' of MeasureTemplate read the source's value here to choose a formula.
    ''' </summary>
    Private mvarMeasureTemplateType As String

    ''' <summary>
    ''' MDX the template was built on, either the source's UniqueName or its TupleMDX. Case 999 sets
    ''' it to the derived measure's own unique name.
    ''' </summary>
    Private mvarTemplateMeasureBase As String

    ''' <summary>
    ''' Helper WITH text taken from the source's tuple text. Templates 299 and 999 use the source's
    ''' value here as the body of the new expression.
    ''' </summary>
    Private mvarTemplateWithMeasureBase As String

    Private mvarDescription As String
    Private mvarIncluded As Boolean
    Private mvarVisible As Boolean

    ''' <summary>
    ''' Text flag, not a Boolean. MeasureTemplate first sets "YES" on a derived measure and later
    ''' replaces it with the source's own value.
    ''' </summary>
    Private mvarIsSimpleCalculation As String

    ''' <summary>
    ''' Operand expressions for the two-operand templates. They are pasted as they are into MDX, so
    ''' each must already be a complete member reference such as a unique name, including brackets.
    ''' </summary>
    Private mvarSimpleCalculationMeasure1 As String
    Private mvarSimpleCalculationMeasure2 As String
    ''' <summary>
    ''' Threshold numbers for templates 206 to 212. They are written into MDX with the invariant
    ''' culture, so the decimal separator is always a dot whatever the user interface culture is.
    ''' </summary>
    Private mvarSimpleCalculationValue2High As Double
    Private mvarSimpleCalculationValue1Low As Double
    ''' <summary>
    ''' Per-operand format, solve order and WITH text. PopulateSimpleMeasures and Clone carry them
    ''' between measures unchanged.
    ''' </summary>
    Private mvarSimpleCalculationMeasure1format As String
    Private mvarSimpleCalculationMeasure2format As String
    Private mvarSimpleCalculationMeasure1solveorder As String
    Private mvarSimpleCalculationMeasure2solveorder As String
    Private mvarSimpleCalculationMeasure1withexpression As String
    Private mvarSimpleCalculationMeasure2withexpression As String

    ''' <summary>
    ''' Extra WITH text each operand needs. PopulateSimpleMeasures appends any non-empty one to the
    ''' target's tuple WITH text and marks the target as a tuple, so the text reaches the query
    ''' through WithMemberExpression.
    ''' </summary>
    Private mvarSimpleCalculationMeasure1withexpressionAll As String
    Private mvarSimpleCalculationMeasure2withexpressionAll As String

    ''' <summary>
    ''' Inputs for the parallel-period template. The level unique name and the lag become the first
    ''' two ParallelPeriod arguments, and the time hierarchy is used with .CurrentMember.
    ''' </summary>
    Private mvarParallelLevelUniqueName As String
    Private mvarParallelLAG As String
    Private mvarParallelTimeHierarchy As String

    ''' <summary>
    ''' Drill-through name. It is copied by Clone in both of its modes and is not read anywhere else
    ''' in this class.
    ''' </summary>
    Private mvarUniqueNameDrillThrough As String


    Public Property IsIncluded() As Boolean

        Get
            IsIncluded = mvarIncluded

        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value

        End Set

    End Property

    Public Property IsVisible() As Boolean

        Get
            IsVisible = mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = Value
        End Set
    End Property

    Public Property Description() As String

        Get
            Description = mvarDescription

        End Get
        Set(ByVal Value As String)

            mvarDescription = Value
        End Set

    End Property

    ''' <summary>
    ''' Shared form of the check. It returns True when the dimension's MeasureGroups collection
    ''' contains the name of the measure's own group. Unlike the instance form, it has no fallback
    ''' for a missing or empty collection and ignores MeasureGroupName.
    ''' </summary>
    Public Shared Function IsCompatibileWithDimension(ByVal Measure As Measure, ByVal Dimension As Dimension) As Boolean

        Return Dimension.MeasureGroups.Contains(Measure.MeasureGroup.Name)

    End Function


    ''' <summary>
    ''' Treats as compatible a dimension that has no measure-group list, an empty list, or no entry
    ''' for MeasureGroupName. Only when an entry exists does it test membership, which avoids
    ''' rejecting measures whose group the dimension does not describe.
    ''' </summary>
    Public Function IsCompatibileWithDimension(ByVal Dimension As Dimension) As Boolean
        If IsNothing(Dimension.MeasureGroups) OrElse (Dimension.MeasureGroups.Count = 0) OrElse IsNothing(Dimension.MeasureGroups.Item(MeasureGroupName)) Then Return True
        ' Measures in the group named "Default Group" are matched by MeasureGroupName. Every other
        ' measure is matched by the name of its own group.
        If MeasureGroup.Name = "Default Group" Then
            Return Dimension.MeasureGroups.Contains(MeasureGroupName)

        Else
            Return Dimension.MeasureGroups.Contains(MeasureGroup.Name)
        End If

    End Function


    ''' <summary>
    ''' Helper WITH text, such as named sets, that WithMemberExpression emits after this measure's
    ''' own clause whenever IsItTuple is True. The relative templates fill it with their generated
    ''' set definitions.
    ''' </summary>
    Public Property TupleWithMemberExpressionMDX() As String
        Get
            TupleWithMemberExpressionMDX = mvarTupleWithMemberExpressionMDX
        End Get
        Set(ByVal Value As String)
            mvarTupleWithMemberExpressionMDX = Value
        End Set
    End Property

    ''' <summary>
    ''' Names of the measures a calculated measure's WITH MEMBER definition depends on, as the
    ''' result table collects them.
    ''' </summary>
    Public ReadOnly Property TupleDependentMembers() As New List(Of String)

    Public Property TemplateWithMeasureBase() As String
        Get
            TemplateWithMeasureBase = mvarTemplateWithMeasureBase
        End Get
        Set(ByVal Value As String)
            mvarTemplateWithMeasureBase = Value
        End Set
    End Property

    Public Property TemplateMeasureBase() As String
        Get
            TemplateMeasureBase = mvarTemplateMeasureBase
        End Get
        Set(ByVal Value As String)
            mvarTemplateMeasureBase = Value
        End Set
    End Property


    ''' <summary>
    ''' Template code as text. MeasureTemplate sets it on a derived measure and then, in its
    ''' relative cases, reads the source's value to pick between the difference and ratio formulas.
    ''' </summary>
    Public Property MeasureTemplateType() As String
        Get
            MeasureTemplateType = mvarMeasureTemplateType
        End Get
        Set(ByVal Value As String)
            mvarMeasureTemplateType = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text; MeasureTemplate copies the source's value onto every measure it derives, and
    ''' Clone copies it too.
    ''' </summary>
    Public Property IsSimpleCalculation() As String
        Get
            IsSimpleCalculation = mvarIsSimpleCalculation
        End Get
        Set(ByVal Value As String)
            mvarIsSimpleCalculation = Value
        End Set
    End Property


    ''' <summary>
    ''' Operand 1 is the measure that every relative, rank and share template computes over, and the
    ''' value that the threshold templates return when their test holds.
    ''' </summary>
    Public Property SimpleCalculationMeasure1() As String
        Get
            SimpleCalculationMeasure1 = mvarSimpleCalculationMeasure1
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Operand 2 is read only by the arithmetic templates 200 to 205 and by template 299, where it
    ''' replaces the token M2.
    ''' </summary>
    Public Property SimpleCalculationMeasure2() As String
        Get
            SimpleCalculationMeasure2 = mvarSimpleCalculationMeasure2
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Upper bound for templates 211 and 212, and the single comparison value for templates 206 to
    ''' 210.
    ''' </summary>
    Public Property SimpleCalculationValue2High() As Double
        Get
            SimpleCalculationValue2High = mvarSimpleCalculationValue2High
        End Get
        Set(ByVal Value As Double)
            mvarSimpleCalculationValue2High = Value
        End Set
    End Property

    ''' <summary>
    ''' Lower bound, read only by templates 211 and 212.
    ''' </summary>
    Public Property SimpleCalculationValue1Low() As Double
        Get
            SimpleCalculationValue1Low = mvarSimpleCalculationValue1Low
        End Get
        Set(ByVal Value As Double)
            mvarSimpleCalculationValue1Low = Value
        End Set
    End Property

    Public Property SimpleCalculationMeasure1format() As String
        Get
            SimpleCalculationMeasure1format = mvarSimpleCalculationMeasure1format
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure1format = Value
        End Set
    End Property

    Public Property SimpleCalculationMeasure2format() As String
        Get
            SimpleCalculationMeasure2format = mvarSimpleCalculationMeasure2format
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure2format = Value
        End Set
    End Property

    Public Property SimpleCalculationMeasure1solveorder() As String
        Get
            SimpleCalculationMeasure1solveorder = mvarSimpleCalculationMeasure1solveorder
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure1solveorder = Value
        End Set
    End Property

    Public Property SimpleCalculationMeasure2solveorder() As String
        Get
            SimpleCalculationMeasure2solveorder = mvarSimpleCalculationMeasure2solveorder
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure2solveorder = Value
        End Set
    End Property


    ''' <summary>
    ''' Operand-1 WITH text. It is copied unchanged by PopulateSimpleMeasures and Clone and is never
    ''' written into a clause here.
    ''' </summary>
    Public Property SimpleCalculationMeasure1withexpression() As String
        Get
            SimpleCalculationMeasure1withexpression = mvarSimpleCalculationMeasure1withexpression
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure1withexpression = Value
        End Set
    End Property

    ''' <summary>
    ''' Operand-2 WITH text. The relative templates store their generated named-set definitions in
    ''' this slot of the derived measure.
    ''' </summary>
    Public Property SimpleCalculationMeasure2withexpression() As String
        Get
            SimpleCalculationMeasure2withexpression = mvarSimpleCalculationMeasure2withexpression
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure2withexpression = Value
        End Set
    End Property


    ''' <summary>
    ''' The relative templates copy the source's operand-1 All text into the derived measure's
    ''' operand-2 All slot and append it to the derived measure's tuple WITH text.
    ''' </summary>
    Public Property SimpleCalculationMeasure1withexpressionAll() As String
        Get
            SimpleCalculationMeasure1withexpressionAll = mvarSimpleCalculationMeasure1withexpressionAll
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure1withexpressionAll = Value
        End Set
    End Property

    Public Property SimpleCalculationMeasure2withexpressionAll() As String
        Get
            SimpleCalculationMeasure2withexpressionAll = mvarSimpleCalculationMeasure2withexpressionAll
        End Get
        Set(ByVal Value As String)
            mvarSimpleCalculationMeasure2withexpressionAll = Value
        End Set
    End Property

    Public Property ParallelLevelUniqueName() As String
        Get
            ParallelLevelUniqueName = mvarParallelLevelUniqueName
        End Get
        Set(ByVal Value As String)
            mvarParallelLevelUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as text and inserted through ToString into each ParallelPeriod call, so a lag of "1"
    ''' produces ParallelPeriod(level, 1, hierarchy.CurrentMember).
    ''' </summary>
    Public Property ParallelLAG() As String
        Get
            ParallelLAG = mvarParallelLAG
        End Get
        Set(ByVal Value As String)
            mvarParallelLAG = Value
        End Set
    End Property

    ''' <summary>
    ''' Hierarchy whose .CurrentMember the parallel-period template compares with its earlier
    ''' period; it must be a hierarchy expression without that suffix.
    ''' </summary>
    Public Property ParallelTimeHierarchy() As String
        Get
            ParallelTimeHierarchy = mvarParallelTimeHierarchy
        End Get
        Set(ByVal Value As String)
            mvarParallelTimeHierarchy = Value
        End Set
    End Property

    ''' <summary>
    ''' Free text copied by Clone in both modes; nothing else in this class reads it.
    ''' </summary>
    Public Property TupleHierarchies() As String
        Get
            TupleHierarchies = mvarTupleHierarchies
        End Get
        Set(ByVal Value As String)
            mvarTupleHierarchies = Value
        End Set
    End Property
    ''' <summary>
    ''' Tuple MDX that stands in for UniqueName as the template base of derived measures when
    ''' IsItTuple is True.
    ''' </summary>
    Public Property TupleMDX() As String
        Get
            TupleMDX = mvarTupleMDX
        End Get
        Set(ByVal Value As String)
            mvarTupleMDX = Value
        End Set
    End Property


    ''' <summary>
    ''' Flag copied by Clone; nothing else in this class reads it.
    ''' </summary>
    Public Property IsItMasterCatalogObject() As Boolean
        Get
            Return mvarIsItMasterCatalogObject
        End Get
        Set(ByVal Value As Boolean)
            mvarIsItMasterCatalogObject = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, WithMemberExpression appends TupleWithMemberExpressionMDX. MeasureTemplate and
    ''' PopulateSimpleMeasures set it whenever they attach helper WITH text to a measure.
    ''' </summary>
    Public Property IsItTuple() As Boolean
        Get
            Return mvarIsItTuple
        End Get
        Set(ByVal Value As Boolean)
            mvarIsItTuple = Value
        End Set
    End Property


    Public Property IsItDesignerLocalObject() As Boolean
        Get
            Return mvarIsItDesignerLocalObject
        End Get
        Set(ByVal Value As Boolean)
            mvarIsItDesignerLocalObject = Value
        End Set
    End Property

    Public Property IsMemberProperty() As Boolean
        Get
            Return mvarIsMemberProperty
        End Get
        Set(ByVal Value As Boolean)
            mvarIsMemberProperty = Value
        End Set
    End Property


    ''' <summary>
    ''' Always Measure for this class, whatever its scope or template code.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum Implements IHierarchy.ObjectType
        Get
            Return ObjectTypeEnum.Measure
        End Get
    End Property


    Public Property SolveOrder() As String
        Get

            Return mvarSolveOrder
        End Get

        Set(ByVal Value As String)

            mvarSolveOrder = Value
        End Set

    End Property

    ''' <summary>
    ''' Read-only view of mvarIsTemplate, which only MeasureTemplate sets.
    ''' </summary>
    Public ReadOnly Property IsTemplate() As Boolean
        Get
            Return mvarIsTemplate
        End Get
    End Property

    Public ReadOnly Property MeasureScope() As MeasureScopeEnum
        Get
            Return mvarMeasureScope
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the owning group's server. WithMemberExpression switches its quoting of the
    ''' expression on whether this is the 2000 server type.
    ''' </summary>
    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property


    Public ReadOnly Property MeasureGroup() As CPMeasureGroup
        Get
            Return mvarMeasureGroup
        End Get
    End Property

    ''' <summary>
    ''' Level, Heirarchy, Dimension, Cube, Database, Server and Client all read straight through the
    ''' owning group, so moving the group to another context changes what this measure reports.
    ''' </summary>
    Public Overrides ReadOnly Property Level() As Level
        Get
            Return mvarMeasureGroup.Level
        End Get
    End Property

    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarMeasureGroup.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarMeasureGroup.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarMeasureGroup.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarMeasureGroup.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarMeasureGroup.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarMeasureGroup.Client
        End Get
    End Property

    ''' <summary>
    ''' Returns False only for the listed codes 0 to 8, 10, 50, 100, 200 to 212 and 299. Anything
    ''' else returns True, including the 300-series, "999", an empty string and Nothing, because
    ''' none of those equals a listed code.
    ''' </summary>
    Public ReadOnly Property IsTemplateTypeGreaterThen299() As Boolean
        Get
            Select Case True

                Case MeasureTemplateType = "0", MeasureTemplateType = "1", MeasureTemplateType = "2", MeasureTemplateType = "3", MeasureTemplateType = "4", MeasureTemplateType = "5", MeasureTemplateType = "6", MeasureTemplateType = "7", MeasureTemplateType = "8", MeasureTemplateType = "10", MeasureTemplateType = "50", MeasureTemplateType = "100", MeasureTemplateType = "200", MeasureTemplateType = "201", MeasureTemplateType = "202", MeasureTemplateType = "203", MeasureTemplateType = "204", MeasureTemplateType = "205", MeasureTemplateType = "206", MeasureTemplateType = "207", MeasureTemplateType = "208", MeasureTemplateType = "209", MeasureTemplateType = "210", MeasureTemplateType = "211", MeasureTemplateType = "212", MeasureTemplateType = "299"
                    Return False
                Case Else
                    Return True
            End Select

        End Get
    End Property

    ''' <summary>
    ''' True only for codes "300" through "311". Code "312", empty text and every other value return
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsRelativeMeasureType() As Boolean
        Get
            Select Case True

                Case MeasureTemplateType = "300", MeasureTemplateType = "301", MeasureTemplateType = "302", MeasureTemplateType = "303", MeasureTemplateType = "304", MeasureTemplateType = "305", MeasureTemplateType = "306", MeasureTemplateType = "307", MeasureTemplateType = "308", MeasureTemplateType = "309", MeasureTemplateType = "310", MeasureTemplateType = "311"
                    Return True

                Case Else
                    Return False

            End Select

        End Get
    End Property

    ''' <summary>
    ''' Builds this measure's WITH MEMBER clause as tokens separated by "|" instead of spaces. Only
    ''' UserDefined measures with a non-empty MemberExpression produce a clause; any other measure
    ''' contributes only its tuple text, if any. The text is rebuilt from the current property
    ''' values on every read.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String Implements IHierarchy.WithMemberExpression

        Get
            Dim myWithMemberExpression As String
            myWithMemberExpression = ""

            Dim MyFormStatString As String


            ' Servers other than the 2000 type get the expression inserted as written, so a stored
            ' expression must carry its own quotes if it needs any; the 2000 branch below handles
            ' quoting itself.
            If Not ServerType = OlapServerType.MSOLAPServer_2000 Then

                If MeasureScope = MeasureScopeEnum.UserDefined Then

                    ' An expression of Nothing gives no clause, the same as an empty one.
                    If MemberExpression Is Nothing Then

                    ElseIf Not MemberExpression = "" Then

                        ' Example: unique name [Measures].[X], expression [Measures].[A]*2, format
                        ' #,##0 and solve order 10 give MEMBER|[Measures].[X]|AS|, a line break,
                        ' |[Measures].[A]*2|, a line break, then ||,|FORMAT_STRING =
                        ' '#,##0'|,|SOLVE_ORDER = 10|.
                        myWithMemberExpression = myWithMemberExpression & "MEMBER|"
                        myWithMemberExpression = myWithMemberExpression & UniqueName & "|"

                        myWithMemberExpression = myWithMemberExpression & "AS|"
                        myWithMemberExpression = myWithMemberExpression & vbCrLf & "|" & MemberExpression & "|" & vbCrLf & "|"
                        myWithMemberExpression = myWithMemberExpression & "|"

                        ' An empty format string omits the FORMAT_STRING part entirely, together
                        ' with its leading comma token.
                        If Not FormatString = "" Then
                            myWithMemberExpression = myWithMemberExpression & ",|"
                            ' A format held in square brackets is written unquoted so MDX reads it
                            ' as a member or expression reference; any other format is wrapped in
                            ' single quotes as a literal string. The test uses the trimmed text
                            ' but writes the untrimmed one.
                            If FormatString.Trim.StartsWith("[") AndAlso FormatString.Trim.EndsWith("]") Then
                                myWithMemberExpression = myWithMemberExpression & "FORMAT_STRING = " & FormatString & "|"

                            Else
                                myWithMemberExpression = myWithMemberExpression & "FORMAT_STRING = '" & FormatString & "'|"
                            End If
                        End If

                        ' Solve order is pasted unquoted, so it must already be valid numeric MDX
                        ' text.
                        If Not SolveOrder = "" Then
                            myWithMemberExpression = myWithMemberExpression & ",|"
                            myWithMemberExpression = myWithMemberExpression & "SOLVE_ORDER = " & SolveOrder & "|"
                        End If

                    End If


                End If

            Else                       'SERVER 2000

                ' The 2000 server type needs the expression body in single quotes, so this branch
                ' adds exactly one pair whether or not the stored expression already had them.
                If MeasureScope = MeasureScopeEnum.UserDefined Then

                    If MemberExpression Is Nothing Then

                    ElseIf Not MemberExpression = "" Then

                        myWithMemberExpression = myWithMemberExpression & "MEMBER|"
                        myWithMemberExpression = myWithMemberExpression & UniqueName & "|"

                        myWithMemberExpression = myWithMemberExpression & "AS|"
                        ' Strips at most one quote from each end of the trimmed expression, then
                        ' adds one pair. Example: 'A+B' and A+B both become '|A+B|'. Quotes inside
                        ' the expression are left alone.
                        MyFormStatString = MemberExpression.Trim()
                        If MyFormStatString.StartsWith("'") Then
                            MyFormStatString = MyFormStatString.Substring(1, MyFormStatString.Length - 1)
                        End If
                        If MyFormStatString.EndsWith("'") Then
                            MyFormStatString = MyFormStatString.Substring(0, MyFormStatString.Length - 1)
                        End If
                        myWithMemberExpression = myWithMemberExpression & "'|" & MyFormStatString & "|" & "'|"
                        myWithMemberExpression = myWithMemberExpression & "|"

                        If Not FormatString = "" Then
                            myWithMemberExpression = myWithMemberExpression & ",|"
                            If FormatString.Trim.StartsWith("[") AndAlso FormatString.Trim.EndsWith("]") Then
                                myWithMemberExpression = myWithMemberExpression & "FORMAT_STRING = " & FormatString & "|"

                            Else
                                myWithMemberExpression = myWithMemberExpression & "FORMAT_STRING = '" & FormatString & "'|"
                            End If
                        End If

                        If Not SolveOrder = "" Then
                            myWithMemberExpression = myWithMemberExpression & ",|"
                            myWithMemberExpression = myWithMemberExpression & "SOLVE_ORDER = " & SolveOrder & "|"
                        End If

                    End If


                End If


            End If

            ' Tuple text is appended for every scope and server type, so a server measure marked
            ' as a tuple still returns its helper definitions even without a clause of its own.
            If IsItTuple Then
                myWithMemberExpression = myWithMemberExpression & "|" & TupleWithMemberExpressionMDX
            End If

            WithMemberExpression = myWithMemberExpression
        End Get


    End Property

    ''' <summary>
    ''' Fills the cached short tooltip with fixed English labels and an expression cut to 500
    ''' characters plus "...". ShortTooltip rebuilds only when its cache is empty, so it returns
    ''' this text until a language change clears the cache.
    ''' </summary>
    Friend Sub ResetToolTip()
        mvarShortTooltip = String.Empty
        mvarShortTooltip = mvarShortTooltip & "Name          : " & Name & vbCrLf
        mvarShortTooltip = mvarShortTooltip & "Dimension   : " & Dimension.Name & vbCrLf
        mvarShortTooltip = mvarShortTooltip & "Hierarchy    : " & Heirarchy.Name & vbCrLf
        mvarShortTooltip = mvarShortTooltip & "Level          : " & Level.Name & vbCrLf
        mvarShortTooltip = mvarShortTooltip & "Group         : " & MeasureGroup.Name & vbCrLf
        mvarShortTooltip = mvarShortTooltip & "Scope         : " & MeasureScope.ToString()

        If Not MemberExpression = "" Then
            mvarShortTooltip = mvarShortTooltip & vbCrLf
            mvarShortTooltip = mvarShortTooltip & "Expression : " & vbCrLf

            ' Example: a 700-character expression keeps its first 500 characters and gains "...";
            ' at 500 characters or fewer the whole expression is used.
            If MemberExpression.Length > 500 Then
                mvarShortTooltip = mvarShortTooltip & MemberExpression.Substring(0, System.Math.Min(500, MemberExpression.Length)) & "..."
            Else
                mvarShortTooltip = mvarShortTooltip & MemberExpression

            End If
        End If
    End Sub


    Public Property UniqueNameDrillThrough() As String
        Get
            UniqueNameDrillThrough = mvarUniqueNameDrillThrough
        End Get
        Set(ByVal Value As String)
            mvarUniqueNameDrillThrough = Value
        End Set
    End Property


    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization

    End Sub

    ''' <summary>
    ''' Starts at the enum's default member. Assigning that same value again does nothing, so
    ''' mvarCulture stays unset until a different language is assigned.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum
    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As Constants.LanguageEnum)

            ' Work happens only when the language actually changes, so repeated assignments of the
            ' same language keep the current culture.
            If Not mvarSelectedLanguage = value Then
                mvarSelectedLanguage = value

                ' Seeds a culture the first time, the second assignment replacing the first. The
                ' Select below overrides it for the listed languages, so any other language keeps
                ' the seeded or previous culture.
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If


                ' English maps to the culture built from an empty name; Croatian, French, Spanish
                ' and German map to their country-specific cultures.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")

                    Case LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")

                    Case LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                End Select
            End If
        End Set
    End Property


    ''' <summary>
    ''' Culture that ShortTooltip pushes into the shared localization resources when the main form's
    ''' language differs from this measure's.
    ''' </summary>
    Private mvarCulture As Globalization.CultureInfo
    ''' <summary>
    ''' Returns a cached multi-line tooltip. First it asks the open main form, by reflection, for
    ''' its SelectedLanguage. On a change it switches the resource culture and clears the cache, so
    ''' the text is rebuilt with localized labels.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String Implements IHierarchy.ShortTooltip

        Get
            Dim myDescription As String = ""
            Dim myStringArray() As String

            Try
                ' Any failure here, such as the form not being open, the property being absent or
                ' the value not converting, is swallowed by the empty Catch and leaves both the
                ' language and the cache unchanged.
                Dim myForm As System.Windows.Forms.Form = Application.OpenForms.Item("FormMain")

                Dim myP As System.Reflection.PropertyInfo
                myP = myForm.GetType.GetProperty("SelectedLanguage")
                Dim myValue As Object = myP.GetValue(myForm, Nothing)
                Dim myLang As LanguageEnum = CType(myValue, LanguageEnum)

                If Not myLang = SelectedLanguage Then
                    Me.SelectedLanguage = myLang
                    ' The culture is set on the shared resource class, so it affects every later
                    ' lookup of those resources, not only this measure's labels.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If

            Catch ex As Exception

            End Try

            ' Rebuilt only when empty; otherwise the cached text, including text written by
            ' ResetToolTip, is returned unchanged.
            If mvarShortTooltip.Equals(String.Empty) Then

                myStringArray = ReturnCorrectedToolTipTExt()
                ' Six padded labels are expected. If a label itself contains "||" the split yields
                ' more parts, and the unpadded resource labels are used instead.
                If myStringArray.Length = 6 Then

                    mvarShortTooltip = myStringArray(0) & ": " & Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & myStringArray(1) & ": " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & myStringArray(2) & ": " & Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & myStringArray(3) & ": " & Level.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & myStringArray(4) & ": " & MeasureGroup.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & myStringArray(5) & ": " & MeasureScope.ToString() & vbCrLf
                Else

                    mvarShortTooltip = My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & ": " & Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_LEVEL & ": " & Level.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_GROUP & ": " & MeasureGroup.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_SCOPE & ": " & MeasureScope.ToString() & vbCrLf

                End If

                ' After the header lines come a separator, the inclusion flag, a With Definition
                ' line for calculated members, the description if any, and the expression cut to
                ' 200 characters.
                myDescription = Description
                mvarShortTooltip = mvarShortTooltip & vbCrLf & "-----------------" & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "IsIncluded: " & IsIncluded.ToString & vbCrLf
                ' The With Definition line prints the inverse of IsVisible, so a hidden calculated
                ' measure shows True.
                If IsCalculatedMember Then mvarShortTooltip = mvarShortTooltip & "With Definition: " & (Not IsVisible).ToString & vbCrLf


                If Not String.IsNullOrEmpty(myDescription) Then
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DESCRIPTION & vbCrLf & "-----------------" & vbCrLf & myDescription & vbCrLf
                End If


                If Not MemberExpression = "" Then

                    mvarShortTooltip = mvarShortTooltip & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_EXPRESSION & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & "-----------------" & vbCrLf
                    ' Cuts at 200 characters here, shorter than the 500 used by ResetToolTip.
                    If MemberExpression.Length > 200 Then
                        mvarShortTooltip = mvarShortTooltip & MemberExpression.Substring(0, System.Math.Min(200, MemberExpression.Length)) & "..."
                    Else
                        mvarShortTooltip = mvarShortTooltip & MemberExpression

                    End If
                End If

            End If

            Return mvarShortTooltip

        End Get
    End Property



    ''' <summary>
    ''' Pads the six tooltip labels to one width so their values line up. The longest label sets the
    ''' width, and each label gets two spaces plus the difference. Example: Name (4 characters) and
    ''' Dimension (9) become Name with seven spaces and Dimension with two, both 11 long. If an
    ''' exception occurs, the array is returned as far as it got.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()

        Dim myTextArray() As String = Nothing

        Try

            ' Labels are joined with "||" and split back into an array, so a label that contains
            ' "||" produces more than six parts.
            Dim myText As String = My.Resources.CubePlayerLocalization.Z00001_NAME & "||" & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & "||" & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & "||" & My.Resources.CubePlayerLocalization.Z00001_LEVEL & "||" & My.Resources.CubePlayerLocalization.Z00001_GROUP & "||" & My.Resources.CubePlayerLocalization.Z00001_SCOPE
            Dim myValue As String = ""

            myTextArray = Split(myText, "||", -1, CompareMethod.Binary)

            For Each mystr As String In myTextArray

                ' Uses not-less-than, so on a tie myValue moves to the later label; only the
                ' length is used afterwards.
                If Not mystr.Length < myValue.Length Then

                    myValue = mystr
                End If
            Next

            Dim myDiffLength As Integer = 0
            Dim myPlusStr As String = "  "

            For i As Integer = 0 To myTextArray.Length - 1
                myDiffLength = myValue.Length - myTextArray(i).Length
                myPlusStr = "  "
                ' Adds one space per character of difference on top of the two-space base.
                For j As Integer = 0 To myDiffLength - 1
                    myPlusStr = myPlusStr & " "
                Next
                myTextArray(i) = myTextArray(i) & myPlusStr
            Next

        Catch ex As Exception

        End Try

        Return myTextArray

    End Function


    Public Overrides ReadOnly Property LongTooltip() As String Implements IHierarchy.LongTooltip
        Get

            If mvarLongTooltip.Equals(String.Empty) Then
            End If
            Return mvarLongTooltip
        End Get
    End Property


    ''' <summary>
    ''' Maps numeric template codes to the keys used by MeasureTemplate's Select. Time codes 1 to 8,
    ''' 10 and 50 become descriptive names, and 100 becomes "Parallel_Time". Every other value,
    ''' listed here or not, comes back unchanged.
    ''' </summary>
    Private Shadows Function TemplateTypeCheck(ByVal mytempaltename As String) As String

        Select Case True
            Case True = (mytempaltename = "205")
                Return "205"
            Case True = (mytempaltename = "204")
                Return "204"
            Case True = (mytempaltename = "203")
                Return "203"
            Case True = (mytempaltename = "202")
                Return "202"
            Case True = (mytempaltename = "201")
                Return "201"
            Case True = (mytempaltename = "200")
                Return "200"

            Case True = (mytempaltename = "206")
                Return "206"
            Case True = (mytempaltename = "207")
                Return "207"
            Case True = (mytempaltename = "208")
                Return "208"
            Case True = (mytempaltename = "209")
                Return "209"
            Case True = (mytempaltename = "210")
                Return "210"
            Case True = (mytempaltename = "211")
                Return "211"
            Case True = (mytempaltename = "212")
                Return "212"

            Case True = (mytempaltename = "299")
                Return "299"

                'RELATIVE new measures
            Case True = (mytempaltename = "300")
                Return "300"
            Case True = (mytempaltename = "301")
                Return "301"
            Case True = (mytempaltename = "302")
                Return "302"
            Case True = (mytempaltename = "303")
                Return "303"
            Case True = (mytempaltename = "304")
                Return "304"
            Case True = (mytempaltename = "305")
                Return "305"
            Case True = (mytempaltename = "306")
                Return "306"
            Case True = (mytempaltename = "307")
                Return "307"
            Case True = (mytempaltename = "308")
                Return "308"
            Case True = (mytempaltename = "309")
                Return "309"
            Case True = (mytempaltename = "310")
                Return "310"
            Case True = (mytempaltename = "311")
                Return "311"

            Case True = (mytempaltename = "999")
                Return "999"
            ' The only code whose key differs from its number without being a descriptive phrase;
            ' MeasureTemplate stores "100" back on the derived measure.
            Case True = (mytempaltename = "100")                    'Parallel Time
                Return "Parallel_Time"


            Case True = (mytempaltename = "10")
                Return "Accumulated overall values"

            Case True = (mytempaltename = "50")
                Return "Aggregated overall values"

            Case True = (mytempaltename = "1")
                Return "Accumulated annual values"

            Case True = (mytempaltename = "2")
                Return "Accumulated quarterly values"

            Case True = (mytempaltename = "3")
                Return "Accumulated monthly values"

            Case True = (mytempaltename = "4")
                Return "Accumulated weekly values"

            Case True = (mytempaltename = "5")
                Return "Average annual values"

            Case True = (mytempaltename = "6")
                Return "Average quarterly values"

            Case True = (mytempaltename = "7")
                Return "Average monthly values"

            Case True = (mytempaltename = "8")
                Return "Average weekly values"

            ' Unknown codes such as "312" pass through unchanged, so MeasureTemplate matches them
            ' against its cases as they are.
            Case Else
                Return mytempaltename

        End Select

    End Function

    ''' <summary>
    ''' Builds a WITH MEMBER text for codes 200 to 205 in local variables from operand names that
    ''' start empty, adds format and solve-order parts, and returns Nothing, so callers receive no
    ''' measure from it.
    ''' </summary>
    Private Shadows Function SimpleCalculation(ByRef mymeasure As Measure, ByVal mytemplatename As String, ByVal simpleUN As String, ByVal simpleFormatString As String, ByVal simpleSolveorder As String) As Measure

        Dim simpleCalMDX As String = ""
        Dim simpleCalMDXWITH As String = ""
        Dim simplemds As String = ""
        Dim simpleDesignerMDX As String = ""
        Dim simpleCalMDX1TOTAL As String = ""

        Dim simpleCalMDX1WITH As String = ""
        Dim simpleCalMDX1WITHALL As String = ""

        Dim Measure1Name As String = ""
        Dim Measure2Name As String = ""
        Dim DesignerWITH As String = ""
        Dim designerMDXfillterstring As String = ""

        Select Case mytemplatename
            Case "200"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"
                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"
                simpleCalMDXWITH = simpleCalMDXWITH & "'" & Measure1Name & "+" & Measure2Name & "'|"

                designerMDXfillterstring = "'" & Measure1Name & "+" & Measure2Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"
            Case "201"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"
                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"
                simpleCalMDXWITH = simpleCalMDXWITH & "'" & Measure1Name & "-" & Measure2Name & "'|"

                designerMDXfillterstring = "'" & Measure1Name & "-" & Measure2Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"
            Case "202"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"

                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"

                simpleCalMDXWITH = simpleCalMDXWITH & "'(" & Measure1Name & "-" & Measure2Name & ")/" & Measure1Name & "'|"

                designerMDXfillterstring = "'(" & Measure1Name & "-" & Measure2Name & ")/" & Measure1Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"

            Case "203"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"
                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"
                simpleCalMDXWITH = simpleCalMDXWITH & "'" & Measure1Name & "/" & Measure2Name & "'|"

                designerMDXfillterstring = "'" & Measure1Name & "/" & Measure2Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"
            Case "204"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"

                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"
                simpleCalMDXWITH = simpleCalMDXWITH & "'(" & Measure1Name & "-" & Measure2Name & ")/" & Measure2Name & "'|"

                designerMDXfillterstring = "'(" & Measure1Name & "-" & Measure2Name & ")/" & Measure2Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"

            Case "205"

                simpleCalMDXWITH = simpleCalMDXWITH & "MEMBER|"
                simpleCalMDXWITH = simpleCalMDXWITH & simpleUN & "|"

                simpleCalMDXWITH = simpleCalMDXWITH & "AS|"

                simpleCalMDXWITH = simpleCalMDXWITH & "'" & Measure1Name & "*" & Measure2Name & "'|"

                designerMDXfillterstring = "'" & Measure1Name & "*" & Measure2Name & "'|"
                simpleCalMDXWITH = simpleCalMDXWITH & "|"


        End Select

        If String.IsNullOrEmpty(simpleFormatString) Then

            If Not simpleCalMDXWITH = "" Then

                simpleCalMDXWITH = simpleCalMDXWITH & ","
                simpleCalMDXWITH = simpleCalMDXWITH & "FORMAT_STRING = '" & simpleFormatString & "'|"

            End If
        End If

        If Not simpleSolveorder = "" Then

            If Not simpleCalMDXWITH = "" Then

                simpleCalMDXWITH = simpleCalMDXWITH & ","
                simpleCalMDXWITH = simpleCalMDXWITH & "SOLVE_ORDER = " & simpleSolveorder & "|"

            End If

        End If


        If Not simpleCalMDX1WITH = "" Then
            simplemds = simplemds & " " & "|" & simpleCalMDX1WITH
        End If


        If Not simpleCalMDX1WITHALL = "" Then
            simplemds = simplemds & " " & "|" & simpleCalMDX1WITHALL
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Copies all ten operand settings from this measure onto the target. Then it appends each
    ''' non-empty operand All text to the target's tuple WITH text, each after a line break, and
    ''' marks the target as a tuple. Example: with both set, the text becomes existing text, break,
    ''' operand-1 text, break, operand-2 text. It returns the target it was given.
    ''' </summary>
    Private Function PopulateSimpleMeasures(ByRef mymeasure As Measure) As Measure
        mymeasure.SimpleCalculationMeasure2 = Me.SimpleCalculationMeasure2
        mymeasure.SimpleCalculationMeasure2format = Me.SimpleCalculationMeasure2format
        mymeasure.SimpleCalculationMeasure2solveorder = Me.SimpleCalculationMeasure2solveorder
        mymeasure.SimpleCalculationMeasure2withexpression = Me.SimpleCalculationMeasure2withexpression
        mymeasure.SimpleCalculationMeasure2withexpressionAll = Me.SimpleCalculationMeasure2withexpressionAll
        mymeasure.SimpleCalculationMeasure1 = Me.SimpleCalculationMeasure1
        mymeasure.SimpleCalculationMeasure1format = Me.SimpleCalculationMeasure1format
        mymeasure.SimpleCalculationMeasure1solveorder = Me.SimpleCalculationMeasure1solveorder
        mymeasure.SimpleCalculationMeasure1withexpression = Me.SimpleCalculationMeasure1withexpression
        mymeasure.SimpleCalculationMeasure1withexpressionAll = Me.SimpleCalculationMeasure1withexpressionAll

        If Not mymeasure.SimpleCalculationMeasure1withexpressionAll = "" Then
            mymeasure.TupleWithMemberExpressionMDX = mymeasure.TupleWithMemberExpressionMDX & vbCrLf & mymeasure.SimpleCalculationMeasure1withexpressionAll
            mymeasure.IsItTuple = True
        End If

        If Not mymeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
            mymeasure.TupleWithMemberExpressionMDX = mymeasure.TupleWithMemberExpressionMDX & vbCrLf & mymeasure.SimpleCalculationMeasure2withexpressionAll
            mymeasure.IsItTuple = True

        End If

        Return mymeasure
    End Function


    ''' <summary>
    ''' Common finishing step for most templates: the derived measure takes this measure's format
    ''' and solve order, and its children cardinality is set to zero.
    ''' </summary>
    Private Sub FormatAndSolveOrder(ByRef myMeasure As Measure)


        myMeasure.FormatString = Me.FormatString
        myMeasure.SolveOrder = Me.SolveOrder
        myMeasure.MemberChildrenCardinality = 0

    End Sub


    ''' <summary>
    ''' Default indexed property that derives a new user-defined calculated measure from this one.
    ''' The code is normalized by TemplateTypeCheck, then one case builds the expression, unique
    ''' name, template code and helper WITH text. Operand and parallel settings are copied after the
    ''' case. RelativeHierarchyName and RelativeMeasureAxis drive the 300-series cases.
    ''' </summary>
    Default Public ReadOnly Property MeasureTemplate(ByVal MyTemplateName As String, Optional ByVal TimeLevelAll As String = "", Optional ByVal TimeHierarchy As String = "", Optional ByVal IfSimpleUN As String = "", Optional ByVal IfSimpleFormatString As String = "", Optional ByVal IfSimpleSolveorder As String = "", Optional ByVal RelativeHierarchyName As String = "", Optional ByVal RelativeMeasureAxis As String = "") As Measure
        Get


            ' Example: "3" becomes "Accumulated monthly values" and "100" becomes "Parallel_Time";
            ' codes such as "205" or "312" are unchanged.
            MyTemplateName = TemplateTypeCheck(MyTemplateName)

            Dim newMeasure As Measure
            Dim TemplteName As String = String.Empty


            newMeasure = Nothing

            ' The comparison is between strings, not numbers. A UserDefined source asking for
            ' "299" gets Nothing because "299" sorts before "300". The 300-series, "999" and the
            ' descriptive time keys, which start with letters, sort at or after "300" and
            ' continue.
            If MeasureScope = MeasureScopeEnum.UserDefined AndAlso MyTemplateName < 300.ToString() Then
                Return Nothing
            End If


            ' Without a group no measure can be created, and the property falls through to its
            ' final Return Nothing.
            If Not MeasureGroup Is Nothing Then
                ' The new measure joins this measure's group, so it shares its level, cube and
                ' server context. It is always UserDefined, so its WITH clause is emitted.
                newMeasure = New Measure(MeasureGroup, MeasureScopeEnum.UserDefined)



                ' Marks the source, not the new measure. This happens before any case runs, so it
                ' stays set even when a relative case later returns Nothing.
                mvarIsTemplate = True

                ' A tuple source is referenced by its tuple MDX and any other source by its unique
                ' name.
                If IsItTuple Then
                    newMeasure.TemplateMeasureBase = TupleMDX
                Else
                    newMeasure.TemplateMeasureBase = UniqueName
                End If
                ' The derived measure keeps the source's tuple WITH text as its template WITH
                ' base.
                newMeasure.TemplateWithMeasureBase = TupleWithMemberExpressionMDX

                ' A derived measure has no member key and is neither a placeholder nor a data
                ' member.
                newMeasure.MemberKey = String.Empty
                newMeasure.MemberIsPlaceholder = False
                newMeasure.MemberIsData = False

                mvarIsTemplate = True

                ' Reading WithMemberExpression rebuilds the source's clause. When it is non-empty,
                ' the new measure carries it as tuple text with a leading "|". If the source also
                ' has its own tuple text, that replaces the clause instead of being added to it.
                ' The relative cases and case 999 later overwrite this value.
                If Not WithMemberExpression = "" Then
                    newMeasure.TupleWithMemberExpressionMDX = "|" & WithMemberExpression

                    If Not Me.TupleWithMemberExpressionMDX = "" Then
                        newMeasure.TupleWithMemberExpressionMDX = "|" & TupleWithMemberExpressionMDX
                    End If

                    newMeasure.IsItTuple = True
                End If
                ' Provisional; the source's own IsSimpleCalculation replaces it after the Select.
                newMeasure.IsSimpleCalculation = "YES"
                newMeasure.MemberCaption = Name
                newMeasure.Caption = Name
                newMeasure.Name = Name

                ' Most cases name the new measure after its source; the parallel-period and time
                ' cases rename it with a suffix.
                TemplteName = Name
                Select Case MyTemplateName

                    ' Code 312 reaches this case unchanged from TemplateTypeCheck. It builds the
                    ' same relative formulas as cases 300 to 302. For Axis(0) it names its set
                    ' after row sums, and for Axis(1) after row differences.
                    Case "312"

                        Dim CategoryOnAxisNamedSet As String
                        Dim DimeniosnOnAxisNamedSet As String
                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String
                        Dim relativeStringArray() As String

                        newMeasure.OlapType = OlapType.Measure

                        relativeNamedSet = ""
                        CategoryOnAxisNamedSet = "CubePlayerRowSumSet"
                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If

                        DimeniosnOnAxisNamedSet = ""
                        ' RelativeHierarchyName carries the hierarchy expressions of both axes,
                        ' separated by ten "|" characters: part 0 for Axis(0), part 1 for Axis(1).
                        ' Without that separator, any axis other than Axis(0) reads a missing part
                        ' 1. The Catch then shows a message and the property returns Nothing.
                        If RelativeHierarchyName <> "" Then
                            Try
                                ' Example: "[Product].[Category].CurrentMember" and
                                ' "[Time].[Month].CurrentMember" joined by ten "|" characters
                                ' split into those two parts.
                                relativeStringArray = Split(RelativeHierarchyName, "||||||||||")

                                If RelativeMeasureAxis = "Axis(0)" Then
                                    DimeniosnOnAxisNamedSet = relativeStringArray(0)
                                Else
                                    DimeniosnOnAxisNamedSet = relativeStringArray(1)
                                End If

                                ' Example: "[Product].[Category].CurrentMember" loses its suffix
                                ' and becomes "[Product].[Category]". The test ignores letter
                                ' case. A name without the trailing suffix still has every
                                ' .CurrentMember removed, in any letter case.
                                If DimeniosnOnAxisNamedSet.ToUpper.EndsWith(".CURRENTMEMBER") Then
                                    DimeniosnOnAxisNamedSet = DimeniosnOnAxisNamedSet.Substring(0, DimeniosnOnAxisNamedSet.Length - ".CurrentMember".Length)
                                Else

                                    DimeniosnOnAxisNamedSet = Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text)

                                End If

                            Catch ex As Exception
                                MessageBox.Show("Extracting tuple from axis in Diff measures" & ex.Message.ToString, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return Nothing
                            End Try


                            ' An empty extracted part builds no named set and leaves
                            ' relativeNamedSet empty; the formula then falls back to a constant
                            ' further down.
                            If Not DimeniosnOnAxisNamedSet = "" Then
                                CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                                relativeNamedSet = relativeNamedSet & "SET|"
                                relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                                relativeNamedSet = relativeNamedSet & "AS|"
                                relativeNamedSet = relativeNamedSet & "'|"
                                ' Produces, one item per line, SET, the bracketed set name, AS, a
                                ' quote, Extract (Axis(0), [Product].[Category]) and a closing
                                ' quote. The set thus holds the hierarchy's members taken from
                                ' that axis.
                                relativeNamedSet = relativeNamedSet & "Extract (" & RelativeMeasureAxis & ", " & Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text) & ")|"

                                relativeNamedSet = relativeNamedSet & "'|"

                                ' The "|" markers become line breaks only after the whole
                                ' definition is assembled.
                                relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)
                            End If

                        Else

                            ' With no hierarchy given, the named set is the whole axis named by
                            ' RelativeMeasureAxis.
                            CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                            relativeNamedSet = relativeNamedSet & "SET|"
                            relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                            relativeNamedSet = relativeNamedSet & "AS|"
                            relativeNamedSet = relativeNamedSet & "'|"
                            relativeNamedSet = relativeNamedSet & RelativeMeasureAxis & "|"
                            relativeNamedSet = relativeNamedSet & "'|"

                            relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        End If
                        relativeTemplateMDX = ""

                        If Not RelativeHierarchyName = "" Then

                            ' The formula is chosen by the source's MeasureTemplateType, not by
                            ' the requested code. Item is zero-based and Rank one-based, so
                            ' Item(Rank-1) is the current position and Item(Rank-2) the one
                            ' before. Type 302 gives the difference from the previous position,
                            ' and NULL at the first position.
                            If MeasureTemplateType = "302" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(Rank((DIMENSION_|.CurrentMember),SET_|)=1, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) - |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            ElseIf MeasureTemplateType = "301" Then

                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                ' Type 301 gives the ratio current/previous, NULL when the
                                ' previous value is zero. Example: 120 after 100 gives 1.2.
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                ' Any other source type gives the growth rate, the ratio minus
                                ' one. Example: 120 after 100 gives 0.2.
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            End If
                            ' Placeholders end with "|" so they are replaced before "|" turns into
                            ' a line break; in the reverse order they would split and remain in
                            ' the text. Both axis cases substitute the same way, and any other
                            ' axis value leaves the placeholders unreplaced.
                            Select Case RelativeMeasureAxis

                                Case "Axis(0)"

                                    Try
                                        ' Operand 1 fills every measure slot, the stripped
                                        ' hierarchy fills the dimension slot and the bracketed set
                                        ' name fills the set slot.
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)

                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                                Case "Axis(1)"


                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                            End Select
                        Else

                            ' Without a hierarchy there is no position to compare, so operand 1 is
                            ' compared with itself: 0 or NULL for type 302, 1 or NULL otherwise.
                            ' The "|" markers stay in this text.
                            If MeasureTemplateType = "302" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_| - MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_|/MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)

                            End If
                        End If

                        ' An empty dimension part, which includes an empty RelativeHierarchyName,
                        ' replaces the formula with '1' for codes 300 and 301, or with operand 1
                        ' itself for 302, written as quote, marker, text, marker, quote. The
                        ' requested code is tested, so under code 312 the formula is left as
                        ' built.
                        If DimeniosnOnAxisNamedSet = "" Then

                            If MyTemplateName = "300" Or MyTemplateName = "301" Then
                                relativeTemplateMDX = "'|1|'"
                            ElseIf MyTemplateName = "302" Then
                                relativeTemplateMDX = "'|" + SimpleCalculationMeasure1 + "|'"
                            End If
                        End If

                        ' The unique name is the cube's measures hierarchy plus the source name,
                        ' for example [Measures].[Sales], so the derived measure has the same name
                        ' as its source.
                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True
                        ' The named-set text is stored twice: in operand 2's WITH slot and as the
                        ' tuple WITH text that WithMemberExpression appends. The source's
                        ' operand-1 All text follows it after a line break.
                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll
                        End If

                        FormatAndSolveOrder(newMeasure)

                    ' Pairwise variant of the relative formulas: a value appears only at even
                    ' positions in the set, comparing each even position with the odd one before
                    ' it.
                    Case "309", "310", "311"

                        Dim CategoryOnAxisNamedSet As String
                        Dim DimeniosnOnAxisNamedSet As String
                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String
                        Dim relativeStringArray() As String

                        newMeasure.OlapType = OlapType.Measure

                        relativeNamedSet = ""
                        ' Uses the column-difference set for Axis(0) and the row-difference set
                        ' for Axis(1), as cases 300 to 302 do.
                        CategoryOnAxisNamedSet = "CubePlayerColumnDifferenceSet"
                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If

                        DimeniosnOnAxisNamedSet = ""
                        If RelativeHierarchyName <> "" Then
                            Try
                                ' Same ten-"|" split and part choice as case 312; a failure shows
                                ' a message and returns Nothing after the source was already
                                ' marked as a template.
                                relativeStringArray = Split(RelativeHierarchyName, "||||||||||")

                                If RelativeMeasureAxis = "Axis(0)" Then
                                    DimeniosnOnAxisNamedSet = relativeStringArray(0)
                                Else
                                    DimeniosnOnAxisNamedSet = relativeStringArray(1)
                                End If

                                If DimeniosnOnAxisNamedSet.ToUpper.EndsWith(".CURRENTMEMBER") Then
                                    DimeniosnOnAxisNamedSet = DimeniosnOnAxisNamedSet.Substring(0, DimeniosnOnAxisNamedSet.Length - ".CurrentMember".Length)
                                Else

                                    DimeniosnOnAxisNamedSet = Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text)

                                End If

                            Catch ex As Exception
                                MessageBox.Show("Extracting tuple from axis in Diff measures" & ex.Message.ToString, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return Nothing
                            End Try


                            ' An empty extracted part leaves no named set, and the constant
                            ' fallback below then replaces the formula.
                            If Not DimeniosnOnAxisNamedSet = "" Then
                                CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                                relativeNamedSet = relativeNamedSet & "SET|"
                                relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                                relativeNamedSet = relativeNamedSet & "AS|"
                                relativeNamedSet = relativeNamedSet & "'|"
                                relativeNamedSet = relativeNamedSet & "Extract (" & RelativeMeasureAxis & ", " & Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text) & ")|"

                                relativeNamedSet = relativeNamedSet & "'|"

                                relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)
                            End If

                        Else

                            CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                            relativeNamedSet = relativeNamedSet & "SET|"
                            relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                            relativeNamedSet = relativeNamedSet & "AS|"
                            relativeNamedSet = relativeNamedSet & "'|"
                            relativeNamedSet = relativeNamedSet & RelativeMeasureAxis & "|"
                            relativeNamedSet = relativeNamedSet & "'|"

                            relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        End If
                        relativeTemplateMDX = ""

                        If Not RelativeHierarchyName = "" Then

                            ' A rank is even exactly when Int(Rank/2)*2 equals it. Example: rank 4
                            ' gives 2*2 = 4, so position 4 is compared with position 3; rank 3
                            ' gives 1*2 = 2, so it shows NULL. Type 311 takes the difference, 310
                            ' the ratio, and any other type the ratio minus one.
                            If MeasureTemplateType = "311" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((int(Rank((DIMENSION_|.CurrentMember),SET_|) / 2) * 2) <> Rank((DIMENSION_|.CurrentMember),SET_|), NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) - |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            ElseIf MeasureTemplateType = "310" Then

                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((int(Rank((DIMENSION_|.CurrentMember),SET_|) / 2) * 2) <> Rank((DIMENSION_|.CurrentMember),SET_|), NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((int(Rank((DIMENSION_|.CurrentMember),SET_|) / 2) * 2) <> Rank((DIMENSION_|.CurrentMember),SET_|), NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            End If
                            Select Case RelativeMeasureAxis

                                Case "Axis(0)"

                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)

                                        ' Line breaks come last, after all three placeholders are
                                        ' in, as in the other relative cases.
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                                Case "Axis(1)"


                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                            End Select
                        Else

                            ' Without a hierarchy, operand 1 is compared with itself as in case
                            ' 312, with 311 taking the difference.
                            If MeasureTemplateType = "311" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_| - MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_|/MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)

                            End If
                        End If

                        ' The fallback tests the requested code: '1' for 309 and 310, operand 1
                        ' for 311.
                        If DimeniosnOnAxisNamedSet = "" Then

                            If MyTemplateName = "309" Or MyTemplateName = "310" Then
                                relativeTemplateMDX = "'|1|'"
                            ElseIf MyTemplateName = "311" Then
                                relativeTemplateMDX = "'|" + SimpleCalculationMeasure1 + "|'"
                            End If
                        End If

                        ' Same naming and WITH-text wiring as case 312: the set definition goes to
                        ' operand 2's slot and the tuple text, followed by the source's operand-1
                        ' All text.
                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True
                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll
                        End If

                        FormatAndSolveOrder(newMeasure)

                    ' Relative measures along one axis: each cell is compared with the previous
                    ' member of the same hierarchy on that axis, using the rank of the current
                    ' member in a named set built from that axis.
                    Case "300", "301", "302"

                        Dim CategoryOnAxisNamedSet As String
                        Dim DimeniosnOnAxisNamedSet As String
                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String
                        Dim relativeStringArray() As String

                        newMeasure.OlapType = OlapType.Measure

                        relativeNamedSet = ""
                        CategoryOnAxisNamedSet = "CubePlayerColumnDifferenceSet"
                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If

                        DimeniosnOnAxisNamedSet = ""
                        If RelativeHierarchyName <> "" Then
                            Try
                                ' Same ten-"|" split as the other relative cases; a failure shows
                                ' a message and the property returns Nothing.
                                relativeStringArray = Split(RelativeHierarchyName, "||||||||||")

                                If RelativeMeasureAxis = "Axis(0)" Then
                                    DimeniosnOnAxisNamedSet = relativeStringArray(0)
                                Else
                                    DimeniosnOnAxisNamedSet = relativeStringArray(1)
                                End If

                                If DimeniosnOnAxisNamedSet.ToUpper.EndsWith(".CURRENTMEMBER") Then
                                    DimeniosnOnAxisNamedSet = DimeniosnOnAxisNamedSet.Substring(0, DimeniosnOnAxisNamedSet.Length - ".CurrentMember".Length)
                                Else

                                    DimeniosnOnAxisNamedSet = Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text)

                                End If

                            Catch ex As Exception
                                MessageBox.Show("Extracting tuple from axis in Diff measures" & ex.Message.ToString, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return Nothing
                            End Try


                            ' Only a non-empty part produces the Extract-based set; an empty part
                            ' leaves relativeNamedSet empty.
                            If Not DimeniosnOnAxisNamedSet = "" Then
                                CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                                relativeNamedSet = relativeNamedSet & "SET|"
                                relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                                relativeNamedSet = relativeNamedSet & "AS|"
                                relativeNamedSet = relativeNamedSet & "'|"
                                relativeNamedSet = relativeNamedSet & "Extract (" & RelativeMeasureAxis & ", " & Replace(DimeniosnOnAxisNamedSet, ".CurrentMember", "", , -1, CompareMethod.Text) & ")|"

                                relativeNamedSet = relativeNamedSet & "'|"

                                relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)
                            End If

                        Else

                            CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"
                            relativeNamedSet = relativeNamedSet & "SET|"
                            relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"

                            relativeNamedSet = relativeNamedSet & "AS|"
                            relativeNamedSet = relativeNamedSet & "'|"
                            relativeNamedSet = relativeNamedSet & RelativeMeasureAxis & "|"
                            relativeNamedSet = relativeNamedSet & "'|"

                            relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        End If
                        relativeTemplateMDX = ""

                        If Not RelativeHierarchyName = "" Then

                            ' Same three formulas as case 312, selected by the source's
                            ' MeasureTemplateType: 302 the difference, 301 the ratio, any other
                            ' type the ratio minus one.
                            If MeasureTemplateType = "302" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(Rank((DIMENSION_|.CurrentMember),SET_|)=1, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) - |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            ElseIf MeasureTemplateType = "301" Then

                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            End If
                            ' Substitution order matters as in case 312; an axis value other than
                            ' Axis(0) or Axis(1) leaves the placeholders in place.
                            Select Case RelativeMeasureAxis

                                Case "Axis(0)"

                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)

                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                                Case "Axis(1)"


                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", CategoryOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                            End Select
                        Else

                            ' Without a hierarchy, operand 1 is compared with itself: 0 or NULL
                            ' for type 302, 1 or NULL otherwise.
                            If MeasureTemplateType = "302" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_| - MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_|/MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)

                            End If
                        End If

                        ' Constant fallback whenever the dimension part is empty: '1' for codes
                        ' 300 and 301, operand 1 for 302.
                        If DimeniosnOnAxisNamedSet = "" Then

                            If MyTemplateName = "300" Or MyTemplateName = "301" Then
                                relativeTemplateMDX = "'|1|'"
                            ElseIf MyTemplateName = "302" Then
                                relativeTemplateMDX = "'|" + SimpleCalculationMeasure1 + "|'"
                            End If
                        End If

                        ' The derived measure keeps its source's name under the measures
                        ' hierarchy.
                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True
                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll
                        End If

                        FormatAndSolveOrder(newMeasure)

                    ' Cross-axis variant. For a measure on Axis(0), the named set is built from
                    ' Axis(1) using hierarchy part 1; for Axis(1), from Axis(0) using part 0. The
                    ' comparison therefore runs along the opposite axis.
                    Case "306", "307", "308"

                        Dim CategoryOnAxisNamedSet As String
                        Dim DimeniosnOnAxisNamedSet As String
                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String
                        Dim relativeStringArray() As String

                        newMeasure.OlapType = OlapType.Measure

                        relativeNamedSet = ""
                        ' Roles are swapped compared with the other relative cases:
                        ' CategoryOnAxisNamedSet holds an axis expression and
                        ' DimeniosnOnAxisNamedSet holds the set name.
                        CategoryOnAxisNamedSet = "Axis(1)"
                        DimeniosnOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        If RelativeMeasureAxis = "Axis(1)" Then
                            DimeniosnOnAxisNamedSet = "CubePlayerColumnDifferenceSet"
                            CategoryOnAxisNamedSet = "Axis(0)"
                        End If

                        Dim relativeHierarchyOnColumn As String
                        relativeHierarchyOnColumn = ""
                        If RelativeHierarchyName <> "" Then
                            Try
                                relativeStringArray = Split(RelativeHierarchyName, "||||||||||")

                                ' Part selection is reversed here: Axis(1) reads part 0, and any
                                ' other value reads part 1, which throws into the Catch when the
                                ' name has no separator.
                                If RelativeMeasureAxis = "Axis(1)" Then
                                    relativeHierarchyOnColumn = relativeStringArray(0)
                                Else
                                    relativeHierarchyOnColumn = relativeStringArray(1)
                                End If
                                If relativeHierarchyOnColumn.ToUpper.EndsWith(".CURRENTMEMBER") Then
                                    relativeHierarchyOnColumn = relativeHierarchyOnColumn.Substring(0, relativeHierarchyOnColumn.Length - ".CurrentMember".Length)
                                Else

                                    relativeHierarchyOnColumn = Replace(relativeHierarchyOnColumn, ".CurrentMember", "", , -1, CompareMethod.Text)

                                End If


                            Catch ex As Exception
                                MessageBox.Show("Extracting tuple from axis in Diff measures" & ex.Message.ToString, "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return Nothing
                            End Try


                            ' An empty column part builds no set, and the constant fallback below
                            ' applies.
                            If Not relativeHierarchyOnColumn = "" Then
                                DimeniosnOnAxisNamedSet = "[" & DimeniosnOnAxisNamedSet & "]"
                                relativeNamedSet = relativeNamedSet & "SET|"
                                relativeNamedSet = relativeNamedSet & DimeniosnOnAxisNamedSet & "|"

                                relativeNamedSet = relativeNamedSet & "AS|"
                                relativeNamedSet = relativeNamedSet & "'|"
                                ' Example for Axis(0): SET, the bracketed row-difference set, AS,
                                ' then ' Extract (Axis(1), [Time].[Month]) ' on separate lines.
                                relativeNamedSet = relativeNamedSet & "Extract (" & CategoryOnAxisNamedSet & ", " & Replace(relativeHierarchyOnColumn, ".CurrentMember", "", , -1, CompareMethod.Text) & ")|"

                                relativeNamedSet = relativeNamedSet & "'|"

                                relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)
                            End If

                        Else

                            ' With no hierarchy name, the set is RelativeMeasureAxis itself, the
                            ' measure's own axis, not the opposite one used above.
                            DimeniosnOnAxisNamedSet = "[" & DimeniosnOnAxisNamedSet & "]"
                            relativeNamedSet = relativeNamedSet & "SET|"
                            relativeNamedSet = relativeNamedSet & DimeniosnOnAxisNamedSet & "|"

                            relativeNamedSet = relativeNamedSet & "AS|"
                            relativeNamedSet = relativeNamedSet & "'|"
                            relativeNamedSet = relativeNamedSet & RelativeMeasureAxis & "|"
                            relativeNamedSet = relativeNamedSet & "'|"

                            relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        End If

                        relativeTemplateMDX = ""

                        If Not RelativeHierarchyName = "" Then

                            ' Type 308 is the plain difference from the previous position, with no
                            ' NULL guard at the first position. Type 307 gives the ratio and any
                            ' other type the ratio minus one, both NULL when the previous value is
                            ' zero.
                            If MeasureTemplateType = "308" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) - |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            ElseIf MeasureTemplateType = "307" Then

                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|))))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)=0, NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "(((SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-1),MEASURE_|) / |"
                                relativeTemplateMDX = relativeTemplateMDX & "(SET_|.Item(Rank((DIMENSION_|.CurrentMember),SET_|)-2),MEASURE_|)-1)))|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                            End If

                            ' Both axes substitute operand 1, the column hierarchy and the set
                            ' name in the same way; only the case labels differ.
                            Select Case RelativeMeasureAxis

                                Case "Axis(1)"


                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", relativeHierarchyOnColumn)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", DimeniosnOnAxisNamedSet)

                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                                Case "Axis(0)"


                                    Try
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "DIMENSION_|", relativeHierarchyOnColumn)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "SET_|", DimeniosnOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                                    Catch ex As Exception

                                    End Try

                            End Select

                        Else

                            ' Without a hierarchy, operand 1 is compared with itself: 0 or NULL
                            ' for type 308, 1 or NULL otherwise.
                            If MeasureTemplateType = "308" Then
                                relativeTemplateMDX = relativeTemplateMDX & "'|"

                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_| - MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                            Else
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = relativeTemplateMDX & "IIF(MEASURE_|=0,NULL,|"
                                relativeTemplateMDX = relativeTemplateMDX & "MEASURE_|/MEASURE_|)|"
                                relativeTemplateMDX = relativeTemplateMDX & "'|"
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)

                            End If
                        End If

                        ' The fallback tests relativeHierarchyOnColumn: '1' for 306 and 307,
                        ' operand 1 for 308.
                        If relativeHierarchyOnColumn = "" Then

                            If MyTemplateName = "306" Or MyTemplateName = "307" Then
                                relativeTemplateMDX = "'|1|'"
                            ElseIf MyTemplateName = "308" Then
                                relativeTemplateMDX = "'|" + SimpleCalculationMeasure1 + "|'"
                            End If
                        End If

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True

                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll

                        End If

                        FormatAndSolveOrder(newMeasure)

                    ' Rank measure. It ranks the current cell among the members of a total set
                    ' ordered by the measure, largest first. It always defines two named sets: one
                    ' bound to Axis(0) and a row set bound to Axis(1).
                    Case "303"

                        Dim CategoryOnAxisNamedSet As String

                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String

                        newMeasure.OlapType = OlapType.Measure
                        relativeNamedSet = ""
                        relativeTemplateMDX = ""

                        ' For Axis(1) the first set takes the row-difference name, but its body is
                        ' Axis(0) either way.
                        CategoryOnAxisNamedSet = "CubePlayerColumnSet"
                        Dim rowNamedSet As String
                        rowNamedSet = ""

                        Dim RowSetName As String
                        RowSetName = "CubePlayerRowSet"


                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If
                        CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"

                        relativeNamedSet = relativeNamedSet & "SET|"
                        relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"
                        relativeNamedSet = relativeNamedSet & "AS|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = relativeNamedSet & "Axis(0)|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        RowSetName = "[" & RowSetName & "]"

                        ' The row set always holds all of Axis(1).
                        rowNamedSet = rowNamedSet & "SET|"
                        rowNamedSet = rowNamedSet & RowSetName & "|"
                        rowNamedSet = rowNamedSet & "AS|"
                        rowNamedSet = rowNamedSet & "'|"
                        rowNamedSet = rowNamedSet & "Axis(1)|"
                        rowNamedSet = rowNamedSet & "'|"

                        rowNamedSet = Replace(rowNamedSet, "|", vbCrLf)

                        relativeTemplateMDX = ""
                        relativeTemplateMDX = relativeTemplateMDX & "'|"
                        ' The formula is Rank(TUPLE, Order(TOTAL_SET, MEASURE_TUPLE, BDESC),
                        ' MEASURE_TUPLE). BDESC sorts by value descending across the hierarchy, so
                        ' the largest value gets rank 1. Example: values 50, 80 and 20 give the 80
                        ' cell rank 1 and the 20 cell rank 3.
                        relativeTemplateMDX = relativeTemplateMDX & "Rank (TUPLE_|, Order(TOTAL_SET_|,MEASURE_|_TUPLE, BDESC), MEASURE_|_TUPLE)"
                        relativeTemplateMDX = relativeTemplateMDX & "|'|"
                        Dim relativeStringTuple() As String

                        ' Split on ten "|" characters. An empty RelativeHierarchyName gives a
                        ' single empty part, so reading part 1 fails inside the Try below,
                        ' TupleString stays empty and the tuple becomes "()".
                        relativeStringTuple = Split(RelativeHierarchyName, "||||||||||")

                        Dim relativeStringMeasure As String
                        Dim TupleString As String
                        relativeStringMeasure = ""
                        TupleString = ""

                        Select Case RelativeMeasureAxis
                            Case "Axis(0)"


                                Try
                                    ' For Axis(0) the ranked tuple is the row part, so the current
                                    ' row is ranked within the row set by the measure at the
                                    ' current column.
                                    TupleString = relativeStringTuple(1)

                                Catch ex As Exception
                                End Try
                                ' The measure tuple pairs the column part with operand 1, for
                                ' example ([Product].[Category].CurrentMember,
                                ' [Measures].[Sales]), so ordering uses the measure's value at the
                                ' current column.
                                relativeStringMeasure = relativeStringTuple(0) & ", " & SimpleCalculationMeasure1

                                ' MEASURE_|_TUPLE must be replaced before MEASURE_|, since the
                                ' shorter placeholder is a prefix of the longer one and would
                                ' otherwise split it.
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", RowSetName)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|_TUPLE", "(" & relativeStringMeasure & ")")
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & TupleString & ")")

                            Case "Axis(1)"


                                Try
                                    TupleString = relativeStringTuple(0)

                                Catch ex As Exception
                                End Try
                                ' Axis(1) checks the length before reading part 1 and falls back
                                ' to an empty part, giving ", operand" inside the measure tuple.
                                relativeStringMeasure = If(relativeStringTuple.Length > 1, relativeStringTuple(1), "") & ", " & SimpleCalculationMeasure1


                                ' For Axis(1) the total set is the first named set, whose body is
                                ' Axis(0), so the current column is ranked among the columns.
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", CategoryOnAxisNamedSet)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|_TUPLE", "(" & relativeStringMeasure & ")")
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & TupleString & ")")


                        End Select


                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        ' The quote markers around the expression become line breaks only now,
                        ' after every placeholder has been replaced.
                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                        newMeasure.MemberExpression = relativeTemplateMDX


                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True


                        ' When an Axis(0) measure has no row part, the row set definition is
                        ' dropped from the WITH text and the rank becomes the constant 1.
                        If RelativeMeasureAxis = "Axis(0)" AndAlso relativeStringTuple.Length = 2 AndAlso String.IsNullOrEmpty(relativeStringTuple(1)) Then
                            rowNamedSet = ""
                            newMeasure.MemberExpression = Replace("'|1|'", "|", vbCrLf)
                        End If

                        ' The set definitions, both of them or only the first, become operand 2's
                        ' WITH text and the tuple WITH text.
                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet & rowNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet & rowNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll

                        End If
                        FormatAndSolveOrder(newMeasure)

                    ' Share measure: the current tuple's value divided by the sum of operand 1
                    ' over a total set, NULL when the sum or the value is zero. Example: a tuple
                    ' value of 25 against a total of 200 gives 0.125.
                    Case "304"

                        Dim CategoryOnAxisNamedSet As String

                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String

                        newMeasure.OlapType = OlapType.Measure
                        relativeNamedSet = ""
                        relativeTemplateMDX = ""

                        CategoryOnAxisNamedSet = "CubePlayerColumnSet"
                        Dim rowNamedSet As String
                        rowNamedSet = ""

                        Dim RowSetName As String
                        RowSetName = "CubePlayerRowSet"


                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If
                        CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"

                        relativeNamedSet = relativeNamedSet & "SET|"
                        relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"
                        relativeNamedSet = relativeNamedSet & "AS|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = relativeNamedSet & "Axis(0)|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        RowSetName = "[" & RowSetName & "]"

                        rowNamedSet = rowNamedSet & "SET|"
                        rowNamedSet = rowNamedSet & RowSetName & "|"
                        rowNamedSet = rowNamedSet & "AS|"
                        rowNamedSet = rowNamedSet & "'|"
                        rowNamedSet = rowNamedSet & "Axis(1)|"
                        rowNamedSet = rowNamedSet & "'|"

                        rowNamedSet = Replace(rowNamedSet, "|", vbCrLf)
                        relativeTemplateMDX = ""
                        relativeTemplateMDX = relativeTemplateMDX & "'|"

                        ' TUPLE_| and TOTAL_SET_| each appear twice in the formula, once in a
                        ' guard and once in the division, so each substitution fills both places.
                        relativeTemplateMDX = relativeTemplateMDX & "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"

                        relativeTemplateMDX = relativeTemplateMDX & "'|"


                        Dim relativeStringTuple() As String

                        ' Same ten-"|" split; an empty name yields one empty part, which the
                        ' branches below send to the constant fallback.
                        relativeStringTuple = Split(RelativeHierarchyName, "||||||||||")

                        Dim relativeStringMeasure As String
                        Dim MemberString As String
                        relativeStringMeasure = ""
                        MemberString = ""

                        Select Case RelativeMeasureAxis
                            Case "Axis(0)"

                                Try
                                    MemberString = relativeStringTuple(0)

                                    ' Both parts filled: the tuple pairs part 0 with operand 1,
                                    ' and the total runs over the row set built from Axis(1).
                                    If relativeStringTuple.Length = 2 AndAlso Not String.IsNullOrEmpty(relativeStringTuple(1)) AndAlso Not String.IsNullOrEmpty(relativeStringTuple(0)) Then
                                        relativeStringMeasure = relativeStringTuple(0) & ", " & SimpleCalculationMeasure1
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", RowSetName)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")
                                    ElseIf MemberString = "" AndAlso relativeStringTuple.Length > 1 AndAlso Not relativeStringTuple(1) = "" Then
                                        relativeStringMeasure = SimpleCalculationMeasure1
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", RowSetName)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")
                                    Else
                                        ' Every other combination, an empty name included, falls
                                        ' back to the constant '1'.
                                        relativeTemplateMDX = "'|"
                                        relativeTemplateMDX = relativeTemplateMDX & "1|"
                                        relativeTemplateMDX = relativeTemplateMDX & "'|"

                                    End If

                                Catch ex As Exception
                                End Try


                            Case "Axis(1)"


                                Try
                                    ' For Axis(1) the member comes from part 1 when it exists, and
                                    ' the total runs over the first named set, whose body is
                                    ' Axis(0).
                                    If relativeStringTuple.Length > 1 Then MemberString = relativeStringTuple(1)

                                    ' Both parts filled: the tuple pairs part 1 with operand 1.
                                    If relativeStringTuple.Length = 2 AndAlso Not String.IsNullOrEmpty(relativeStringTuple(0)) AndAlso Not String.IsNullOrEmpty(relativeStringTuple(1)) Then
                                        relativeStringMeasure = relativeStringTuple(1) & ", " & SimpleCalculationMeasure1
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", CategoryOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")
                                    ElseIf MemberString = "" AndAlso Not relativeStringTuple(0) = "" Then
                                        relativeStringMeasure = SimpleCalculationMeasure1
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", CategoryOnAxisNamedSet)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                        relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")
                                    Else
                                        relativeTemplateMDX = "'|"
                                        relativeTemplateMDX = relativeTemplateMDX & "1|"
                                        relativeTemplateMDX = relativeTemplateMDX & "'|"

                                    End If

                                Catch ex As Exception
                                End Try

                        End Select


                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True
                        ' An Axis(0) measure with an empty row part drops the row set from the
                        ' WITH text, matching the constant result chosen above for that case.
                        If RelativeMeasureAxis = "Axis(0)" AndAlso relativeStringTuple.Length = 2 AndAlso String.IsNullOrEmpty(relativeStringTuple(1)) Then
                            rowNamedSet = ""
                        End If

                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet & rowNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet & rowNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll

                        End If
                        FormatAndSolveOrder(newMeasure)

                    ' Share measure with a generated total set: like case 304, but the divisor
                    ' sums operand 1 over a third named set whose body depends on which axis parts
                    ' are filled.
                    Case "305"

                        Dim CategoryOnAxisNamedSet As String

                        Dim relativeTemplateMDX As String
                        Dim relativeNamedSet As String
                        Dim rowNamedSet As String

                        newMeasure.OlapType = OlapType.Measure
                        relativeNamedSet = ""
                        rowNamedSet = ""
                        relativeTemplateMDX = ""

                        Dim RowSetName As String
                        RowSetName = "CubePlayerRowSet"

                        ' Index 1 is read directly below. A name without the ten-"|" separator
                        ' is padded to two parts, so index 1 then reads as empty.
                        Dim relativeStringTuplAndOther() As String = Split(RelativeHierarchyName, "||||||||||")
                        If relativeStringTuplAndOther.Length < 2 Then ReDim Preserve relativeStringTuplAndOther(1)
                        Dim RelativeExpression As String
                        RelativeExpression = ""

                        ' Records which of the two parts are filled in a label variable.
                        If Not relativeStringTuplAndOther(0) = "" AndAlso Not relativeStringTuplAndOther(1) = "" Then
                            RelativeExpression = "OBJE"
                        ElseIf Not relativeStringTuplAndOther(0) = "" AndAlso relativeStringTuplAndOther(1) = "" Then
                            RelativeExpression = "OS_0"
                        ElseIf relativeStringTuplAndOther(0) = "" AndAlso Not relativeStringTuplAndOther(1) = "" Then
                            RelativeExpression = "OS_1"
                        Else
                            RelativeExpression = "NISTA"
                        End If


                        CategoryOnAxisNamedSet = "CubePlayerColumnSet"
                        If RelativeMeasureAxis = "Axis(1)" Then
                            CategoryOnAxisNamedSet = "CubePlayerRowDifferenceSet"
                        End If
                        CategoryOnAxisNamedSet = "[" & CategoryOnAxisNamedSet & "]"

                        relativeNamedSet = relativeNamedSet & "SET|"
                        relativeNamedSet = relativeNamedSet & CategoryOnAxisNamedSet & "|"
                        relativeNamedSet = relativeNamedSet & "AS|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = relativeNamedSet & "Axis(0)|"
                        relativeNamedSet = relativeNamedSet & "'|"
                        relativeNamedSet = Replace(relativeNamedSet, "|", vbCrLf)

                        RowSetName = "[" & RowSetName & "]"

                        rowNamedSet = rowNamedSet & "SET|"
                        rowNamedSet = rowNamedSet & RowSetName & "|"
                        rowNamedSet = rowNamedSet & "AS|"
                        rowNamedSet = rowNamedSet & "'|"
                        rowNamedSet = rowNamedSet & "Axis(1)|"
                        rowNamedSet = rowNamedSet & "'|"

                        rowNamedSet = Replace(rowNamedSet, "|", vbCrLf)

                        ' Same share formula as case 304; only the total set differs.
                        relativeTemplateMDX = ""
                        relativeTemplateMDX = relativeTemplateMDX & "'|"

                        relativeTemplateMDX = relativeTemplateMDX & "IIF(SUM(TOTAL_SET_|,MEASURE_|)<>0,IIF(TUPLE_| = 0,NULL,TUPLE_| / SUM(TOTAL_SET_|,MEASURE_|)),NULL)"

                        relativeTemplateMDX = relativeTemplateMDX & "'|"

                        Dim totalNamedSet As String = ""
                        Dim relativeStringMeasure As String
                        ' Bracketed name of the third named set; both TOTAL_SET_| uses in the
                        ' formula refer to it.
                        Dim TotalSetMeas As String = "[TotalSetOneMeasureOnAxes]"
                        Dim MemberString As String
                        relativeStringMeasure = ""
                        MemberString = ""

                        Select Case RelativeMeasureAxis
                            Case "Axis(0)"


                                Try
                                    MemberString = relativeStringTuplAndOther(0)

                                    ' Axis(0) with both parts empty: the total set is all of
                                    ' Axis(0) and the tuple is operand 1.
                                    If MemberString = "" AndAlso relativeStringTuplAndOther(1) = "" Then
                                        relativeStringMeasure = SimpleCalculationMeasure1

                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Axis(0)|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)

                                    ElseIf MemberString = "" AndAlso Not relativeStringTuplAndOther(1) = "" Then
                                        relativeStringMeasure = SimpleCalculationMeasure1

                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Axis(1)|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                    ElseIf Not MemberString = "" AndAlso relativeStringTuplAndOther(1) = "" Then
                                        ' Axis(0) with only the column part: the total runs over
                                        ' the column members extracted from Axis(0), and the tuple
                                        ' pairs the column part with operand 1.
                                        relativeStringMeasure = relativeStringTuplAndOther(0) & ", " & SimpleCalculationMeasure1
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Extract(Axis(0), (" & relativeStringTuplAndOther(0) & "))|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                    Else
                                        ' Both parts: the total runs over Axis(1) crossed with the
                                        ' extracted column members, so the divisor covers every
                                        ' row for that hierarchy's members.
                                        relativeStringMeasure = relativeStringTuplAndOther(0) & ", " & SimpleCalculationMeasure1
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "CrossJoin(Axis(1), Extract(Axis(0), (" & relativeStringTuplAndOther(0) & ")))|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                    End If
                                    ' For Axis(0) the "|" markers become line breaks once, after
                                    ' whichever branch ran.
                                    totalNamedSet = Replace(totalNamedSet, "|", vbCrLf)

                                Catch ex As Exception
                                End Try
                                ' Substitution runs after the Try, so it still happens when a
                                ' branch threw; relativeStringMeasure may then be empty, giving
                                ' "()".
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", TotalSetMeas)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")

                            Case "Axis(1)"


                                Try
                                    MemberString = relativeStringTuplAndOther(1)

                                    ' Axis(1) with only the column part, or with neither part: the
                                    ' total set is Axis(0) and the tuple is operand 1.
                                    If MemberString = "" AndAlso Not relativeStringTuplAndOther(0) = "" Then
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Axis(0) |"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                        relativeStringMeasure = SimpleCalculationMeasure1
                                    ElseIf MemberString = "" AndAlso relativeStringTuplAndOther(0) = "" Then
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Axis(0) |"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                        relativeStringMeasure = SimpleCalculationMeasure1
                                    ElseIf Not MemberString = "" AndAlso relativeStringTuplAndOther(0) = "" Then
                                        ' Axis(1) with only the row part: the total runs over the
                                        ' row members extracted from Axis(1), and the tuple pairs
                                        ' part 1 with operand 1. This branch and the next convert
                                        ' "|" to line breaks within the branch.
                                        relativeStringMeasure = relativeStringTuplAndOther(1) & ", " & SimpleCalculationMeasure1
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "Extract(Axis(1), (" & relativeStringTuplAndOther(1) & "))|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                        totalNamedSet = Replace(totalNamedSet, "|", vbCrLf)
                                    Else
                                        ' Both parts: Axis(0) crossed with the extracted row
                                        ' members.
                                        relativeStringMeasure = relativeStringTuplAndOther(1) & ", " & SimpleCalculationMeasure1
                                        totalNamedSet = totalNamedSet & "SET|"
                                        totalNamedSet = totalNamedSet & TotalSetMeas & "|"
                                        totalNamedSet = totalNamedSet & "AS|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = totalNamedSet & "CrossJoin(Axis(0), Extract(Axis(1), (" & relativeStringTuplAndOther(1) & ")))|"
                                        totalNamedSet = totalNamedSet & "'|"
                                        totalNamedSet = Replace(totalNamedSet, ".currentmember", "", , -1, CompareMethod.Text)
                                        totalNamedSet = Replace(totalNamedSet, "|", vbCrLf)

                                    End If

                                Catch ex As Exception
                                End Try
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TOTAL_SET_|", TotalSetMeas)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "MEASURE_|", SimpleCalculationMeasure1)
                                relativeTemplateMDX = Replace(relativeTemplateMDX, "TUPLE_|", "(" & relativeStringMeasure & ")")

                        End Select


                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        relativeTemplateMDX = Replace(relativeTemplateMDX, "|", vbCrLf)

                        newMeasure.MemberExpression = relativeTemplateMDX

                        newMeasure.MeasureTemplateType = MyTemplateName
                        newMeasure.IsItTuple = True
                        ' As in cases 303 and 304, an Axis(0) measure without a row part leaves
                        ' the row set out.
                        If RelativeMeasureAxis = "Axis(0)" AndAlso relativeStringTuplAndOther.Length = 2 AndAlso String.IsNullOrEmpty(relativeStringTuplAndOther(1)) Then
                            rowNamedSet = ""
                        End If

                        ' All three set definitions, in the order first set, row set, total set,
                        ' become operand 2's WITH text and the tuple WITH text.
                        newMeasure.SimpleCalculationMeasure2withexpression = relativeNamedSet & rowNamedSet & totalNamedSet
                        newMeasure.SimpleCalculationMeasure2withexpressionAll = SimpleCalculationMeasure1withexpressionAll
                        newMeasure.TupleWithMemberExpressionMDX = relativeNamedSet & rowNamedSet & totalNamedSet

                        If Not newMeasure.SimpleCalculationMeasure2withexpressionAll = "" Then
                            newMeasure.TupleWithMemberExpressionMDX = newMeasure.TupleWithMemberExpressionMDX & vbCrLf & newMeasure.SimpleCalculationMeasure2withexpressionAll

                        End If
                        FormatAndSolveOrder(newMeasure)

                    ' Formula template: the source's TemplateWithMeasureBase becomes the
                    ' expression body, with the tokens M1 and M2 replaced by the two operand
                    ' measures.
                    Case "299"

                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0

                        newMeasure.MemberExpression = "'" & vbCrLf & Me.TemplateWithMeasureBase & vbCrLf & "'"
                        newMeasure.TemplateWithMeasureBase = Me.TemplateWithMeasureBase

                        Dim templateExpression As String
                        templateExpression = newMeasure.MemberExpression
                        ' Two-step swap: the tokens first become private markers, then the markers
                        ' become operand names, so an operand name containing "M2" is not
                        ' rewritten. Text comparison means m1 and m2 match too, and a token inside
                        ' a longer word is replaced as well. Example: M1/M2 with
                        ' [Measures].[Sales] and [Measures].[Cost] gives
                        ' [Measures].[Sales]/[Measures].[Cost] between quote lines.
                        templateExpression = Replace(templateExpression, "M1", "|_|§|_|", , -1, CompareMethod.Text)
                        templateExpression = Replace(templateExpression, "M2", "|_|§@|_|", , -1, CompareMethod.Text)

                        ' The markers are replaced with binary comparison, so only the exact
                        ' marker text matches.
                        templateExpression = Replace(templateExpression, "|_|§|_|", SimpleCalculationMeasure1, , -1, CompareMethod.Binary)
                        templateExpression = Replace(templateExpression, "|_|§@|_|", SimpleCalculationMeasure2, , -1, CompareMethod.Binary)
                        newMeasure.MemberExpression = templateExpression

                        ' Operand All texts are appended after the expression is set;
                        ' TemplateWithMeasureBase is assigned again afterwards with the same
                        ' value.
                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.TemplateWithMeasureBase = Me.TemplateWithMeasureBase


                        newMeasure.MeasureTemplateType = "299"
                        FormatAndSolveOrder(newMeasure)

                    ' Custom formula: the source's TemplateWithMeasureBase becomes the body
                    ' unchanged, and the derived measure becomes its own template base.
                    Case "999"

                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0

                        newMeasure.MemberExpression = "'" & vbCrLf & Me.TemplateWithMeasureBase & vbCrLf & "'"
                        newMeasure.TemplateWithMeasureBase = Me.TemplateWithMeasureBase

                        Dim templateExpression As String

                        templateExpression = newMeasure.MemberExpression

                        newMeasure.MemberExpression = templateExpression

                        ' Inherited tuple text is cleared, so only the operand All texts that
                        ' PopulateSimpleMeasures appends remain.
                        newMeasure.TupleWithMemberExpressionMDX = ""
                        PopulateSimpleMeasures(newMeasure)

                        newMeasure.TemplateMeasureBase = newMeasure.UniqueName
                        newMeasure.TemplateWithMeasureBase = Me.TemplateWithMeasureBase

                        newMeasure.MeasureTemplateType = "999"
                        FormatAndSolveOrder(newMeasure)

                    ' Arithmetic templates 200 to 205 wrap an expression over operand 1 (A) and
                    ' operand 2 (B) between quote lines: 200 A + B, 201 A - B, 202 (B - A)/B, 203
                    ' A/B, 204 (B - A)/A, 205 A * B. The divisions return null when the divisor is
                    ' zero.
                    Case "200"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0
                        newMeasure.MemberExpression = "'" & vbCrLf & Me.SimpleCalculationMeasure1 & " + " & Me.SimpleCalculationMeasure2 & vbCrLf & "'"
                        newMeasure.MeasureTemplateType = "200"
                        PopulateSimpleMeasures(newMeasure)
                        FormatAndSolveOrder(newMeasure)

                    Case "201"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0
                        ' Example: A = 100 and B = 80 give 20.
                        newMeasure.MemberExpression = "'" & vbCrLf & Me.SimpleCalculationMeasure1 & " - " & Me.SimpleCalculationMeasure2 & vbCrLf & "'"

                        newMeasure.MeasureTemplateType = "201"
                        PopulateSimpleMeasures(newMeasure)
                        FormatAndSolveOrder(newMeasure)

                    Case "202"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0
                        ' Example: A = 80 and B = 100 give (100 - 80)/100 = 0.2; B = 0 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif(" & Me.SimpleCalculationMeasure2 & " <> 0, (" & Me.SimpleCalculationMeasure2 & " - " & Me.SimpleCalculationMeasure1 & ") / " & Me.SimpleCalculationMeasure2 & ", null)" & vbCrLf + "'"
                        newMeasure.MeasureTemplateType = "202"
                        PopulateSimpleMeasures(newMeasure)


                        FormatAndSolveOrder(newMeasure)

                    Case "203"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0
                        ' Example: A = 30 and B = 120 give 0.25.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif(" & Me.SimpleCalculationMeasure2 + " <> 0, " & Me.SimpleCalculationMeasure1 & " / " & Me.SimpleCalculationMeasure2 & ", null)" & vbCrLf + "'"
                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "203"
                        FormatAndSolveOrder(newMeasure)

                    Case "204"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0
                        ' Example: A = 80 and B = 100 give (100 - 80)/80 = 0.25; A = 0 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif(" & Me.SimpleCalculationMeasure1 & " <> 0, (" & Me.SimpleCalculationMeasure2 & " - " & Me.SimpleCalculationMeasure1 & ") / " & Me.SimpleCalculationMeasure1 & ", null)" & vbCrLf + "'"
                        newMeasure.MeasureTemplateType = "204"
                        PopulateSimpleMeasures(newMeasure)
                        FormatAndSolveOrder(newMeasure)

                    Case "205"
                        TemplteName = Name

                        newMeasure.OlapType = OlapType.Measure
                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"
                        newMeasure.MemberChildrenCardinality = 0

                        ' Example: A = 4 and B = 2.5 give 10.
                        newMeasure.MemberExpression = "'" & vbCrLf & Me.SimpleCalculationMeasure1 & " * " & Me.SimpleCalculationMeasure2 & vbCrLf & "'"

                        newMeasure.MeasureTemplateType = "205"
                        PopulateSimpleMeasures(newMeasure)

                        FormatAndSolveOrder(newMeasure)

                    Case "212"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Template 212 keeps operand 1 only outside the band, below the low value
                        ' or above the high value. Example: low 10 and high 50 keep 5 and 60 but
                        ' give null for 30. The invariant culture writes 12.5 with a dot even
                        ' under a comma culture.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " < " & Me.SimpleCalculationValue1Low.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", " & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " > " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf & ") " & vbCrLf & ") " & vbCrLf + "'"
                        newMeasure.MeasureTemplateType = "212"
                        PopulateSimpleMeasures(newMeasure)

                        FormatAndSolveOrder(newMeasure)

                    Case "211"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Template 211 keeps operand 1 strictly inside the band. Example: low 10
                        ' and high 50 keep 30, while 10, 50 and 60 give null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " > " & Me.SimpleCalculationValue1Low.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " < " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf & ") , null" & vbCrLf & ") " & vbCrLf + "'"

                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "211"

                        FormatAndSolveOrder(newMeasure)

                    Case "210"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Templates 206 to 210 compare operand 1 with the high value only and keep
                        ' it when the test holds. Example for 210 with high 100: 100 is kept, 99
                        ' gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " = " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf + ") " + vbCrLf + "'"
                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "210"
                        FormatAndSolveOrder(newMeasure)

                    Case "209"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Example for 209 with high 100: 100 and 50 are kept, 101 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " <= " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf + ") " + vbCrLf + "'"

                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "209"
                        FormatAndSolveOrder(newMeasure)

                    Case "208"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Example for 208 with high 100: 99 is kept, 100 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " < " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf + ") " + vbCrLf + "'"

                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "208"
                        FormatAndSolveOrder(newMeasure)

                    Case "207"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Example for 207 with high 100: 100 and 150 are kept, 99 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " >= " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 + ", null" & vbCrLf + ") " + vbCrLf + "'"
                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "207"

                        FormatAndSolveOrder(newMeasure)

                    Case "206"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.UniqueName = measuresHUn & ".[" & TemplteName & "]"

                        newMeasure.MemberChildrenCardinality = 0
                        ' Example for 206 with high 100: 101 is kept, 100 gives null.
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif" & vbCrLf & "(" & vbCrLf & Me.SimpleCalculationMeasure1 & " > " & Me.SimpleCalculationValue2High.ToString(Globalization.CultureInfo.InvariantCulture) & ", " & Me.SimpleCalculationMeasure1 & ", null" & vbCrLf + ") " + vbCrLf + "'"
                        PopulateSimpleMeasures(newMeasure)
                        newMeasure.MeasureTemplateType = "206"
                        FormatAndSolveOrder(newMeasure)

                    Case "200"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (ParT)"

                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        newMeasure.MemberExpression = "iif((" & vbCrLf & Me.ParallelTimeHierarchy & ".CurrentMember, " & Me.UniqueName & ") <> 0, ((" & Me.ParallelTimeHierarchy & ".CurrentMember, " & Me.UniqueName & ") - (ParallelPeriod(" & Me.ParallelLevelUniqueName & ", " & Me.ParallelLAG.ToString & ", " & Me.ParallelTimeHierarchy & ".CurrentMember), " & Me.UniqueName & "))" & vbCrLf & "/" & vbCrLf & "(ParallelPeriod(" & Me.ParallelLevelUniqueName & ", " & Me.ParallelLAG.ToString & ", " & Me.ParallelTimeHierarchy & ".CurrentMember) , " & Me.UniqueName & "), null" + ")"
                        newMeasure.MeasureTemplateType = "100"

                        newMeasure.ParallelLAG = Me.ParallelLAG
                        newMeasure.ParallelLevelUniqueName = Me.ParallelLevelUniqueName
                        newMeasure.ParallelTimeHierarchy = Me.ParallelTimeHierarchy
                        newMeasure.FormatString = "#,##0.00%"

                        newMeasure.SolveOrder = Me.SolveOrder


                    ' Parallel-period growth: current value minus the value lag periods back,
                    ' divided by that earlier value, null when the earlier value is zero. Example:
                    ' 110 now against 100 a year back gives 0.1, shown as 10.00% by the fixed
                    ' percent format.
                    Case "Parallel_Time"
                        Dim TimeHierarchy2 As String
                        ' The derived measure gets a name with a suffix, so it can sit beside its
                        ' source under the same hierarchy.
                        TimeHierarchy2 = Name & " (ParT)"

                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        newMeasure.MemberExpression = "'" & vbCrLf & "iif((ParallelPeriod(" & Me.ParallelLevelUniqueName & ", " & Me.ParallelLAG.ToString & ", " & Me.ParallelTimeHierarchy & ".CurrentMember), " & Me.UniqueName & ") <> 0, ((" & Me.ParallelTimeHierarchy & ".CurrentMember, " & Me.UniqueName & ") - (ParallelPeriod(" & Me.ParallelLevelUniqueName & ", " & Me.ParallelLAG.ToString & ", " & Me.ParallelTimeHierarchy & ".CurrentMember), " & Me.UniqueName & "))" & vbCrLf & "/" & vbCrLf & "(ParallelPeriod(" & Me.ParallelLevelUniqueName & ", " & Me.ParallelLAG.ToString & ", " & Me.ParallelTimeHierarchy & ".CurrentMember) , " & Me.UniqueName & "), null" + ")" + vbCrLf + "'"
                        ' The code is stored back as "100", the numeric code that
                        ' TemplateTypeCheck maps to this key.
                        newMeasure.MeasureTemplateType = "100"

                        newMeasure.ParallelLAG = Me.ParallelLAG
                        newMeasure.ParallelLevelUniqueName = Me.ParallelLevelUniqueName
                        newMeasure.ParallelTimeHierarchy = Me.ParallelTimeHierarchy
                        ' This case sets its own percent format and copies the solve order
                        ' directly instead of calling FormatAndSolveOrder, so the source's format
                        ' is not used.
                        newMeasure.FormatString = "#,##0.00%"

                        newMeasure.SolveOrder = Me.SolveOrder

                    ' Period-to-date templates sum or average the source over PeriodsToDate, Ytd,
                    ' Qtd, Mtd or Wtd, each called without arguments. Each gets a suffix such as
                    ' (Sum-ALL) and stores its numeric code back, here "10".
                    Case "Accumulated overall values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Sum-ALL)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' The expression is not wrapped in quotes, unlike the arithmetic
                        ' templates; on the 2000 server type WithMemberExpression adds them,
                        ' elsewhere the text is used as is.
                        newMeasure.MemberExpression = "Sum(PeriodsToDate()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "10"
                        FormatAndSolveOrder(newMeasure)

                    Case "Aggregated overall values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Avg-ALL)"

                        newMeasure.OlapType = OlapType.Measure
                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Average over all periods to date; the code stored back is "50".
                        newMeasure.MemberExpression = "Avg(PeriodsToDate()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "50"
                        FormatAndSolveOrder(newMeasure)

                    Case "Accumulated annual values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Sum-YTD)"

                        newMeasure.OlapType = OlapType.Measure
                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Year-to-date sum with suffix (Sum-YTD); code "1".
                        newMeasure.MemberExpression = "Sum(Ytd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "1"
                        FormatAndSolveOrder(newMeasure)

                    Case "Accumulated quarterly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Sum-QTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Quarter-to-date sum with suffix (Sum-QTD); code "2".
                        newMeasure.MemberExpression = "Sum(Qtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "2"
                        FormatAndSolveOrder(newMeasure)

                    Case "Accumulated monthly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Sum-MTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Month-to-date sum with suffix (Sum-MTD); code "3".
                        newMeasure.MemberExpression = "Sum(Mtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "3"

                        FormatAndSolveOrder(newMeasure)

                    Case "Accumulated weekly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Sum-WTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Week-to-date sum with suffix (Sum-WTD); code "4".
                        newMeasure.MemberExpression = "Sum(Wtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "4"
                        FormatAndSolveOrder(newMeasure)

                    Case "Average annual values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Avg-YTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Year-to-date average with suffix (Avg-YTD); code "5".
                        newMeasure.MemberExpression = "Avg(Ytd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "5"
                        FormatAndSolveOrder(newMeasure)

                    Case "Average quarterly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Avg-QTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Quarter-to-date average with suffix (Avg-QTD); code "6".
                        newMeasure.MemberExpression = "Avg(Qtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "6"
                        FormatAndSolveOrder(newMeasure)


                    Case "Average monthly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Avg-MTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Month-to-date average with suffix (Avg-MTD); code "7".
                        newMeasure.MemberExpression = "Avg(Mtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "7"
                        FormatAndSolveOrder(newMeasure)
                    Case "Average weekly values"
                        Dim TimeHierarchy2 As String
                        TimeHierarchy2 = Name & " (Avg-WTD)"
                        newMeasure.OlapType = OlapType.Measure

                        newMeasure.Name = TimeHierarchy2
                        newMeasure.Caption = TimeHierarchy2
                        newMeasure.UniqueName = measuresHUn & ".[" & TimeHierarchy2 & "]"
                        newMeasure.MemberCaption = TimeHierarchy2
                        newMeasure.MemberChildrenCardinality = 0
                        ' Week-to-date average with suffix (Avg-WTD); code "8".
                        newMeasure.MemberExpression = "Avg(Wtd()," & Me.UniqueName & ")"
                        newMeasure.MeasureTemplateType = "8"
                        FormatAndSolveOrder(newMeasure)
                End Select

                ' Settings copied after the Select for every case: the default flag, the source's
                ' simple-calculation flag, both operand names and the parallel settings. Relative
                ' and time templates therefore also carry the operands.
                newMeasure.MemberDefault = False
                newMeasure.IsSimpleCalculation = Me.IsSimpleCalculation
                newMeasure.SimpleCalculationMeasure1 = Me.SimpleCalculationMeasure1
                newMeasure.SimpleCalculationMeasure2 = Me.SimpleCalculationMeasure2
                newMeasure.ParallelLevelUniqueName = Me.ParallelLevelUniqueName
                newMeasure.ParallelLAG = Me.ParallelLAG
                newMeasure.ParallelTimeHierarchy = Me.ParallelTimeHierarchy

                ' Each value copy sits in its own Try, so a failure in one does not stop the other
                ' or the return.
                Try
                    newMeasure.SimpleCalculationValue1Low = Me.SimpleCalculationValue1Low

                Catch ex As Exception
                End Try

                Try
                    newMeasure.SimpleCalculationValue2High = Me.SimpleCalculationValue2High

                Catch ex As Exception
                End Try

                ' A code that matched no case still returns the measure, with only the common
                ' settings and no unique name or expression of its own.
                Return newMeasure


            End If

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Scans the cube's dimensions in order, caches the unique name of the first measure dimension
    ''' through the measuresHUn setter and returns it; returns empty text when there is none.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As Cube) As String

        For Each d As Dimension In c.Dimensions
            If d.DimensionType = DimensionTypeEnum.Measure Then
                measuresHUn = d.UniqueName
                Return d.UniqueName
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Unique name of the measures hierarchy, used to build every derived unique name. A found name
    ''' is cached; otherwise "[Measures]" is returned without caching, so the cube is searched again
    ''' on each read.
    ''' </summary>
    Private Property measuresHUn() As String
        Get
            If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                FindMeasureHierarchyUniqueName(Cube)
            End If

            If String.IsNullOrEmpty(mvarMeasuresHUn) Then
                Return "[Measures]"
            End If
            Return mvarMeasuresHUn
        End Get
        Set(ByVal Value As String)
            mvarMeasuresHUn = Value
        End Set

    End Property


    Private mvarMeasuresHUn As String

    ''' <summary>
    ''' The last test accepts any non-empty value, so the result is True exactly when
    ''' MeasureTemplateType is neither empty nor Nothing; every listed code is non-empty.
    ''' </summary>
    Public ReadOnly Property IsItTemplate() As Boolean
        Get
            Select Case True
                Case MeasureTemplateType = "8", MeasureTemplateType = "7", MeasureTemplateType = "6", MeasureTemplateType = "5", MeasureTemplateType = "4", MeasureTemplateType = "3", MeasureTemplateType = "2", MeasureTemplateType = "1", MeasureTemplateType = "10", MeasureTemplateType = "50", MeasureTemplateType = "999", Not MeasureTemplateType = ""
                    Return True
                Case Else
                    Return False
            End Select
        End Get

    End Property


    ''' <summary>
    ''' Collects the WITH clauses this measure depends on. It gathers unique names starting from
    ''' this measure, follows references through ExtractAdditionMeasures, resolves each name to a
    ''' measure with a clause through ExtractWithMeasures, and joins the clauses with "|", leaving
    ''' out this measure's own. Example: Margin uses Profit, which uses Cost, giving Profit's
    ''' clause, "|", Cost's clause, "|". Any exception yields empty text.
    ''' </summary>
    Public Function ExtractRelatedWithExpression() As String
        Dim myWith As String = ""
        Try

            ' A new collection on every call; it first holds only this measure.
            mvarInternalMeasures = New Measure.InternalMeasures
            mvarInternalMeasures.Add(Me)

            Dim mystrings As New GarroTix.Strings.CPStrings

            If mvarInternalMeasures.Count > 0 Then

                ' The names collection starts with this measure's unique name, so the walk below
                ' begins from it.
                For Each cm As Measure In mvarInternalMeasures
                    mystrings.Add(cm.UniqueName)
                Next

                For Each cm As Measure In mvarInternalMeasures
                    ExtractAdditionMeasures(mystrings, cm)
                Next

                If mystrings.Count > 0 Then

                    ' Cleared so the list ends up holding only measures found in the level's user
                    ' groups with a non-empty clause, in the order their names were collected.
                    mvarInternalMeasures.Clear()

                    For i As Integer = 0 To mystrings.Count - 1
                        ExtractWithMeasures(mystrings(i))

                    Next

                End If
            End If
            mystrings.Clear()

            If mvarInternalMeasures.Count > 0 Then
                For Each cm As Measure In mvarInternalMeasures

                    ' This measure is excluded by a unique-name match that ignores letter case, so
                    ' only dependencies contribute; each clause is followed by "|".
                    If Not cm.WithMemberExpression = "" AndAlso Not cm.UniqueName.ToUpper.Equals(UniqueName.ToUpper) Then
                        myWith = myWith & cm.WithMemberExpression & "|"
                    End If
                Next

            End If
        Catch ex As Exception
            myWith = ""
        End Try


        ' The field is overwritten on every call, with empty text when nothing was found or an
        ' error occurred.
        MDXwithALL = myWith
        Return myWith
    End Function

    ''' <summary>
    ''' Property view of the public MDXwithALL field; Clone copies it between measures.
    ''' </summary>
    Public Property MDXAtAll() As String
        Get
            Return MDXwithALL
        End Get
        Set(ByVal value As String)

            MDXwithALL = value
        End Set
    End Property

    ''' <summary>
    ''' Depth-first walk over the user measure groups of MyMeasure's level. A measure counts as
    ''' referenced when its unique name occurs, ignoring case, anywhere in MyMeasure's WITH clause;
    ''' its name is added and it is walked in turn. Errors end the walk silently.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As Measure)

        Try

            If IsNothing(MyStrings) Then
                MyStrings = New GarroTix.Strings.CPStrings

            End If

            ' No level, no user groups or an empty group list means there is nothing to follow.
            If MyMeasure.Level Is Nothing Then Exit Sub
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then Exit Sub
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Exit Sub

            Dim myGroup As CPMeasureGroup

            Dim myMeasureA As Measure

            For Each myGroup In MyMeasure.Level.UserMeasureGroups
                If myGroup.Measures.Count > 0 Then
                    For Each myMeasureA In myGroup.Measures
                        ' Matching is a plain substring test, so any occurrence of the unique name
                        ' inside the clause counts, and a measure never counts as referencing
                        ' itself.
                        If Not myMeasureA.UniqueName.Equals(MyMeasure.UniqueName) AndAlso MyMeasure.WithMemberExpression.ToUpper.Contains(myMeasureA.UniqueName.ToUpper) Then
                            Dim myStrindiInt As Integer = MyStrings.Count
                            MyStrings.Add(myMeasureA.UniqueName)
                            ' Only a direct pair is detected, A referencing B while B references
                            ' A; the warning is shown and the walk continues.
                            If myMeasureA.WithMemberExpression.ToUpper.Contains(MyMeasure.UniqueName.ToUpper) Then
                                System.Windows.Forms.MessageBox.Show("There is a circular reference between measures:" & vbCrLf & vbCrLf & _
                                                                     "          " & MyMeasure.Caption & " --> " & myMeasureA.Caption & vbCrLf & vbCrLf & _
                                                                     "Execution will result with 'Infinite recursion' error." & vbCrLf, "CubePlayer", _
                                                                     MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If

                            ' Recursion happens only when the Add call increased Count.
                            If myStrindiInt < MyStrings.Count Then
                                Dim myNewMeas As Measure = Nothing
                                myNewMeas = myMeasureA
                                ExtractAdditionMeasures(MyStrings, myNewMeas)
                            End If

                        End If
                    Next

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Single-level variant: adds the unique name of every measure in the level's user groups that
    ''' MyMeasure's WITH clause mentions, without recursion, and also adds those measures to a local
    ''' collection.
    ''' </summary>
    Private Sub ExtractAdditionMeasuresAndOthers(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As Measure)

        Try

            If IsNothing(MyStrings) Then
                MyStrings = New GarroTix.Strings.CPStrings

            End If

            If MyMeasure.Level Is Nothing Then Exit Sub
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then Exit Sub
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Exit Sub

            Dim myGroup As CPMeasureGroup

            Dim myMeasureA As Measure
            Dim myGroupA As New CPMeasureGroup(MyMeasure.Level, MeasureGroupEnum.DefaultGroup)
            Dim myGroupM As New Measures(Me.MeasureGroup)
            For Each myGroup In MyMeasure.Level.UserMeasureGroups
                If myGroup.Measures.Count > 0 Then
                    For Each myMeasureA In myGroup.Measures
                        If Not myMeasureA.UniqueName.Equals(MyMeasure.UniqueName) AndAlso MyMeasure.WithMemberExpression.ToUpper.Contains(myMeasureA.UniqueName.ToUpper) Then
                            MyStrings.Add(myMeasureA.UniqueName)
                            myGroupM.Add(myMeasureA)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Looks up MyUniqueName in the user groups of this measure's level with an exact,
    ''' case-sensitive comparison. Every match with a non-empty WITH clause is added to the internal
    ''' list, whose Add skips unique names already present.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyUniqueName As String)

        Try

            ' The search always uses this measure's level, even for names found through other
            ' measures.
            If Level Is Nothing Then Exit Sub
            Dim myLevel As Level = Level

            If myLevel.UserMeasureGroups Is Nothing Then Exit Sub
            If myLevel.UserMeasureGroups.Count <= 0 Then Exit Sub

            Dim myGroup As CPMeasureGroup

            Dim myMeasureA As Measure

            For Each myGroup In myLevel.UserMeasureGroups
                If myGroup.Measures.Count > 0 Then
                    For Each myMeasureA In myGroup.Measures
                        If myMeasureA.UniqueName.Equals(MyUniqueName) AndAlso Not myMeasureA.WithMemberExpression = "" Then

                            mvarInternalMeasures.Add(myMeasureA)

                        End If
                    Next

                End If
            Next
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Work list for ExtractRelatedWithExpression, replaced on each call.
    ''' </summary>
    Private mvarInternalMeasures As InternalMeasures

    ''' <summary>
    ''' Copies Minput into a new measure; this instance's own state is not read. With no Mname the
    ''' result keeps Minput's scope, name and settings. With Mname it becomes a user-defined measure
    ''' under that name, with the given solve order and format, defined in terms of Minput.
    ''' </summary>
    Public Function Clone(ByVal Minput As Measure, ByVal Mname As String, ByVal SolveOrd As String, ByVal FormatS As String) As Measure
        Dim newMeasure As Measure
        If String.IsNullOrEmpty(Mname) Then


            newMeasure = New Measure(Minput.MeasureGroup, Minput.MeasureScope)
            newMeasure.UniqueNameDrillThrough = Minput.UniqueNameDrillThrough
            newMeasure.UniqueName = Minput.UniqueName
            newMeasure.TupleWithMemberExpressionMDX = Minput.TupleWithMemberExpressionMDX
            newMeasure.TupleMDX = Minput.TupleMDX
            newMeasure.TupleHierarchies = Minput.TupleHierarchies

            newMeasure.IsIncluded = Minput.IsIncluded
            newMeasure.IsVisible = Minput.IsVisible
            newMeasure.TemplateWithMeasureBase = Minput.TemplateWithMeasureBase
            newMeasure.MeasureTemplateType = Minput.MeasureTemplateType
            newMeasure.TemplateMeasureBase = Minput.TemplateMeasureBase
            newMeasure.SolveOrder = Minput.SolveOrder
            newMeasure.OlapType = Minput.OlapType
            newMeasure.Name = Minput.Name
            newMeasure.MemberKey = Minput.MemberKey
            newMeasure.MemberIsPlaceholder = Minput.MemberIsPlaceholder
            newMeasure.MemberIsData = Minput.MemberIsData
            newMeasure.IsSimpleCalculation = Minput.IsSimpleCalculation
            ' A calculated member with no stored expression gets its own unique name as
            ' expression; a plain member gets none.
            If Not Minput.MemberExpression = "" Then
                newMeasure.MemberExpression = Minput.MemberExpression
            ElseIf Minput.IsCalculatedMember Then
                newMeasure.MemberExpression = Minput.UniqueName
            Else
                newMeasure.MemberExpression = ""
            End If

            newMeasure.MemberDefault = Minput.MemberDefault
            newMeasure.MemberChildrenCardinality = Minput.MemberChildrenCardinality
            ' An empty caption falls back to the name, here and again for Caption below.
            If String.IsNullOrEmpty(Minput.Caption) Then
                newMeasure.MemberCaption = Minput.Name
            Else
                newMeasure.MemberCaption = Minput.Caption
            End If

            newMeasure.MeasureGroupName = Minput.MeasureGroupName
            newMeasure.MDXAtAll = Minput.MDXAtAll
            newMeasure.IsMemberProperty = Minput.IsMemberProperty
            newMeasure.IsItTuple = Minput.IsItTuple
            newMeasure.IsItMasterCatalogObject = Minput.IsItMasterCatalogObject
            newMeasure.IsItDesignerLocalObject = Minput.IsItDesignerLocalObject
            newMeasure.FormatString = Minput.FormatString
            newMeasure.DisplayType = Minput.DisplayType

            newMeasure.DisplayFolder = Minput.DisplayFolder
            If String.IsNullOrEmpty(Minput.Caption) Then
                newMeasure.Caption = Minput.Name
            Else
                newMeasure.Caption = Minput.Caption
            End If
            newMeasure.IsSimpleCalculation = Minput.IsSimpleCalculation
            newMeasure.SimpleCalculationMeasure1 = Minput.SimpleCalculationMeasure1
            newMeasure.SimpleCalculationMeasure2 = Minput.SimpleCalculationMeasure2

            newMeasure.SimpleCalculationMeasure2format = Minput.SimpleCalculationMeasure2format
            newMeasure.SimpleCalculationMeasure1format = Minput.SimpleCalculationMeasure1format
            newMeasure.SimpleCalculationMeasure1solveorder = Minput.SimpleCalculationMeasure1solveorder
            newMeasure.SimpleCalculationMeasure2solveorder = Minput.SimpleCalculationMeasure2solveorder
            newMeasure.SimpleCalculationMeasure1withexpression = Minput.SimpleCalculationMeasure1withexpression
            newMeasure.SimpleCalculationMeasure2withexpression = Minput.SimpleCalculationMeasure2withexpression
            newMeasure.SimpleCalculationMeasure1withexpressionAll = Minput.SimpleCalculationMeasure1withexpressionAll
            newMeasure.SimpleCalculationMeasure2withexpressionAll = Minput.SimpleCalculationMeasure2withexpressionAll

            newMeasure.SimpleCalculationValue1Low = Minput.SimpleCalculationValue1Low
            newMeasure.SimpleCalculationValue2High = Minput.SimpleCalculationValue2High

            newMeasure.ParallelLAG = Minput.ParallelLAG
            newMeasure.ParallelLevelUniqueName = Minput.ParallelLevelUniqueName
            newMeasure.ParallelTimeHierarchy = Minput.ParallelTimeHierarchy
            newMeasure.Description = Minput.Description
            Return newMeasure

        Else


            ' Always UserDefined, so WithMemberExpression emits a clause for the renamed copy.
            newMeasure = New Measure(Minput.MeasureGroup, MeasureScopeEnum.UserDefined)

            newMeasure.UniqueNameDrillThrough = Minput.UniqueNameDrillThrough

            ' Example: hierarchy [Measures] and Mname Sales 2 give [Measures].[Sales 2]. With no
            ' expression of its own, the new member is defined as Minput's unique name, such as
            ' [Measures].[Sales].
            newMeasure.UniqueName = Minput.HierarchyUniqueName & ".[" & Mname & "]"
            newMeasure.TupleWithMemberExpressionMDX = Minput.TupleWithMemberExpressionMDX
            newMeasure.TupleMDX = Minput.TupleMDX
            newMeasure.TupleHierarchies = Minput.TupleHierarchies

            newMeasure.SolveOrder = SolveOrd
            newMeasure.TemplateWithMeasureBase = Minput.TemplateWithMeasureBase
            newMeasure.IsIncluded = Minput.IsIncluded
            newMeasure.IsVisible = Minput.IsVisible
            newMeasure.OlapType = Minput.OlapType
            newMeasure.Name = Mname
            newMeasure.MemberKey = Minput.MemberKey
            newMeasure.MemberIsPlaceholder = Minput.MemberIsPlaceholder
            newMeasure.MemberIsData = Minput.MemberIsData
            If Not Minput.MemberExpression = "" Then
                newMeasure.MemberExpression = Minput.MemberExpression
            Else
                newMeasure.MemberExpression = Minput.UniqueName
            End If

            newMeasure.MemberDefault = Minput.MemberDefault
            newMeasure.MemberChildrenCardinality = Minput.MemberChildrenCardinality
            newMeasure.MemberCaption = Mname
            newMeasure.MeasureGroupName = Minput.MeasureGroupName
            newMeasure.MDXAtAll = Minput.MDXAtAll
            newMeasure.IsMemberProperty = Minput.IsMemberProperty
            newMeasure.IsItTuple = Minput.IsItTuple
            newMeasure.IsItMasterCatalogObject = Minput.IsItMasterCatalogObject
            newMeasure.IsItDesignerLocalObject = Minput.IsItDesignerLocalObject
            ' This branch takes its format and solve order from the arguments, and copies
            ' TemplateWithMeasureBase but not MeasureTemplateType or TemplateMeasureBase, so the
            ' copy reports no template code.
            newMeasure.FormatString = FormatS
            newMeasure.DisplayType = Minput.DisplayType

            newMeasure.DisplayFolder = Minput.DisplayFolder
            newMeasure.Caption = Mname
            newMeasure.IsSimpleCalculation = Minput.IsSimpleCalculation
            newMeasure.SimpleCalculationMeasure1 = Minput.SimpleCalculationMeasure1
            newMeasure.SimpleCalculationMeasure2 = Minput.SimpleCalculationMeasure2


            newMeasure.SimpleCalculationMeasure2format = Minput.SimpleCalculationMeasure2format
            newMeasure.SimpleCalculationMeasure1format = Minput.SimpleCalculationMeasure1format
            newMeasure.SimpleCalculationMeasure1solveorder = Minput.SimpleCalculationMeasure1solveorder
            newMeasure.SimpleCalculationMeasure2solveorder = Minput.SimpleCalculationMeasure2solveorder
            newMeasure.SimpleCalculationMeasure1withexpression = Minput.SimpleCalculationMeasure1withexpression
            newMeasure.SimpleCalculationMeasure2withexpression = Minput.SimpleCalculationMeasure2withexpression
            newMeasure.SimpleCalculationMeasure1withexpressionAll = Minput.SimpleCalculationMeasure1withexpressionAll
            newMeasure.SimpleCalculationMeasure2withexpressionAll = Minput.SimpleCalculationMeasure2withexpressionAll

            newMeasure.SimpleCalculationValue1Low = Minput.SimpleCalculationValue1Low
            newMeasure.SimpleCalculationValue2High = Minput.SimpleCalculationValue2High

            newMeasure.ParallelLAG = Minput.ParallelLAG
            newMeasure.ParallelLevelUniqueName = Minput.ParallelLevelUniqueName
            newMeasure.ParallelTimeHierarchy = Minput.ParallelTimeHierarchy
            newMeasure.Description = Minput.Description

            Return newMeasure

        End If



    End Function

    ''' <summary>
    ''' List of measures keyed by unique name with case-sensitive comparison; Add ignores a second
    ''' measure whose unique name is already present.
    ''' </summary>
    Private Class InternalMeasures

        Inherits CollectionBase
        ''' <summary>
        ''' Linear search by unique name; returns Nothing when the name is absent or the list is
        ''' empty.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal mykey As String) As Measure
            Get
                If Count <= 0 Then Return Nothing

                Dim myValue As Measure
                For i As Integer = 0 To Count - 1
                    myValue = Item(i)
                    If myValue.UniqueName.Equals(mykey) Then

                        Return myValue
                    End If
                Next

                Return Nothing
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal Index As Integer) As Measure
            Get
                Return CType(List.Item(Index), Measure)
            End Get
        End Property

        ''' <summary>
        ''' Returns the new index. For a duplicate name it returns IndexOf of the passed object
        ''' itself, which can be -1 when the stored entry is a different instance.
        ''' </summary>
        Public Function Add(ByVal MyCategory As Measure) As Integer
            If CheckingExistingItem(MyCategory.UniqueName) = False Then
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
            List.Insert(MyIndex, MyCategory)
        End Sub

        Public Sub Remove(ByVal Category As Measure)

            List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As Measure) As Boolean
            Return List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As Measure) As Integer
            Return List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Case-sensitive comparison of unique names, scanning the whole list.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim existingMeasure As Measure
            If Count <= 0 Then Return False
            For i As Integer = 0 To Count - 1
                existingMeasure = Me.Item(i)
                If existingMeasure.UniqueName.Equals(Key) Then Return True
            Next
            Return False
        End Function
    End Class

End Class
