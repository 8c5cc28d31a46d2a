' Holds parallel-period definitions and builds their ParallelPeriod MDX. A CPParallelPeriod keeps
' a level, a lag, an option and a start member, plus an end member when it is made from a range
' member. GetSingleMDX turns these into one ParallelPeriod call, a range of two calls, or a
' LastPeriods wrapper when the start member came from an aggregate under a LastPeriods member.
' CPParallelPeriods keeps at most one item per level and lag, and clones the list item by item.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Windows.Forms
Imports GarroTix.Utility

Imports Microsoft.AnalysisServices.BackEnd


Public Class CPParallelPeriod
	Inherits CPFunctionMember
	Private mvarLevel As Level = Nothing
	Private mvarLag As Integer = 1
	Private mvarCPOption As CPOption = CPOption.CPOption_Single
	Private mvarStartMember As Member = Nothing
	Private mvarEndMember As Member = Nothing
	''' <summary>
	''' This option set is separate from CPMember.CPOption: CPOption_Aggregate is 1 here but 12
	''' there. Most alias names fall on CPOption_Single (0).
	''' </summary>
	Public Enum CPOption
		CPOption_Single = 0
		CPOption_Aggregate = 1
		' Options the upper parts set that had no value here; each gets its own.
		MemberExpression = 2
		FromStringExpression = 3
		Member_Caption_1_Name = 4
		AllPeriods = 5
		Periodtodate = 6
		CurrentMemberColl = 7
		ChildrenAvgGrowth = 8
		' Names the upper parts use: the plain parallel period is the single one.
		Aggregate = CPOption_Aggregate
		cpAggregate = CPOption_Aggregate
		cpNone = CPOption_Single
		NoAction = CPOption_Single
		CP_None = CPOption_Single
		None = CPOption_Single
		ActionNone = CPOption_Single
		cpParallelPeriod = CPOption_Single
		AddParallelPeriod = CPOption_Single
		rsParalellPeriod = CPOption_Single
		cpParallelPeriod_LParen_ = CPOption_Single
		Parallel_Period_Expression = CPOption_Single
		MemberExpression1Only = MemberExpression
		PPWithMemberExpressionOnly = MemberExpression
		' Names the solutions code uses: the default is the single period; a shared chain
		' length is a kind of its own.
		[Default] = CPOption_Single
		SharedChainLength = 9
	End Enum
	''' <summary>
	''' Clone creates its copy through this constructor. The empty name makes the Name getter build
	''' one unless Clone sets it.
	''' </summary>
	Private Sub New()
		mvarName = "" 
	End Sub
	''' <summary>
	''' A lag of 1 or less, such as 0 or -2, is stored as 1, while 3 is kept. With no option given,
	''' the option becomes CPOption_Aggregate when the start member's CPMemberOrigin has the
	''' CPMember option CPOption_Aggregate. Passing CPOption_Single explicitly behaves the same as
	''' leaving it out.
	''' </summary>
	Public Sub New(ByRef MyMember As Member, Optional ByRef MyLevel As Level = Nothing, Optional ByVal MyLag As Integer = 1, Optional ByVal MyCPOption As CPOption = CPOption.CPOption_Single)
		mvarStartMember = MyMember
		mvarLag = 1
		mvarCPOption = CPOption.CPOption_Single
		mvarEndMember = Nothing
		If MyLevel IsNot Nothing Then
			mvarLevel = MyLevel
		Else
			mvarLevel = mvarStartMember.Level
		End If
		If MyLag > 1 Then
			mvarLag = MyLag
		End If
		If MyCPOption <> CPOption.CPOption_Single Then
			mvarCPOption = MyCPOption
		Else
			If mvarStartMember.CPMemberOrigin IsNot Nothing Then
				If mvarStartMember.CPMemberOrigin.CPMemberOption = CPMember.CPOption.CPOption_Aggregate Then
					mvarCPOption = CPOption.CPOption_Aggregate
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' The parallel period of a range member: from its start member to its end member.
	''' </summary>
	Public Sub New(ByRef MyRangeMember As RangeMember, Optional ByRef MyLevel As Level = Nothing, Optional ByVal MyLag As Integer = 1, Optional ByVal MyCPOption As CPOption = CPOption.CPOption_Single)
		Me.New(MyRangeMember.StartMember, MyLevel, MyLag, MyCPOption)
		mvarEndMember = MyRangeMember.EndMember
	End Sub
	''' <summary>
	''' Copies each field and the name into a new instance. If the name was still empty, the copy
	''' builds its own on first read.
	''' </summary>
	Public Function Clone() As CPParallelPeriod
		Clone = New CPParallelPeriod
		Clone.mvarLevel = mvarLevel
		Clone.mvarLag = mvarLag
		Clone.mvarCPOption = mvarCPOption
		Clone.mvarStartMember = mvarStartMember
		Clone.mvarEndMember = mvarEndMember
		Clone.Name = mvarName
	End Function
	''' <summary>
	''' Example: level [Time].[Year], lag 1, start [Time].[Y2].[Q1] and end [Time].[Y2].[Q3] give
	''' "ParallelPeriod ([Time].[Year] , 1 , [Time].[Y2].[Q1] ) : ", then a line break and the same
	''' call for [Q3], forming a range between the two periods.
	''' </summary>
	Public Function GetSingleMDX() As String
		Dim s As String = ""
		Dim myCPmember As CPMember = Nothing
		Dim MdxParts() As String

		If mvarStartMember.CPMemberOrigin IsNot Nothing Then
			myCPmember = mvarStartMember.CPMemberOrigin
			' The LastPeriods form applies only when the origin is an aggregate whose parent is a
			' LastPeriods member that itself has a parent. It uses that parent's Lag as the period
			' count and the grandparent as the member, ignoring the start and end members. Every
			' other case falls through to the plain form with s still empty.
			If (myCPmember.CPMemberOption = CPMember.CPOption.CPOption_Aggregate AndAlso myCPmember.ParentCPMember IsNot Nothing) Then

				If myCPmember.ParentCPMember.CPMemberOption = CPMember.CPOption.CPOption_LastPeriods Then
					If myCPmember.ParentCPMember.ParentCPMember IsNot Nothing Then
						s &= "LastPeriods" & vbCrLf & "(" & vbCrLf & myCPmember.ParentCPMember.Lag.ToString & "," & vbCrLf
						MdxParts = {s, "ParallelPeriod" & vbCrLf & "(" & vbCrLf, mvarLevel.UniqueName, " , ", mvarLag.ToString, " , ", myCPmember.ParentCPMember.ParentCPMember.UniqueName, vbCrLf & ")"}
						s = String.Concat(MdxParts)
						s &= vbCrLf & ")"
						Return s
					End If
				End If
			End If
		End If


		MdxParts = {s, "ParallelPeriod (", mvarLevel.UniqueName, " , ", mvarLag.ToString, " , ", mvarStartMember.UniqueName, " )"}
		s = String.Concat(MdxParts)

		If mvarEndMember IsNot Nothing Then
			s &= " : " & vbCrLf
			MdxParts = {s, "ParallelPeriod (", mvarLevel.UniqueName, " , ", mvarLag.ToString, " , ", mvarEndMember.UniqueName, " )"}
			s = String.Concat(MdxParts)

		End If
		Return s
	End Function
	Public Property Level() As Level
		Get
			Level = mvarLevel
		End Get
		Set(ByVal Value As Level)
			mvarLevel = Value
		End Set
	End Property
	Public Property Lag() As Integer
		Get
			Lag = mvarLag
		End Get
		Set(ByVal Value As Integer)

			mvarLag = Value

		End Set
	End Property
	Public Property CPParallelPeriodOption() As CPOption
		Get
			CPParallelPeriodOption = mvarCPOption
		End Get
		Set(ByVal Value As CPOption)
			mvarCPOption = Value
		End Set
	End Property
	''' <summary>
	''' The name is built once from the level caption, start caption, end caption if any, and lag,
	''' joined by "_", for example "Year_Q1_2". It is kept afterwards, so later changes to Level or
	''' Lag do not alter it until it is set to "" again. A Nothing name also counts as empty in this
	''' comparison.
	''' </summary>
	Public Overrides Property Name() As String
		Get
			If mvarName = "" Then
				mvarName &= Me.Level.Caption
				mvarName &= "_"
				mvarName &= mvarStartMember.MemberCaption

				If mvarEndMember IsNot Nothing Then
					mvarName &= "_"
					mvarName &= mvarEndMember.MemberCaption
				End If

				mvarName &= "_"
                            mvarName &= Me.Lag.ToString
			End If

			Return mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public Overrides ReadOnly Property Heirarchy() As Heirarchy
		Get
			Return mvarLevel.Heirarchy
		End Get
	End Property
