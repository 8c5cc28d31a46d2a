' Describes one inner query as a name plus an MDX command string, bound to the group passed at
' construction. It also carries an included flag and a designer-local flag. Its Heirarchy property
' builds a throwaway Server, Database, Cube, Dimension and Heirarchy chain under a new Client, so
' the query can appear wherever a hierarchy is expected.
Imports C = GarroTix.Connectors.MSOlap80.Constants

Public Class CPInnerQuery
	Inherits BaseOlapElement
	Implements IHierarchy

#Region "Variables"
	Private mvarCPInnerQueryGroup As CPInnerQueryGroup
	Private mvarMdxCommand As String 'calculated member syntax
	Private mvarIncluded As Boolean = True 'Editing CPInnerQuery in designer
	Private mvarIsItDesignerLocalObject As Boolean = False

	Public Sub New(ByRef MyCPInnerQueryGroup As CPInnerQueryGroup)
		mvarCPInnerQueryGroup = MyCPInnerQueryGroup
		mvarName = ""
		mvarMdxCommand = ""
	End Sub
#End Region

	Public Property IsIncluded() As Boolean
		Get
			Return mvarIncluded
		End Get
		Set(ByVal value As Boolean)
			mvarIncluded = value
		End Set
	End Property

	Public Property IsItDesignerLocalObject As Boolean
		Get
			Return mvarIsItDesignerLocalObject
		End Get
		Set(value As Boolean)
			mvarIsItDesignerLocalObject = value
		End Set
	End Property


	''' <summary>
	''' Copies the name, the command and the included flag into a new object on the same group.
	''' IsItDesignerLocalObject is not copied, so the clone starts with it False.
	''' </summary>
	Public Function Clone() As CPInnerQuery
		Clone = New CPInnerQuery(CPInnerQueryGroup)
		Clone.Name = mvarName
		Clone.MdxCommand = mvarMdxCommand
		Clone.IsIncluded = mvarIncluded
	End Function


#Region "Parent Properties"
	Public ReadOnly Property CPInnerQueryGroup() As CPInnerQueryGroup
		Get
			Return mvarCPInnerQueryGroup
		End Get
	End Property

	Public ReadOnly Property Cube() As Cube
		Get
			Return Me.CPInnerQueryGroup.Cube
		End Get
	End Property

	Public ReadOnly Property Database() As Database
		Get
			Return Me.Cube.Database
		End Get
	End Property

	Public ReadOnly Property Server() As Server
		Get
			Return Me.Cube.Server
		End Get
	End Property

	Public ReadOnly Property Client() As Client
		Get
			Return Me.Cube.Client
		End Get
	End Property

#End Region

	Public Property MdxCommand() As String
		Get
			Return mvarMdxCommand
		End Get
		Set(ByVal Value As String)
			mvarMdxCommand = Value
		End Set
	End Property

	''' <summary>
	''' Both Name and MdxCommand must hold at least one non-space character. A value made only of
	''' spaces trims to "" and counts as empty.
	''' </summary>
	Public ReadOnly Property IsValid() As Boolean
		Get
			If Name.Trim = "" Then
				Return False
			End If
			If MdxCommand.Trim = "" Then
				Return False
			End If
			Return True
		End Get
	End Property

#Region "CubePlayer"
	''' <summary>
	''' Every read builds a new detached chain, so two reads return distinct objects. The dimension
	''' and the hierarchy both get the name and unique name "[CPInnerQuery - &lt;Name&gt;]"; for
	''' example, Name "Top10" gives "[CPInnerQuery - Top10]".
	''' </summary>
	Public Overrides ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
		Get
			Dim DetachedClient As New Client
			Dim tmpD As Dimension
			Dim tmpC As Cube
			Dim tmpDB As Database
			Dim tmpSV As Server
			Dim tmpH As Heirarchy
			tmpSV = New Server(DetachedClient, "CPInnerQuery", "CPInnerQuery", "CPInnerQuery", "CPInnerQuery", Date.Now, "", OlapOriginTypeEnum.None, "", "", "", "")
			tmpDB = New Database(tmpSV)
			tmpC = New Cube(tmpDB)
			tmpD = New Dimension(tmpC)
			tmpD.Name = String.Format("[CPInnerQuery - {0}]", Name)
			tmpD.UniqueName = String.Format("[CPInnerQuery - {0}]", Name)
			tmpH = New Heirarchy(tmpD)
			tmpH.Name = String.Format("[CPInnerQuery - {0}]", Name)
			tmpH.UniqueName = String.Format("[CPInnerQuery - {0}]", Name)
			Return tmpH
		End Get
	End Property

#End Region

End Class
