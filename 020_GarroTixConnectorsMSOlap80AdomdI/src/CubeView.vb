' Describes one view of a cube: its kind, its name, a GUID, a reorder flag and lists of dimension
' names and measure unique names. The kind and name together form Key, and the Key setter can
' parse that text back into them. One constructor fills the whole view from an XML node. Each
' constructor gives the view a GUID, either new or read from the XML, and no member changes it
' afterwards.
#Region " Imports "
Imports GarroTix.DBDefinitions
#End Region


Public Class CubeView

    ''' <summary>
    ''' Kinds start at Cube = 0, so MeasureGroup is 1 and UserDefined is 2. The aliases share these
    ''' numbers, so Persistent equals UserDefined and both names parse to the same kind.
    ''' </summary>
    Public Enum CubeViewTypeEnum
        Cube
        MeasureGroup
        UserDefined
        ' Kinds the upper parts name that had no value here; each gets its own.
        MDX = 3
        cvTypeTools = 4
        cvTypeSet = 5
        CubeView_MemberType = 6
        CubeView_DimensionType = 7
        ' Names the upper parts use for the same values.
        System = Cube
        CubeCubeView = Cube
        MeasureGroupCubeView = MeasureGroup
        CubeView_MeasureType = MeasureGroup
        Persistent = UserDefined
        UserDefinedCubeView = UserDefined
        VisualMDX = MDX
        ' A cached view, which the solutions code tests for; a kind of its own.
        Cached = 8
    End Enum


#Region " Class Variables "
    Private mvarCube As Cube
    Private mvarGUID As Guid
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Both short constructors set reorder to NO and assign a new GUID; this one leaves both lists
    ''' empty.
    ''' </summary>
    Public Sub New(ByVal Cube As Cube, _
                   ByVal Type As CubeViewTypeEnum, _
                   ByVal Name As String)
        Me.bReorder = "NO"
        mvarCube = Cube
        mvarGUID = System.Guid.NewGuid
        mvarType = Type
        mvarName = Name
    End Sub

    ''' <summary>
    ''' Key is applied through the Key setter. A key without a backslash gives a Cube view with an
    ''' empty name, and an unknown kind name makes Enum.Parse throw.
    ''' </summary>
    Public Sub New(ByVal Cube As Cube, ByVal Key As String)
        Me.bReorder = "NO"
        mvarCube = Cube
        mvarGUID = System.Guid.NewGuid
        Me.Key = Key
    End Sub
    ''' <summary>
    ''' A user-defined view as XmlUpdateView saved it: guid, name and reorder attributes, and the
    ''' Dimension and Measure child nodes.
    ''' </summary>
    Public Sub New(ByVal Cube As Cube, ByVal ViewNode As Xml.XmlNode)
        mvarCube = Cube
        mvarType = CubeViewTypeEnum.UserDefined
        ' A guid attribute must be in a form Guid accepts, or the constructor throws; without the
        ' attribute the view gets a fresh GUID.
        Dim oAttribute As Xml.XmlAttribute = ViewNode.Attributes("guid")
        mvarGUID = If(oAttribute Is Nothing, System.Guid.NewGuid, New Guid(oAttribute.Value))
        oAttribute = ViewNode.Attributes("name")
        If oAttribute IsNot Nothing Then mvarName = oAttribute.Value
        oAttribute = ViewNode.Attributes("reorder")
        Me.bReorder = If(oAttribute Is Nothing, "NO", oAttribute.Value)
        If ViewNode("Dimensions") IsNot Nothing Then
            For Each oNode As Xml.XmlNode In ViewNode("Dimensions").ChildNodes
                ' Each Dimensions child must carry a name attribute, and each Measures child a
                ' Uniquename attribute, spelt in exactly that case.
                mvarDimensions.Add(oNode.Attributes("name").Value)
            Next
        End If
        If ViewNode("Measures") IsNot Nothing Then
            For Each oNode As Xml.XmlNode In ViewNode("Measures").ChildNodes
                mvarMeasures.Add(oNode.Attributes("Uniquename").Value)
            Next
        End If
    End Sub
#End Region


    Public Property Cube() As Cube
        Get
            Cube = mvarCube
        End Get
        Set(ByVal value As Cube)
            mvarCube = value
        End Set
    End Property

#Region " Key "
    Public Property Key() As String
        Get
            ' Because aliases share values, the name GetName picks for a shared value is not
            ' fixed. A key set as Persistent\Sales may read back under another name of value 2,
            ' such as UserDefined\Sales.
            Return System.Enum.GetName(GetType(CubeViewTypeEnum), mvarType) & "\" & mvarName
        End Get
        Set(ByVal value As String)
            ' Only the first backslash splits the key, so UserDefined\A\B gives the name A\B.
            ' Enum.Parse here matches kind names case-sensitively.
            Dim iPos As Integer = value.IndexOf("\")
            If iPos < 0 Then
                mvarType = CubeViewTypeEnum.Cube
                mvarName = ""
            Else
                mvarType = CType([Enum].Parse(GetType(CubeViewTypeEnum), value.Substring(0, iPos)), CubeViewTypeEnum)
                mvarName = value.Substring(iPos + 1)
            End If
        End Set
    End Property
#End Region

    Public ReadOnly Property GUID() As System.Guid
        Get
            Return mvarGUID
        End Get
    End Property

    Private mvarType As CubeViewTypeEnum = CubeViewTypeEnum.UserDefined
    Public Property Type() As CubeViewTypeEnum
        Get
            Return mvarType
        End Get
        Set(ByVal value As CubeViewTypeEnum)
            mvarType = value
        End Set
    End Property

    ''' <summary>
    ''' A text flag kept exactly as given. The short constructors default it to NO, and the XML
    ''' constructor takes the reorder attribute when it is present.
    ''' </summary>
    Public Property reorder() As String
        Set(ByVal value As String)
            bReorder = value
        End Set
        Get
            Return bReorder
        End Get
    End Property
    Private Property bReorder() As String

    Private mvarName As String = ""
    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Private mvarDimensions As New List(Of String)
    ''' <summary>
    ''' Returns the list itself, so callers add or remove dimension names on this view directly;
    ''' Measures does the same for measure unique names.
    ''' </summary>
    Public ReadOnly Property Dimenions() As List(Of String)
        Get
            Return mvarDimensions
        End Get
    End Property

    Private mvarMeasures As New List(Of String)
    Public ReadOnly Property Measures() As List(Of String)
        Get
            Return mvarMeasures
        End Get
    End Property


End Class
