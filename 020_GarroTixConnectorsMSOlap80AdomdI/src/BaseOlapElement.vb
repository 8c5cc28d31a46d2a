' Defines three BaseOlapElement subclasses. MemberCache pairs a hierarchy with one member.
' NamedSet holds a named set's expression and a comma-separated dimension string, turns that
' string into bracketed names, matches them to the cube's hierarchies, and builds a tooltip and a
' pipe-delimited WITH SET clause from them. NamedSetGroup owns a NamedSets collection tied to a
' cube. It creates, edits and removes sets by checking the name against the cube's groups, then
' asking the client's RegisteredClient, and it changes local state only when that call succeeds.
' The inherited mvarShortTooltip is a lazy cache: it is cleared on a language change and rebuilt
' when empty.
Imports System.Data.OleDb
Imports Microsoft
Imports Microsoft.AnalysisServices.Design
Imports Microsoft.AnalysisServices.MasterCatalog
Imports GarroTix.Orion
Imports System.Windows.Forms

''' <summary>
''' Keeps a hierarchy given at construction together with a member that starts as Nothing and is set
''' later through Member.
''' </summary>
Public Class MemberCache
    Inherits BaseOlapElement

    ''' <summary>
    ''' Stored only at construction and not exposed by any member shown here.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy
    Private mvarMember As Member

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        mvarHeirarchy = MyHeirarchy
        mvarMember = Nothing
    End Sub
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.MemberCache
        End Get
    End Property
    Public Property Member() As Member
        Get
            Return mvarMember
        End Get
        Set(ByVal value As Member)
            mvarMember = value
        End Set
    End Property
