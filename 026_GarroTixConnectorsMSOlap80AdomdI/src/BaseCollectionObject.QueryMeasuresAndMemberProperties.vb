' Holds the measures and member properties picked for a query, and turns a member property into a
' calculated measure. QueryMeasures is a list of QueryMeasure keyed by MeasureName. It can join
' captions, copy itself and report whether any style is set, and it may keep the QueryResult it
' was created for. QueryMemberProperties is a list of QueryMemberProperty keyed by UniqueName.
' Each QueryMemberProperty keeps the Level it came from, which GetMeasure walks to the cube's
' measure level to build a user-defined measure whose expression reads the property. Both Add
' methods skip an item whose key is already present.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server



Public Class QueryMeasures
    Inherits BaseCollectionObject

    ''' <summary>
    ''' The result this set of measures belongs to; the parameterless constructor leaves it Nothing,
    ''' and so does Clone.
    ''' </summary>
    Private mvarQueryResult As QueryResult

    Public Sub New(ByRef MyQueryResult As QueryResult)
        mvarQueryResult = MyQueryResult
    End Sub

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryMeasures
        End Get
    End Property

    ''' <summary>
    ''' An index outside 0 to Count-1 raises the underlying list's out-of-range error; the cast
    ''' assumes only QueryMeasure objects were stored.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryMeasure
        Get

            Return CType(List.Item(MyIndex), QueryMeasure)

        End Get
    End Property

    ''' <summary>
    ''' Linear search on MeasureName where the first match wins; with no match the property ends
    ''' without a Return and so yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryMeasure
        Get

            For Each MyItem As QueryMeasure In List

                If MyItem.MeasureName = MyItemName Then
                    Return MyItem
                End If

            Next

        End Get
    End Property

    ''' <summary>
    ''' Same search but by MeasureCaption; captions are not checked for uniqueness, so the first
    ''' match is returned, or Nothing when none matches.
    ''' </summary>
    Function GetByCaption(ByVal caption As String) As QueryMeasure

        For Each Item As QueryMeasure In List

            If Item.MeasureCaption = caption Then
                Return Item
            End If

        Next


    End Function


    Public ReadOnly Property QueryResult() As QueryResult
        Get
            Return mvarQueryResult
        End Get

    End Property

    ''' <summary>
    ''' Joins captions in list order with commas, so "Sales" and "Cost" give "Sales,Cost" and an
    ''' empty list gives "". A comma is added only once the result is non-empty, so leading empty
    ''' captions leave no leading comma.
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get

            Dim I As Integer
            Dim MyItem As QueryMeasure
            Caption = ""

            If Count <= 0 Then Exit Property

            For I = 0 To Count - 1

                MyItem = Item(I)

                If Caption <> "" Then
                    Caption = Caption & ","
                End If

                Caption = Caption & MyItem.MeasureCaption

            Next

        End Get
    End Property

    ''' <summary>
    ''' Derives each part from MeasureName by removing "[Measures]", then every dot and bracket, so
    ''' "[Measures].[Sales Amount]" becomes "Sales Amount". Dots inside the name are dropped too:
    ''' "[Measures].[Avg. Price]" gives "Avg Price". Parts are joined with commas as in Caption.
    ''' </summary>
    Public ReadOnly Property CaptionFromUniqueName() As String
        Get

            Dim I As Integer
            Dim MyItem As QueryMeasure
            Dim Caption As String
            Dim TempCaption As String = ""
            CaptionFromUniqueName = ""

            If Count <= 0 Then Exit Property

            For I = 0 To Count - 1

                MyItem = Item(I)

                Caption = ""

                Caption = Replace(MyItem.MeasureName, "[Measures]", "")
                Caption = Replace(Caption, ".", "")
                Caption = Replace(Caption, "[", "")
                Caption = Replace(Caption, "]", "")

                If TempCaption <> "" Then
                    TempCaption = TempCaption & ","
                End If

                TempCaption = TempCaption & Caption

            Next

            Return TempCaption

        End Get
    End Property


    ''' <summary>
    ''' Appends only when no stored measure has the same MeasureName and then returns the new last
    ''' index; otherwise nothing is added and the result of IndexOf for the passed object is
    ''' returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryMeasure) As Integer

        If Not CheckingExistingItem(MyCategory.MeasureName) Then
            Insert(List.Count, MyCategory)
            Add = MyBase.List.Count - 1
        Else
            Add = IndexOf(MyCategory)
        End If

    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryMeasure)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryMeasure)
        MyBase.List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryMeasure) As Boolean
        Return MyBase.List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' Compares with String.Equals, which is case-sensitive, so "Sales" and "sales" count as
    ''' different keys; every stored measure needs a non-Nothing MeasureName for the call to
    ''' succeed.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean

        Dim i As Integer
        Dim Item As QueryMeasure

        If Count <= 0 Then Return False

        For i = 0 To Count - 1

            Item = Me.Item(i)

            If Item.MeasureName.Equals(Key) Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Builds a new collection of fresh QueryMeasure objects with their settings copied one by one,
    ''' so edits to the copies leave the originals unchanged.
    ''' </summary>
    Public Function Clone() As QueryMeasures

        Dim MyNewItem As QueryMeasures = New QueryMeasures
        Dim MyCurrentItem As QueryMeasure
        Dim MyItem As QueryMeasure

        Dim I As Integer

        If Count <= 0 Then Return MyNewItem

        For I = 0 To Count - 1

            MyCurrentItem = Me.Item(I)

            MyItem = New QueryMeasure
            MyItem.MeasureDataType = MyCurrentItem.MeasureDataType
            MyItem.IsPercent = MyCurrentItem.IsPercent
            MyItem.MeasureName = MyCurrentItem.MeasureName
            MyItem.MeasureCaption = MyCurrentItem.MeasureCaption
            MyItem.IsExceptionDefined = MyCurrentItem.IsExceptionDefined
            MyItem.MaximumBackColor = MyCurrentItem.MaximumBackColor
            MyItem.MaximumForeColor = MyCurrentItem.MaximumForeColor
            MyItem.MaximumValue = MyCurrentItem.MaximumValue
            MyItem.MinimumBackColor = MyCurrentItem.MinimumBackColor
            MyItem.MinimumForeColor = MyCurrentItem.MinimumForeColor
            MyItem.MinimumValue = MyCurrentItem.MinimumValue
            MyItem.ExcludeEmptyCells = MyCurrentItem.ExcludeEmptyCells
            MyItem.Display = MyCurrentItem.Display

            ' String settings are copied only when set, so a Nothing source leaves the new item
            ' with whatever value its constructor gives.
            If MyCurrentItem.FormatString IsNot Nothing Then
                MyItem.FormatString = MyCurrentItem.FormatString
            End If

            If MyCurrentItem.Description IsNot Nothing Then
                MyItem.Description = MyCurrentItem.Description
            End If
            If MyCurrentItem.FormatStringShortNonZeros IsNot Nothing Then
                MyItem.FormatStringShortNonZeros = MyCurrentItem.FormatStringShortNonZeros
            End If
            If MyCurrentItem.FormatStringToUse IsNot Nothing Then
                MyItem.FormatStringToUse = MyCurrentItem.FormatStringToUse
            End If
            If MyCurrentItem.FormatStringShort IsNot Nothing Then
                MyItem.FormatStringShort = MyCurrentItem.FormatStringShort
            End If
            If MyCurrentItem.FormatStringShort IsNot Nothing Then
                MyItem.FormatStringShort = MyCurrentItem.FormatStringShort
            End If
            MyItem.Style = MyCurrentItem.Style
            ' Goes through Add, so a measure whose MeasureName matches an earlier one is not
            ' copied.
            MyNewItem.Add(MyItem)

        Next


        Return MyNewItem


    End Function

    ''' <summary>
    ''' Returns True as soon as any measure has a non-empty Style; an empty collection gives False.
    ''' </summary>
    Public Function IsMeasureStyleAvailable() As Boolean

        Dim I As Integer
        Dim MyItem As QueryMeasure

        If Count <= 0 Then Return False

        For I = 0 To Count - 1

            MyItem = Item(I)

            If MyItem.Style <> "" Then
                Return True
            End If

        Next

        Return False

    End Function

    Protected Overrides Sub OnClear()
        MyBase.OnClear()
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        MyBase.OnRemove(index, value)
    End Sub


