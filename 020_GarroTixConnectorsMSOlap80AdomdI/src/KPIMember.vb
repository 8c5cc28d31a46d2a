''' <summary>
''' Represents one part of a KPI (its value, goal, status or trend, or all of them together) as an
''' OLAP element whose unique name is the MDX text for that part, and KPIMembers keeps a list of
''' such members. The constructor fixes the caption and name from the wrapped KPI and the chosen
''' option, while ObjectID and UniqueName are worked out from the current option on every read.
''' Heirarchy builds a separate dimension and hierarchy chain so a member can be handled wherever an
''' IHierarchy is expected. KPIMembers refuses a second member whose UniqueName matches an existing
''' one when letter case is ignored.
''' </summary>
Public Class KPIMember
    Inherits BaseOlapElement
    Implements IHierarchy

#Region " Enum "
    ''' <summary>
    ''' Selects which part of the KPI a member stands for, and the Select Case blocks below branch
    ''' on the values 0 to 4.
    ''' </summary>
    Public Enum CPOption
        CPOption_All = 0
        CPOption_Value = 1
        CPOption_Goal = 2
        CPOption_Status = 3
        CPOption_Trend = 4
        ' Names the upper parts use for the same values.
        All = CPOption_All
        ValueMember = CPOption_Value
        GoalMember = CPOption_Goal
        StatusMember = CPOption_Status
        TrendMember = CPOption_Trend
    End Enum

#End Region

#Region " Variables "
    Private mvarKPI As KPI
    ''' <summary>
    ''' ObjectID and UniqueName read this on every access, so changing it through CPKPIOption moves
    ''' both of them to the new part.
    ''' </summary>
    Private mvarCPOption As CPOption
#End Region

#Region " Constructors "
    ''' <summary>
    ''' MyKPI must not be Nothing, since both Select blocks read its DisplayName and Name. For a KPI
    ''' with DisplayName "Margin" and Name "KPI1" built with CPOption_Status, the caption becomes
    ''' "Margin , Status" and the name "KPI1 Status". Any value outside 1 to 4 takes the All suffix.
    ''' </summary>
    Public Sub New(ByRef MyKPI As KPI, ByVal MyOption As CPOption)
        MyBase.New()

        mvarKPI = MyKPI
        mvarCPOption = MyOption

        Select Case mvarCPOption
            Case CPOption.CPOption_Goal
                mvarCaption = Me.KPI.DisplayName & " , Goal"
            Case CPOption.CPOption_Status
                mvarCaption = Me.KPI.DisplayName & " , Status"
            Case CPOption.CPOption_Trend
                mvarCaption = Me.KPI.DisplayName & " , Trend"
            Case CPOption.CPOption_Value
                mvarCaption = Me.KPI.DisplayName & " , Value"
            Case Else
                mvarCaption = Me.KPI.DisplayName & " , All"
        End Select

        Select Case mvarCPOption
            Case CPOption.CPOption_Goal
                mvarName = Me.KPI.Name & " Goal"
            Case CPOption.CPOption_Status
                mvarName = Me.KPI.Name & " Status"
            Case CPOption.CPOption_Trend
                mvarName = Me.KPI.Name & " Trend"
            Case CPOption.CPOption_Value
                mvarName = Me.KPI.Name & " Value"
            Case Else
                mvarName = Me.KPI.Name & " All"
        End Select

    End Sub
#End Region

#Region " Methods "

#End Region

