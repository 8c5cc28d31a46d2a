' Builds PeriodsToDate MDX text for a member on a level, and keeps such items in a list holding
' one item per level. The level defaults to the member's own level, and the level's unique name
' serves both as the MDX argument and as the collection key.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports Microsoft.AnalysisServices.AdomdClient

Imports System.Windows.Forms
Imports GarroTix.Utility

Imports Microsoft.AnalysisServices.BackEnd


Public Class CPPeriodsToDate
	Inherits CPFunctionMember
	Private mvarLevel As Level
	Private mvarStartMember As Member
	Private mvarEndMember As Member
	
    ''' <summary>
    ''' With no level given, the start member's Level is used, so MyMember must not be Nothing in
    ''' that case.
    ''' </summary>
    Public Sub New(ByRef MyMember As Member, Optional ByRef MyLevel As Level = Nothing)
		mvarStartMember = MyMember
		If MyLevel IsNot Nothing Then
			mvarLevel = MyLevel
		Else
			mvarLevel = mvarStartMember.Level
		End If
    End Sub
    ''' <summary>
    ''' Example: level [Time].[Year] and member [Time].[Y1].[Q3] give "PeriodsToDate ([Time].[Year]
    ''' , [Time].[Y1].[Q3] )". An end member adds a second such call after a comma on new lines.
    ''' </summary>
    Public Function GetSingleMDX() As String
        Dim s As String = ""
        s &= "PeriodsToDate (" & mvarLevel.UniqueName & " , " & mvarStartMember.UniqueName & " )"
        If mvarEndMember IsNot Nothing Then
            s &= vbCrLf & " , " & vbCrLf & "PeriodsToDate (" & mvarLevel.UniqueName & " , " & mvarEndMember.UniqueName & " )"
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
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property
End Class
''' <summary>
''' Keeps at most one item per level unique name, compared without regard to case through ToUpper.
''' </summary>
Public Class CPPeriodsToDates
	Inherits System.Collections.CollectionBase
	Public Function Add(ByVal MyCategory As CPPeriodsToDate) As Integer
		If CheckingExistingItem(MyCategory) = False Then
			Insert(List.Count, MyCategory)
			Add = List.Count - 1
		Else
			Add = IndexOf(MyCategory)
		End If
	End Function
	Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPPeriodsToDate)
		Call List.Insert(MyIndex, MyCategory)
	End Sub
	Default ReadOnly Property Item(ByVal Index As Integer) As CPPeriodsToDate
		Get
			Item = List(Index)
		End Get
	End Property
	''' <summary>
	''' The key is a level unique name, matched without regard to case; no match gives Nothing.
	''' </summary>
	Default ReadOnly Property Item(ByVal Mykey As String) As CPPeriodsToDate
        Get
            Dim i As Integer
            Dim myCat As CPPeriodsToDate

            If Me.Count <= 0 Then Return Nothing
            For i = 0 To Me.Count - 1
                myCat = Item(i)
                If myCat.Level.UniqueName.ToUpper.Equals(Mykey.ToUpper) Then
                    Return myCat
                End If
            Next
            Return Nothing
        End Get
	End Property
    Public Sub Remove(ByVal Category As CPPeriodsToDate)
        Call List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As CPPeriodsToDate) As Boolean
        Contains = List.Contains(Category)
    End Function
    Public Function IndexOf(ByVal Category As CPPeriodsToDate) As Integer
        IndexOf = List.IndexOf(Category)
    End Function
	Private Function CheckingExistingItem(ByVal MyCategory As CPPeriodsToDate) As Boolean
		Dim i As Integer
		Dim myCat As CPPeriodsToDate
		If Me.Count <= 0 Then Return False
		For i = 0 To Me.Count - 1
			myCat = Item(i)
            If myCat.Level.UniqueName.ToUpper.Equals(MyCategory.Level.UniqueName.ToUpper) Then
				Return True
			End If
		Next
		Return False
	End Function
End Class 