End Class

''' <summary>
''' Unlike QueryMeasures, this derives straight from CollectionBase and keeps no query result.
''' </summary>
Public Class QueryMemberProperties
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Same add rule keyed on UniqueName: a duplicate key adds nothing and returns the IndexOf
    ''' position of the passed object.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryMemberProperty) As Integer

        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            Insert(List.Count, MyCategory)
            Add = MyBase.List.Count - 1
        Else
            Add = IndexOf(MyCategory)
        End If

    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryMemberProperty)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryMemberProperties
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryMemberProperty
        Get
            Return CType(List.Item(Index), QueryMemberProperty)
        End Get
    End Property

    ''' <summary>
    ''' Linear, case-sensitive search on UniqueName that returns Nothing for an empty list or when
    ''' no item matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryMemberProperty
        Get

            Dim i As Integer
            Dim MyItem As QueryMemberProperty

            If Count <= 0 Then Return Nothing

            For i = 0 To Count - 1

                MyItem = Me.Item(i)

                If MyItem.UniqueName.Equals(Mykey) Then
                    Return MyItem
                End If

            Next

            Return Nothing

        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryMemberProperty)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryMemberProperty) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryMemberProperty) As Integer
        Return MyBase.List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean

        Dim i As Integer
        Dim Item As QueryMemberProperty

        If Count <= 0 Then Return False

        For i = 0 To Count - 1
            Item = Me.Item(i)
            If Item.UniqueName.Equals(Key) Then
                Return True
            End If
        Next

        Return False

    End Function

End Class

Public Class QueryMemberProperty

    Private mvarUniqueName As String = ""
    Private mvarName As String = ""
    Private mvarValue As String = ""
    ''' <summary>
    ''' The level the property belongs to; GetMeasure needs it to reach the cube and the hierarchy,
    ''' and returns Nothing without it.
    ''' </summary>
    Private mvarLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

    Public Sub New(ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        mvarLevel = MyLevel
    End Sub

    ''' <summary>
    ''' Chains to the level-only constructor so the level is set before the three strings.
    ''' </summary>
    Public Sub New(ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, ByVal MyUniqueName As String, ByVal MyName As String, ByVal MyValue As String)
        Me.New(MyLevel)
        mvarUniqueName = MyUniqueName
        mvarName = MyName
        mvarValue = MyValue
    End Sub

    Public ReadOnly Property Level() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Get
            Return mvarLevel
        End Get
    End Property

    Public Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Property Value() As String
        Get

            ' Replaces Nothing with "" and stores it, so this getter never returns Nothing.
            If mvarValue Is Nothing Then
                mvarValue = ""
            End If

            Return mvarValue
        End Get
        Set(ByVal Value As String)
            mvarValue = Value
        End Set
    End Property

    Public ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryMemberProperty
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the level is missing, the cube has no measure level, or that level has
    ''' no default measure groups. Otherwise it builds a new user-defined measure in the first
    ''' default group, named after the property with " (MP)" appended; for example, Name "Color"
    ''' gives the unique name "[Measures].[Color (MP)]".
    ''' </summary>
    Public Function GetMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim MyString As String = ""
        Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
        Dim MeasureLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        If Level Is Nothing Then
            Return MyMeasure
        End If

        MeasureLevel = Level.Cube.MeasureLevel

        If MeasureLevel Is Nothing Then
            Return MyMeasure
        End If

        If MeasureLevel.DefaultMeasureGroups Is Nothing Then
            Return MyMeasure
        End If

        If MeasureLevel.DefaultMeasureGroups.Count <= 0 Then
            Return MyMeasure
        End If

        Dim MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = MeasureLevel.DefaultMeasureGroups(0)

        MyMeasure = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure(MyMeasureGroup, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.UserDefined)

        MyMeasure.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Dimension

        MyMeasure.Name = Name & " (MP)"
        MyMeasure.UniqueName = "[Measures].[" & Name & " (MP)]"
        MyMeasure.MemberCaption = Name & " (MP)"

        MyMeasure.MemberChildrenCardinality = 0
        MyMeasure.MemberDefault = False

        ' The expression is stored as pieces separated by "|". For a parent-child hierarchy it
        ' reads the property of the current member directly, e.g.
        ' "[H].CurrentMember.Properties("Color")|".
        If Level.Heirarchy.IsParentChildHierarchy Then
            MyString = MyString & Level.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Name & """)"
            MyString = MyString & "|"
        Else

            ' Otherwise an IIf reads the property only when the current member sits on this
            ' property's level; hierarchy "[Product]", level "Product" and Name "Color" on a
            ' non-2000 server give
            ' IIf|(|[Product].CurrentMember.Level.Name="Product",|[Product].CurrentMember.Properties("Color"),NULL|)|.
            MyString = MyString + "IIf|"
            MyString = MyString + "(|"
            MyString = MyString & Level.Heirarchy.UniqueName & ".CurrentMember.Level.Name=""" & Level.Name & """"
            MyString = MyString & ",|"
            MyString = MyString & Level.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Name & """)"


            ' The IIf's false branch is an empty string literal for MSOLAPServer_2000 servers and
            ' NULL for every other server type.
            If MeasureLevel.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2000 Then
                MyString = MyString & ",""""|"
            Else
                MyString = MyString & ",NULL|"
            End If

            MyString = MyString + ")|"

        End If

        MyMeasure.MemberExpression = MyString


        MyMeasure.MemberKey = ""
        MyMeasure.MemberIsPlaceholder = False
        MyMeasure.MemberIsData = False
        ' Flags the measure as built from a member property; it has no key and is marked as
        ' neither a placeholder nor a data member.
        MyMeasure.IsMemberProperty = True

        Return MyMeasure

    End Function


End Class