#Region " Properties "
    Public Property CPKPIOption() As CPOption
        Get
            Return mvarCPOption
        End Get
        Set(ByVal Value As CPOption)
            ' Caption and name were set in the constructor and are not rebuilt here, so after a
            ' change they still describe the option the member was built with.
            mvarCPOption = Value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectID() As String
        Get
            ' Appends the part name to the KPI's ObjectID so that the five possible members of one
            ' KPI get distinct IDs. Values outside the enum fall back to " All".
            Select Case mvarCPOption
                Case CPOption.CPOption_All
                    Return Me.KPI.ObjectID & " All"
                Case CPOption.CPOption_Goal
                    Return Me.KPI.ObjectID & " Goal"
                Case CPOption.CPOption_Status
                    Return Me.KPI.ObjectID & " Status"
                Case CPOption.CPOption_Trend
                    Return Me.KPI.ObjectID & " Trend"
                Case CPOption.CPOption_Value
                    Return Me.KPI.ObjectID & " Value"
                Case Else
                    Return Me.KPI.ObjectID & " All"
            End Select
        End Get
    End Property

    Public ReadOnly Property KPI() As KPI
        Get
            Return mvarKPI
        End Get
    End Property

    Public Overrides Property UniqueName() As String
        Get
            ' Returns the KPI's MDX expression for the selected part. The All case joins the
            ' value, goal, status, trend and weight expressions in that order.
            Select Case mvarCPOption
                Case CPOption.CPOption_Goal
                    Return Me.KPI.KPIMdxGoalExpression
                Case CPOption.CPOption_Status
                    Return Me.KPI.KPIMdxStatusExpression
                Case CPOption.CPOption_Trend
                    Return Me.KPI.KPIMdxTrendExpression
                Case CPOption.CPOption_Value
                    Return Me.KPI.KPIMdxValueExpression
                Case Else
                    Dim Temp As String = ""
                    Temp &= Me.KPI.KPIMdxValueExpression
                    ' A comma is added whenever the text built so far is non-empty, so only
                    ' leading empty expressions are dropped. With value "", goal "G", status "S",
                    ' trend "T" and weight "W" the result is "G,S,T,W". An empty expression after
                    ' a non-empty one still gets its own comma, as in "V,,S,T,W".
                    If Not Temp = "" Then Temp &= ","
                    Temp &= Me.KPI.KPIMdxGoalExpression
                    If Not Temp = "" Then Temp &= ","
                    Temp &= Me.KPI.KPIMdxStatusExpression
                    If Not Temp = "" Then Temp &= ","
                    Temp &= Me.KPI.KPIMdxTrendExpression
                    If Not Temp = "" Then Temp &= ","
                    Temp &= Me.KPI.KPIMdxWeightExpression
                    Return Temp
            End Select
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            ' Every read builds a new Client, Server, Database, Cube, Dimension and Hierarchy.
            ' None of them is linked to this member's KPI or its cube, and only the member's Name
            ' carries over.
            Dim MClient As New Client
            Dim MServer As New Server(MClient, "KPIMember", "KPIMember", "KPIMember", "KPIMember", Date.Now, "", OlapOriginTypeEnum.None, "", "", "", "")
            Dim MDatabase As New Database(MServer)
            Dim MCube As New Cube(MDatabase)

            Dim MDimension As New Dimension(MCube)
            ' With Name "KPI1 Goal", the dimension and the hierarchy both get the name and unique
            ' name "[KPIMember - KPI1 Goal]", so members for different KPI parts yield distinct
            ' hierarchies.
            MDimension.Name = String.Format("[KPIMember - {0}]", Name)
            MDimension.UniqueName = String.Format("[KPIMember - {0}]", Name)

            Dim MHierarchy As New Heirarchy(MDimension)
            MHierarchy.Name = String.Format("[KPIMember - {0}]", Name)
            MHierarchy.UniqueName = String.Format("[KPIMember - {0}]", Name)

            Return MHierarchy
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Keeps KPIMember objects in insertion order and admits each unique name only once.
''' </summary>
Public Class KPIMembers
    Inherits CollectionBase

#Region " Methods "
    ''' <summary>
    ''' Returns the new index after an insert. For a duplicate unique name nothing is stored, and
    ''' the index returned comes from the list's own search for the passed object, which need not be
    ''' the member that matched.
    ''' </summary>
    Public Function Add(ByVal MyCategory As KPIMember) As Integer
        If CheckingExistingItem(MyCategory) = False Then
            Insert(List.Count, MyCategory)
            Return CInt(List.Count - 1)
        Else
            Return CInt(IndexOf(MyCategory))
        End If

    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As KPIMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public ReadOnly Property Item(ByVal Index As Integer) As KPIMember
        Get
            Return CType(List(Index), KPIMember)
        End Get
    End Property

    ''' <summary>
    ''' Finds the first member whose UniqueName equals Mykey when case is ignored, or returns
    ''' Nothing when none does. For an All member the key has to be the whole comma-joined
    ''' expression list.
    ''' </summary>
    Public ReadOnly Property Item(ByVal Mykey As String, ByVal myLag As Integer) As KPIMember
        Get
            Dim i As Integer
            Dim tmpItem As KPIMember

            If Count <= 0 Then Return Nothing
            For i = 0 To Count - 1
                tmpItem = Me.Item(i)
                If tmpItem.UniqueName.ToUpper.Equals(Mykey.ToUpper) Then
                    Return tmpItem
                End If
            Next
            Return Nothing
        End Get

    End Property

    ''' <summary>
    ''' Returns the first member with the given option. An alias such as GoalMember finds a member
    ''' built with CPOption_Goal, since both are the same value.
    ''' </summary>
    Public ReadOnly Property ItembyOption(ByVal MyOption As KPIMember.CPOption) As KPIMember
        Get
            Dim i As Integer
            Dim tmpItem As KPIMember

            If Count <= 0 Then Return Nothing
            For i = 0 To Count - 1
                tmpItem = Me.Item(i)
                If tmpItem.CPKPIOption = MyOption Then
                    Return tmpItem
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As KPIMember)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As KPIMember) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As KPIMember) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Compares UniqueName values after ToUpper, so two members whose MDX expressions differ only
    ''' in letter case count as the same.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyCategory As KPIMember) As Boolean
        Dim i As Integer
        Dim tmpItem As KPIMember

        If Count <= 0 Then Return False
        For i = 0 To Count - 1
            tmpItem = Me.Item(i)
            If tmpItem.UniqueName.ToUpper.Equals(MyCategory.UniqueName.ToUpper) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