End Class
''' <summary>
''' One named set inside a NamedSetGroup; Cube, Database, Server and Client are all read through
''' that group, so the group must be set for them to work.
''' </summary>
Public Class NamedSet
    Inherits BaseOlapElement
    Implements IHierarchy, ILocalization
    Private mvarNamedSetGroup As NamedSetGroup
    Private mvarOlapType As OlapType
    Private mvarSetExpression As String
    Private mvarSetScope As NamedSetScopeType
    Private mvarSetDimensions As String
    Private mvarDisplayFolder As String
    ''' <summary>
    ''' Lazy cache filled by Heirarchies once at least one hierarchy matches; it is never cleared,
    ''' so later changes to SetDimensions do not change it.
    ''' </summary>
    Private mvarHeirarchies As ArrayList

    Friend mvarIsItDesignerLocalObject As Boolean = False
    Friend mvarIsItMasterCatalogObject As Boolean = False

    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True

    Private mvarSelectedLanguage As Constants.LanguageEnum = 0
    Private mvarCulture As Globalization.CultureInfo


    ''' <summary>
    ''' Only the group and defaults are set here; Name, UniqueName and the flags are set by callers
    ''' or by Clone.
    ''' </summary>
    Public Sub New(ByRef MyNamedSetGroup As NamedSetGroup)
        mvarNamedSetGroup = MyNamedSetGroup
        mvarOlapType = OlapType.NamedSet
        mvarSetExpression = ""
        mvarSetScope = NamedSetScopeType.Undefined
        mvarSetDimensions = ""
        mvarDisplayFolder = ""
    End Sub
    ''' <summary>
    ''' Copies from InputLCM, not from Me, into a new set in InputLCM's group. Name and Caption take
    ''' Mname, but UniqueName is copied unchanged, so the copy keeps the source's unique name until
    ''' something resets it (EditNamedSet sets it to "[" &amp; name &amp; "]").
    ''' </summary>
    Public Function Clone(ByVal InputLCM As NamedSet, ByVal Mname As String) As NamedSet
        Clone = New NamedSet(InputLCM.NamedSetGroup)
        Clone.Name = Mname
        Clone.Caption = Mname
        Clone.SetScope = InputLCM.SetScope
        Clone.DisplayFolder = InputLCM.DisplayFolder
        Clone.SetDimensions = InputLCM.SetDimensions
        Clone.IsItMasterCatalogObject = InputLCM.IsItMasterCatalogObject
        Clone.IsItDesignerLocalObject = InputLCM.IsItDesignerLocalObject
        Clone.SetExpression = InputLCM.SetExpression
        Clone.DisplayType = InputLCM.DisplayType
        Clone.UniqueName = InputLCM.UniqueName
        Clone.IsIncluded = InputLCM.IsIncluded
        Clone.IsVisible = InputLCM.IsVisible
    End Function
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal value As Boolean)
            mvarIncluded = value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal value As Boolean)
            mvarVisible = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.NamedSet
        End Get
    End Property

    Public Property IsItMasterCatalogObject() As Boolean
        Get
            Return mvarIsItMasterCatalogObject
        End Get
        Set(ByVal value As Boolean)
            mvarIsItMasterCatalogObject = value
        End Set
    End Property
    Public Property IsItDesignerLocalObject() As Boolean
        Get
            Return mvarIsItDesignerLocalObject
        End Get
        Set(ByVal value As Boolean)
            mvarIsItDesignerLocalObject = value
        End Set
    End Property
    ''' <summary>
    ''' Builds an English-labelled tooltip with the expression cut to 100 characters plus "...".
    ''' Because ShortTooltip rebuilds only when the cache is empty, this text is what ShortTooltip
    ''' returns until the form's language next changes.
    ''' </summary>
    Friend Sub ResetToolTip()
        mvarShortTooltip = ""
        mvarShortTooltip &= "Name                : " & Name & vbCrLf
        ' DimensionNames reparses SetDimensions on every access, so each Count and index call in
        ' this loop reparses the string.
        If Me.DimensionNames.Count > 0 Then
            Dim DimensionList As String = String.Empty
            For i As Integer = 0 To Me.DimensionNames.Count - 1
                If DimensionList <> "" Then DimensionList &= ","
                DimensionList &= Me.DimensionNames(i)
            Next
            mvarShortTooltip &= "Set Dimensions : " & DimensionList & vbCrLf
        End If
        mvarShortTooltip &= "Expression        : " & vbCrLf
        ' Substring is only reached when Length exceeds 100, so the Min always yields 100 here.
        If CBool(Me.SetExpression.Length > 100) Then
            mvarShortTooltip &= Me.SetExpression.Substring(0, System.Math.Min(100, Me.SetExpression.Length)) & "..."
        Else
            mvarShortTooltip &= Me.SetExpression
        End If
    End Sub
    ''' <summary>
    ''' Splits SetDimensions on commas, trims each entry, splits it on dots, strips every bracket
    ''' and rebrackets each part. For example "[Time].[Year], Product" gives "[Time].[Year]" and
    ''' "[Product]". An empty SetDimensions gives an empty collection, and an empty entry such as
    ''' the middle of "a,,b" gives "[]".
    ''' </summary>
    Public ReadOnly Property DimensionNames() As GarroTix.Strings.StringCollection
        Get
            Dim MyCollection As New GarroTix.Strings.StringCollection
            If mvarSetDimensions = "" Then Return MyCollection
            Dim s As String = mvarSetDimensions
            Dim arsFromExpression() As String = s.Split(","c)
            If Not arsFromExpression Is Nothing Then
                Dim j As Integer
                For i As Integer = arsFromExpression.GetLowerBound(0) To arsFromExpression.GetUpperBound(0)
                    s = Trim(arsFromExpression(i))


                    ' Brackets are removed and added back per part, so entries with or without
                    ' brackets come out in the same form; that is what lets Heirarchies compare
                    ' them to hierarchy unique names.
                    Dim arsDimensionName() As String = s.Split("."c)
                    s = ""
                    For j = arsDimensionName.GetLowerBound(0) To arsDimensionName.GetUpperBound(0)

                        arsDimensionName(j) = Replace(arsDimensionName(j), "[", "")
                        arsDimensionName(j) = Replace(arsDimensionName(j), "]", "")

                        If j < arsDimensionName.GetUpperBound(0) Then
                            s &= "[" & arsDimensionName(j) & "]."
                        Else
                            s &= "[" & arsDimensionName(j) & "]"
                        End If
                    Next
                    MyCollection.Add(s)

                Next
            End If
            Return MyCollection
        End Get
    End Property
    Public ReadOnly Property NamedSetGroup() As NamedSetGroup
        Get
            Return mvarNamedSetGroup
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarNamedSetGroup.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarNamedSetGroup.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarNamedSetGroup.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarNamedSetGroup.Client
        End Get
    End Property
    Public Property OlapType() As OlapType
        Get
            Return mvarOlapType
        End Get
        Set(ByVal Value As OlapType)
            mvarOlapType = Value
        End Set
    End Property

    ''' <summary>
    ''' Produces a pipe-delimited WITH SET clause. Name "Top10" with expression "X" gives
    ''' "SET|[Top10]|AS|'|X|'||". It returns "" for a set in the group named "Default Group"
    ''' (compared without case), when there is no cube, or when the expression is empty.
    ''' </summary>
    Public ReadOnly Property WithSetExpression() As String
        Get
            ' NamedSetGroup must be non-null here, because its Name is read before any other
            ' check.
            If Me.NamedSetGroup.Name.ToUpper = "Default Group".ToUpper Then Return ""
            Dim e As String = String.Empty
            If Me.Cube Is Nothing Then Return e
            If Me.SetExpression = "" Then Return e

            e &= "SET|"
            e &= "[" & Me.Name & "]|"
            e &= "AS|"
            e &= "'|" & Me.SetExpression & "|'|"
            e &= "|"

            Return e
        End Get
    End Property
    ''' <summary>
    ''' Same output and the same empty-string cases as WithSetExpression, exposed through the
    ''' base-class override.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String
        Get
            If Me.NamedSetGroup.Name.ToUpper = "Default Group".ToUpper Then Return ""
            Dim e As String = String.Empty
            If Me.Cube Is Nothing Then Return e
            If Me.SetExpression = "" Then Return e

            e &= "SET|"
            e &= "[" & Me.Name & "]|"
            e &= "AS|"
            e &= "'|" & Me.SetExpression & "|'|"
            e &= "|"

            Return e
        End Get
    End Property

    Public Property DisplayFolder() As String

        Get
            Return mvarDisplayFolder
        End Get
        Set(ByVal Value As String)
            mvarDisplayFolder = Value
        End Set
    End Property
    Public Property SetExpression() As String
        Get
            Return mvarSetExpression
        End Get
        Set(ByVal Value As String)
            mvarSetExpression = Value
        End Set
    End Property
    Public Property SetScope() As NamedSetScopeType
        Get
            Return mvarSetScope
        End Get
        Set(ByVal Value As NamedSetScopeType)
            mvarSetScope = Value
        End Set
    End Property

    Public Property SetDimensions() As String
        Get
            Return mvarSetDimensions
        End Get
        Set(ByVal Value As String)
            mvarSetDimensions = Value
        End Set
    End Property
    ''' <summary>
    ''' Empty: for this class the tooltip is relocalized by ShortTooltip instead.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub
    Shadows Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As Constants.LanguageEnum)
            ' The culture changes only when the language changes. CreateSpecificCulture("")
            ' gives the invariant culture, so Default uses neutral resources. A first
            ' change to a language not listed below also gets the invariant culture, and a
            ' later one keeps the previous culture.
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Constants.LanguageEnum.[Default]
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case Constants.LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case Constants.LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads SelectedLanguage from the open form "FormMain" by reflection. If that language differs
    ''' from this set's language, it switches the culture of the shared CubePlayerLocalization
    ''' resources and clears the cached tooltip so it is rebuilt below. Any failure (no such form,
    ''' no such property, a value that will not convert) is swallowed and the cached text is kept.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                Dim f As Form = Application.OpenForms.Item("FormMain")
                Dim PI As Reflection.PropertyInfo = f.GetType.GetProperty("SelectedLanguage")
                Dim oSelectedLanguage As Object = PI.GetValue(f, Nothing)
                Dim MyLanguage As Constants.LanguageEnum = CType(oSelectedLanguage, Constants.LanguageEnum)
                If MyLanguage <> Me.SelectedLanguage Then
                    Me.SelectedLanguage = MyLanguage
                    ' This sets the culture on the shared resource class, so every later lookup
                    ' through CubePlayerLocalization uses this culture, not only this set's.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""

                End If
            Catch xxx As Exception
            End Try
            ' The tooltip is rebuilt only when the cache is empty: after a language change, or
            ' when no text has been built yet.
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip = My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Me.Name & vbCrLf
                If Me.DimensionNames.Count > 0 Then
                    For i As Integer = 0 To Me.DimensionNames.Count - 1
                        ' Dimensions are numbered from 1, so the first line reads "<label>(1):
                        ' [Time].[Year]".
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSION & "(" & (i + 1).ToString & "): " & Me.DimensionNames(i) & vbCrLf
                    Next
                End If
                mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_EXPRESSION & ": " & vbCrLf
                ' The localized tooltip allows 500 characters of expression, while ResetToolTip
                ' allows 100.
                If CBool(Me.SetExpression.Length > 500) Then
                    mvarShortTooltip &= Me.SetExpression.Substring(0, System.Math.Min(500, Me.SetExpression.Length)) & "..."
                Else
                    mvarShortTooltip &= Me.SetExpression
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property


    ''' <summary>
    ''' Returns the cached hierarchies if any were found before. Otherwise it scans every hierarchy
    ''' of every cube dimension and adds each one whose UniqueName equals one of DimensionNames,
    ''' ignoring case. If nothing matches, the empty list is returned and the scan runs again on the
    ''' next call.
    ''' </summary>
    Public ReadOnly Property Heirarchies() As ArrayList
        Get
            If mvarHeirarchies Is Nothing Then mvarHeirarchies = New ArrayList
            If mvarHeirarchies.Count > 0 Then Return mvarHeirarchies
            If Me.Cube Is Nothing Then Return mvarHeirarchies
            If Me.Cube.Dimensions Is Nothing Then Return mvarHeirarchies
            If Me.Cube.Dimensions.Count <= 0 Then Return mvarHeirarchies
            If Me.DimensionNames.Count > 0 Then
                For Each MyDimension As Dimension In Me.Cube.Dimensions
                    If MyDimension.Heirarchies Is Nothing Then Continue For
                    If MyDimension.Heirarchies.Count <= 0 Then Continue For
                    For Each MyHeirarchy As Heirarchy In MyDimension.Heirarchies
                        For j As Integer = 0 To Me.DimensionNames.Count - 1
                            If MyHeirarchy.UniqueName.ToUpper.Equals(Me.DimensionNames(j).ToUpper) Then
                                mvarHeirarchies.Add(MyHeirarchy)
                            End If
                        Next
                    Next
                Next
            End If
            Return mvarHeirarchies
        End Get
    End Property
    ''' <summary>
    ''' Builds a new, detached Server, Database, Cube, Dimension and Heirarchy chain on every call,
    ''' so the result is not part of the real cube. With exactly one matched hierarchy it copies
    ''' that hierarchy's and its dimension's names. With zero or several it uses a placeholder, e.g.
    ''' "[CPNamedSet - Top10]" for Name "Top10".
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            Dim MyCube As Cube
            Dim MyDimension As Dimension
            Dim MyDatabase As Database
            Dim MyServer As New Server(New Client, "NamedSet", "NamedSet", "NamedSet", "NamedSet", Date.Now, "", OlapOriginTypeEnum.None, "", "", "", "")
            MyDatabase = New Database(MyServer)
            MyCube = New Cube(MyDatabase)
            MyDimension = New Dimension(MyCube)
            ' Heirarchies is read again at each use, but after the first match it is served from
            ' the cache.
            If Me.Heirarchies.Count = 1 Then
                MyDimension.Name = DirectCast(Me.Heirarchies.Item(0), Heirarchy).Dimension.Name
                MyDimension.UniqueName = DirectCast(Me.Heirarchies.Item(0), Heirarchy).Dimension.UniqueName

            Else
                MyDimension.Name = String.Format("[CPNamedSet - {0}]", Name)
                MyDimension.UniqueName = String.Format("[CPNamedSet - {0}]", Name)

            End If
            Dim MyHeirarchy As New Heirarchy(MyDimension)
            If Me.Heirarchies.Count = 1 Then
                MyHeirarchy.Name = DirectCast(Me.Heirarchies.Item(0), Heirarchy).Name
                MyHeirarchy.UniqueName = DirectCast(Me.Heirarchies.Item(0), Heirarchy).UniqueName

            Else
                MyHeirarchy.Name = String.Format("[CPNamedSet - {0}]", Name)
                MyHeirarchy.UniqueName = String.Format("[CPNamedSet - {0}]", Name)

            End If
            Return MyHeirarchy
        End Get
    End Property
End Class


''' <summary>
''' Container for named sets on one cube. The sets themselves live in the NamedSets collection
''' created here, and registration goes through the cube's Client.
''' </summary>
Public Class NamedSetGroup
    Inherits BaseOlapElement

    Private mvarCube As Cube
    Private mvarNamedSets As NamedSets
    Private mvarNamedSetGroupType As NamedSetGroupEnum

    ''' <summary>
    ''' The group type defaults to DefaultGroup. The NamedSets collection is created with this group
    ''' as its owner, so it exists from construction onward.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube, Optional ByVal MyNamedSetGroupType As NamedSetGroupEnum = NamedSetGroupEnum.DefaultGroup)
        mvarCube = MyCube
        mvarNamedSetGroupType = MyNamedSetGroupType
        Me.mvarNamedSets = New NamedSets(Me)
    End Sub
    Public ReadOnly Property NamedSets() As NamedSets
        Get
            Return mvarNamedSets
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property
    ''' <summary>
    ''' Database, Server and Client are all reached through the cube given to the constructor.
    ''' </summary>
    Public ReadOnly Property Database() As Database
        Get
            Return mvarCube.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarCube.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarCube.Client
        End Get
    End Property
    Public ReadOnly Property NamedSetGroupType() As NamedSetGroupEnum
        Get
            Return mvarNamedSetGroupType
        End Get
    End Property
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' Built once from Name and cached; a later rename does not change it unless
            ' mvarShortTooltip is cleared.
            If mvarShortTooltip = "" Then mvarShortTooltip &= "Name : " & Me.Name
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Unregisters the set with the client first and removes it from this group only if that
    ''' succeeds. It returns True after a successful unregister even when the local collection was
    ''' empty. It returns False with no client or registered client, on refusal, or on any
    ''' exception.
    ''' </summary>
    Public Function RemoveNamedSet(ByRef MyItem As NamedSet) As Boolean
        Try
            If Me.Client Is Nothing Then Return False
            If Me.Client.RegisteredClient Is Nothing Then Return False
            ' Removing locally only after the client agrees keeps the local collection in step
            ' with what is registered.
            If Me.Client.RegisteredClient.UnRegisteredNamedSet(MyItem) Then
                If Me.NamedSets.Count > 0 Then
                    Me.NamedSets.Remove(MyItem)
                End If
                Return True
            End If
            Return False
        Catch xx As Exception
        Finally
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Renames and/or changes a set. The set's current name, expression and dimensions, and all
    ''' three new values, must be non-null and non-empty, or it returns False. A name check runs
    ''' only when the name changes, ignoring case. The client edit is then tried, and only on
    ''' success are the local fields, UniqueName and tooltip updated.
    ''' </summary>
    Public Function EditNamedSet(ByRef MyNamedSet As NamedSet, ByVal MyNewName As String, ByVal MyNewExpresssion As String, ByVal MyNewDimensions As String) As Boolean
        Try

            If Me.Client Is Nothing Then Return False
            If MyNamedSet.Name Is Nothing Then Return False
            If MyNamedSet.Name.Equals(String.Empty) Then Return False
            If MyNamedSet.SetExpression Is Nothing Then Return False
            If MyNamedSet.SetExpression.Equals(String.Empty) Then Return False
            If MyNamedSet.SetDimensions Is Nothing Then Return False
            If MyNamedSet.SetDimensions.Equals(String.Empty) Then Return False

            If MyNewName Is Nothing Then Return False
            If MyNewName.Equals(String.Empty) Then Return False
            If MyNewExpresssion Is Nothing Then Return False
            If MyNewExpresssion.Equals(String.Empty) Then Return False
            If MyNewDimensions Is Nothing Then Return False
            If MyNewDimensions.Equals(String.Empty) Then Return False
            ' A change of case only, such as "top10" to "Top10", counts as the same name and skips
            ' the duplicate check.
            If Not MyNamedSet.Name.ToUpper.Equals(MyNewName.ToUpper) Then
                Try
                    ' The first scan covers this group's own sets, with its own message.
                    If mvarNamedSets.Count > 0 Then
                        For Each MyDefaultGroupMyObject As NamedSet In mvarNamedSets
                            If MyDefaultGroupMyObject.Name.ToUpper.Equals(MyNewName.ToUpper) Then
                                MessageBox.Show(String.Format("Named Set by this name already exists."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End If
                        Next
                    End If
                    Dim MyGroup As NamedSetGroup = Nothing
                    If Not Me.Cube Is Nothing Then
                        If Not Me.Cube.DefaultNamedSetGroups Is Nothing Then
                            If Me.Cube.DefaultNamedSetGroups.Count > 0 Then
                                ' The cube's default sets are looked up under the key "Default
                                ' Group" in DefaultNamedSetGroups.
                                MyGroup = Me.Cube.DefaultNamedSetGroups.Item("Default Group")
                                If Not MyGroup Is Nothing Then
                                    If MyGroup.NamedSets.Count > 0 Then
                                        For Each MyObject As NamedSet In MyGroup.NamedSets
                                            If MyObject.Name.ToUpper.Equals(MyNewName.ToUpper) Then
                                                MessageBox.Show(String.Format("Named Set by this name already defined in the cube."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                Return False
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                        MyGroup = Nothing
                        If Not Me.Cube.UserNamedSetGroups Is Nothing Then
                            If Me.Cube.UserNamedSetGroups.Count > 0 Then
                                ' Every user group is scanned, including this one when it is a
                                ' user group, so its sets may be checked twice.
                                For Each oGroup As NamedSetGroup In Me.Cube.UserNamedSetGroups
                                    If Not oGroup Is Nothing Then
                                        If oGroup.NamedSets.Count > 0 Then
                                            For Each MyObject As NamedSet In oGroup.NamedSets
                                                If MyObject.Name.ToUpper.Equals(MyNewName.ToUpper) Then
                                                    MessageBox.Show(String.Format("Named Set by this name already defined in the cube."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                    Return False
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Catch xxx As Exception

                End Try
            End If
            ' The client edit comes first, so the local object stays unchanged when the client
            ' refuses.
            If Me.Client.RegisteredClient.EditNamedSet(MyNamedSet, MyNewName, MyNewExpresssion, MyNewDimensions) Then
                MyNamedSet.SetExpression = MyNewExpresssion
                MyNamedSet.Name = MyNewName
                ' UniqueName is rebuilt as the bracketed name, e.g. "Top10" gives "[Top10]", which
                ' replaces any UniqueName carried over by Clone.
                MyNamedSet.UniqueName = "[" & MyNewName & "]"
                MyNamedSet.SetDimensions = MyNewDimensions
                ' This refreshes the cached tooltip with the English-label text from ResetToolTip.
                MyNamedSet.ResetToolTip()
                Return True
            End If
            Return False
        Catch xx As Exception
        Finally

        End Try
        Return False
    End Function
    ''' <summary>
    ''' Adds a new set. Name, expression and dimensions must be non-null and non-empty. The name,
    ''' ignoring case, must not match a set in this group, in the cube's "Default Group" or in any
    ''' user group. The client must accept the registration before the set is added locally, and any
    ''' exception returns False.
    ''' </summary>
    Public Function CreateNamedSet(ByVal MyNamedSet As NamedSet) As Boolean
        Try

            If Me.Client Is Nothing Then Return False
            If MyNamedSet.Name Is Nothing Then Return False
            If MyNamedSet.Name.Equals(String.Empty) Then Return False
            If MyNamedSet.SetExpression Is Nothing Then Return False
            If MyNamedSet.SetExpression.Equals(String.Empty) Then Return False
            If MyNamedSet.SetDimensions Is Nothing Then Return False
            If MyNamedSet.SetDimensions.Equals(String.Empty) Then Return False
            ' Unlike EditNamedSet, the duplicate check here always runs, because the set is new.
            If mvarNamedSets.Count > 0 Then
                For Each MyDefaultGroupMyObject As NamedSet In mvarNamedSets
                    If MyDefaultGroupMyObject.Name.ToUpper.Equals(MyNamedSet.Name.ToUpper) Then
                        MessageBox.Show(String.Format("Named Set by this name already exists."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                Next
            End If
            Try
                Dim MyGroup As NamedSetGroup = Nothing
                If Not Me.Cube Is Nothing Then
                    If Not Me.Cube.DefaultNamedSetGroups Is Nothing AndAlso Me.Cube.DefaultNamedSetGroups.Count > 0 Then
                        MyGroup = Me.Cube.DefaultNamedSetGroups.Item("Default Group")
                        If Not MyGroup Is Nothing Then
                            If MyGroup.NamedSets.Count > 0 Then
                                For Each MyObject As NamedSet In MyGroup.NamedSets
                                    If MyObject.Name.ToUpper.Equals(MyNamedSet.Name.ToUpper) Then
                                        MessageBox.Show(String.Format("Named Set by this name already defined in the cube."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Return False
                                    End If
                                Next
                            End If
                        End If
                    End If
                    MyGroup = Nothing
                    If Not Me.Cube.UserNamedSetGroups Is Nothing AndAlso Me.Cube.UserNamedSetGroups.Count > 0 Then
                        For Each oGroup As NamedSetGroup In Me.Cube.UserNamedSetGroups
                            If Not oGroup Is Nothing AndAlso oGroup.NamedSets.Count > 0 Then
                                For Each MyObject As NamedSet In oGroup.NamedSets
                                    If MyObject.Name.ToUpper.Equals(MyNamedSet.Name.ToUpper) Then
                                        MessageBox.Show(String.Format("Named Set by this name already defined in the cube."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Return False
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            Catch xxx As Exception

            End Try
            ' The set is added locally only after the client registers it, so a refused set never
            ' appears in NamedSets.
            If Me.Client.RegisteredClient.RegisteredNamedSet(MyNamedSet) Then
                Me.NamedSets.Add(MyNamedSet)
                Return True
            End If
            Return False
        Catch xx As Exception
        Finally

        End Try
        Return False
    End Function
End Class