End Class 
''' <summary>
''' Holds parallel periods keyed by level unique name and lag, together with a default aggregate
''' name and caption.
''' </summary>
Public Class CPParallelPeriods
	Inherits System.Collections.CollectionBase
	Dim mvarDefaultAggregateName As String = ""
	Dim mvarDefaultAggregateCaption As String = ""
	Public Sub New()
		mvarDefaultAggregateName = ""
	End Sub
	Public Property DefaultAggregateCaption() As String
		Get
			Return mvarDefaultAggregateCaption
		End Get
		Set(ByVal Value As String)
			mvarDefaultAggregateCaption = Value
		End Set
	End Property
	''' <summary>
	''' An item with the same level unique name, ignoring case, and the same lag is not added. The
	''' index of the item already held is then returned.
	''' </summary>
	Public Function Add(ByVal MyCategory As CPParallelPeriod) As Integer
		If CheckingExistingItem(MyCategory) = False Then
			Insert(List.Count, MyCategory)
			Add = List.Count - 1
		Else

			' Returns the index of the stored item with the same key, not of MyCategory itself.
			Add = IndexOf(Item(MyCategory.Level.UniqueName, MyCategory.Lag))
		End If
	End Function
	''' <summary>
	''' Bypasses the level-and-lag check, so repeats can enter through it.
	''' </summary>
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPParallelPeriod)
		Call List.Insert(MyIndex, MyCategory)
	End Sub
	Default ReadOnly Property Item(ByVal Index As Integer) As CPParallelPeriod
		Get
			Item = List(Index)
		End Get
	End Property
    Default ReadOnly Property Item(ByVal Mykey As String, ByVal myLag As Integer) As CPParallelPeriod
        Get
            Dim i As Integer
            Dim myCat As CPParallelPeriod

            If Me.Count <= 0 Then Return Nothing
            For i = 0 To Me.Count - 1
                myCat = Item(i)
                If myCat.Level.UniqueName.ToUpper.Equals(Mykey.ToUpper) AndAlso myCat.Lag = myLag Then
                    Return myCat
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As CPParallelPeriod)
        Call List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As CPParallelPeriod) As Boolean
        Contains = List.Contains(Category)
    End Function
    Public Function IndexOf(ByVal Category As CPParallelPeriod) As Integer
        IndexOf = List.IndexOf(Category)
    End Function
	Private Function CheckingExistingItem(ByVal MyCategory As CPParallelPeriod) As Boolean
		Dim i As Integer
        Dim myCat As CPParallelPeriod
		If Me.Count <= 0 Then Return False
		For i = 0 To Me.Count - 1
			myCat = Item(i)
            If myCat.Level.UniqueName.ToUpper.Equals(MyCategory.Level.UniqueName.ToUpper) AndAlso myCat.Lag = MyCategory.Lag Then
				Return True
			End If
		Next
		Return False
	End Function
	''' <summary>
	''' Returns the first item with this lag, whatever its level; no match gives Nothing.
	''' </summary>
	Friend Function GetLevelByDepth(ByVal MyLag As Integer) As CPParallelPeriod
        Dim i, mytmpLag As Integer
        Dim myCat As CPParallelPeriod
		If Me.Count <= 0 Then Return Nothing
		For i = 0 To Me.Count - 1
			myCat = Item(i)
            mytmpLag = myCat.Lag
            If mytmpLag.Equals(MyLag) Then
                Return myCat
            End If
        Next
		Return Nothing
	End Function
	Public Property DefaultAggregateName() As String
		Get
			Return mvarDefaultAggregateName
		End Get
		Set(ByVal Value As String)
			mvarDefaultAggregateName = Value
		End Set
	End Property
	''' <summary>
	''' Re-adds the items through Add, so clones of items that repeat a level and lag, such as ones
	''' put in by Insert, collapse to the first. The default aggregate name and caption are copied
	''' too.
	''' </summary>
	Public Function Clone() As CPParallelPeriods
		Dim i As Integer
		Clone = New CPParallelPeriods
		For i = 0 To Me.Count - 1
			Clone.Add(Me.Item(i).Clone)
		Next
		Clone.mvarDefaultAggregateName = mvarDefaultAggregateName
		Clone.mvarDefaultAggregateCaption = mvarDefaultAggregateCaption
	End Function
End Class 
