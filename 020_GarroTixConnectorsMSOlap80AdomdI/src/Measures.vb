' Holds the Measure objects of one measure group, owned either by a CPMeasureGroup or by a
' MeasureGroup depending on which constructor ran. The MeasureGroup constructor fills the list
' from the cube at once, while the CPMeasureGroup constructor adds nothing and leaves filling to
' Add or Insert. Add refuses a second item with the same Name. The Level, Heirarchy, Dimension,
' Cube, Database, Server and Client properties each use the CPMeasureGroup when it is set and
' otherwise walk from the MeasureGroup.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class Measures
	Inherits BaseCollectionObject

	''' <summary>
	''' Set only by the first constructor; when it is not Nothing, every context property below
	''' resolves through it instead of through mvarMeasureGroup.
	''' </summary>
	Private mvarCPMeasureGroup As CPMeasureGroup
	Private mvarMeasureGroup As MeasureGroup

	Public Sub New(ByRef CPMeasureGroup As CPMeasureGroup)
		mvarCPMeasureGroup = CPMeasureGroup
	End Sub

	Public Sub New(ByRef MeasureGroup As MeasureGroup)
		mvarMeasureGroup = MeasureGroup

		' Scans all measures of the group's cube and keeps those whose MeasureGroup.Name equals
		' this group's name, so membership is decided by name, not by object identity.
		For Each m As Measure In mvarMeasureGroup.Cube.Measures

			If m.MeasureGroup.Name = mvarMeasureGroup.Name Then _
				MyBase.List.Add(m)
		Next
	End Sub


    ''' <summary>
    ''' Appends the measure unless one with the same Name (exact, case-sensitive match via
    ''' CheckingExistingItem) is already listed; a new item's index is Count - 1 after the insert,
    ''' e.g. 2 when two items preceded it. On a duplicate nothing is inserted and Me.IndexOf of the
    ''' passed measure is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Measure) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Measure)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Measure
        Get
            Return MyBase.List(Index)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan by Name with the = operator; returns the first match, or Nothing when none
    ''' matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Measure
        Get
            Dim i As Measure
            For Each i In MyBase.List
                If i.Name = MyNetworkName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Compares upper-cased UniqueName values, so "[Measures].[Sales]" matches
    ''' "[MEASURES].[SALES]"; returns Nothing when none matches.
    ''' </summary>
    Public ReadOnly Property ItemByUniqueName(ByVal MyNetworkName As String) As Measure
        Get
            Dim i As Measure
            For Each i In MyBase.List
                If i.UniqueName.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property


    Public Sub Remove(ByVal Category As Measure)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As Measure) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    ''' <summary>
    ''' Uses String.Equals, an ordinal case-sensitive comparison, so "Sales" and "sales" count as
    ''' different keys; an empty list returns False at once.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As Measure = Item(i)
            If tmp.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Measures
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property CPMeasureGroup() As CPMeasureGroup
        Get
            Return mvarCPMeasureGroup
        End Get
    End Property

    Public ReadOnly Property MeasureGroup() As MeasureGroup
        Get
            Return mvarMeasureGroup
        End Get
    End Property

    ''' <summary>
    ''' The else branch covers a CPMeasureGroup owner; for a MeasureGroup owner the level comes from
    ''' the cube's MeasureLevel, and Heirarchy and Dimension below are read off that same level.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Cube.MeasureLevel
            Else
                Return mvarCPMeasureGroup.Level
            End If

        End Get
    End Property

    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Cube.MeasureLevel.Heirarchy
            Else
                Return mvarCPMeasureGroup.Heirarchy
            End If

        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Cube.MeasureLevel.Dimension
            Else
                Return mvarCPMeasureGroup.Dimension
            End If

        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Cube
            Else
                Return mvarCPMeasureGroup.Cube
            End If
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Database
            Else
                Return mvarCPMeasureGroup.Database
            End If
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Server
            Else
                Return mvarCPMeasureGroup.Server
            End If
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            If mvarCPMeasureGroup Is Nothing Then
                Return mvarMeasureGroup.Client
            Else
                Return mvarCPMeasureGroup.Client
            End If
        End Get
    End Property

End Class
