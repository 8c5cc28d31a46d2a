' Loads a level's members from an Analysis Services connection through ADOMD.NET. Each ADOMD
' member and its dimension properties become the connector's own Member and MemberProperty
' objects, held in the shared mvarMembers collection. ExtractAdomdMembers is the entry point: it
' returns at once when members are already held, tries an MDX cell set over the level's AllMembers
' when the level has properties, and otherwise, or when that yields nothing, asks the ADOMD level
' for its members directly. The same partial class maps the selected language to a culture, and
' LevelMemberCache pairs a level with name and parent strings.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Utility.Objects
Imports SCons = GarroTix.Connectors.MSOlap80.Constants
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorDefinitions
Imports GarroTix.Connectors.MSOlap80.Utilities
Imports GarroTix.Strings

Partial Public Class Level
    Inherits BaseOlapElement
    Implements IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization

    ''' <summary>
    ''' The ByRef parameters let a handler replace the search conditions and set Cancel, and whoever
    ''' raises the event sees both changes after the call returns.
    ''' </summary>
    Public Delegate Sub OnMemberCountAlertEventHandler(ByVal MemberCount As Integer, ByRef LevelSearchConditions As LevelSearchConditions, ByRef Cancel As Boolean)

#Region " Methods "

#Region " Extracting Members "

    ''' <summary>
    ''' Members are loaded once per level. The cell set query is tried first when the level has
    ''' properties, and GetMembers is the fallback. Any exception ends loading and drops the members
    ''' added before it, so the caller's next loader runs.
    ''' </summary>
    Private Sub ExtractAdomdMembers()

        ' The collection is created lazily. Loading runs only while it is empty, so a call that
        ' produced no members is attempted again on the next call.
        If mvarMembers Is Nothing Then mvarMembers = New Members(Me, Nothing)

        If mvarMembers.Count > 0 Then Exit Sub


        Try

            If LevelProperties.Count > 0 Then
                ExtractAdomdMembersbyCellSet()
                ' Only a non-empty result counts as success. When the cell set path adds nothing,
                ' or clears the collection after an error, control falls through to GetMembers.
                If mvarMembers.Count > 0 Then Exit Sub
            End If

            Dim Members As ADOMD.MemberCollection

            If LevelProperties.Count > 0 Then

                ' Each property name is qualified with the level's unique name. For example, level
                ' [Product].[Category] with property Size gives [Product].[Category].[Size], the
                ' same form used below to match properties back to members.
                Dim lNames(LevelProperties.Count - 1) As String

                For i = 0 To LevelProperties.Count - 1
                    lNames(i) = ""
                    lNames(i) &= UniqueName & "."
                    lNames(i) &= "["
                    lNames(i) &= LevelProperties(i).Name
                    lNames(i) &= "]"
                Next

                Dim lFilters As ADOMD.MemberFilter() = New ADOMD.MemberFilter(0) {}

                ' Besides the property names, the request carries a single BeginsWith filter on
                ' UniqueName with the text "[".
                lFilters(0) = New ADOMD.MemberFilter("UniqueName", "[")
                lFilters(0).FilterType = ADOMD.MemberFilterType.BeginsWith

                ' Members are requested from index 0 for Cardinality entries, so the level's
                ' Cardinality value sets how many are asked for.
                Members = AdomdLevel.GetMembers(0, Cardinality, lNames, lFilters)

            Else

                Members = AdomdLevel.GetMembers

            End If

            ' A missing or empty collection leaves mvarMembers empty, so the next call tries
            ' again.
            If Members Is Nothing Then Exit Sub
            If Members.Count <= 0 Then Exit Sub

            Dim mPath As Microsoft.AnalysisServices.AdomdClient.Member
            Dim sMember As Member

            For Each mPath In Members

                ' For Oracle servers the Member is built without the ADOMD member and only gets
                ' its unique name up front. Elsewhere the ADOMD member goes to the constructor.
                ' Both branches then fill the same fields below.
                If ServerType = OlapServerType.ORACLE Then
                    sMember = New Member(Me)
                    sMember.UniqueName = mPath.UniqueName
                Else
                    sMember = New Member(Me, mPath)
                End If

                sMember.OlapType = OlapType.Member
                sMember.Name = mPath.Name
                sMember.UniqueName = mPath.UniqueName
                sMember.MemberCaption = mPath.Caption

                ' ChildCount is a Long, so CInt throws OverflowException above Integer.MaxValue.
                ' The outer Catch then empties the whole member list.
                sMember.MemberChildrenCardinality = CInt(mPath.ChildCount)

                If sMember.UniqueName = Heirarchy.DefaultMember Then
                    sMember.MemberDefault = True
                Else
                    sMember.MemberDefault = False
                End If

                If LevelProperties.Count > 0 Then

                    Dim lMemberProperty As MemberProperty
                    Dim PropertyUniqueName As String

                    For i = 0 To LevelProperties.Count - 1

                        ' A MemberProperty is made for each level property, keyed by the same
                        ' qualified name built for GetMembers. It is attached to the member only
                        ' when an ADOMD property with that unique name is found.
                        lMemberProperty = New MemberProperty(sMember)

                        PropertyUniqueName = ""
                        PropertyUniqueName &= UniqueName & "."
                        PropertyUniqueName &= "["
                        PropertyUniqueName &= LevelProperties(i).Name
                        PropertyUniqueName &= "]"

                        lMemberProperty.UniqueName = PropertyUniqueName

                        If Not mPath.MemberProperties Is Nothing Then
                            If mPath.MemberProperties.Count > 0 Then
                                For Each mMemberProperty As ADOMD.MemberProperty In mPath.MemberProperties
                                    ' String.Equals is ordinal here, so the ADOMD unique name must
                                    ' match the built name exactly, including case and brackets.
                                    If mMemberProperty.UniqueName.Equals(PropertyUniqueName) Then
                                        ' A failure while reading this one property is swallowed,
                                        ' so only that property is lost and the member is still
                                        ' added.
                                        Try
                                            Dim slashIndex As Int32
                                            Dim PropetyName As String
                                            ' The display name is whatever follows the last "].["
                                            ' with brackets removed. For "[Product].[Color]",
                                            ' InStrRev returns 9, Mid starts at 12 giving
                                            ' "Color]", and the Replace gives "Color". A name
                                            ' without "].[" such as "[Color]" also ends as
                                            ' "Color".
                                            slashIndex = InStrRev(mMemberProperty.Name, "].[")
                                            If slashIndex > 0 Then
                                                PropetyName = Mid(mMemberProperty.Name, slashIndex + Len("].["))
                                            Else
                                                PropetyName = Replace(mMemberProperty.Name, "[", "")
                                            End If
                                            PropetyName = Replace(PropetyName, "]", "")
                                            lMemberProperty.Name = PropetyName
                                            lMemberProperty.Value = mMemberProperty.Value
                                            sMember.AddCustomMemberProperty(lMemberProperty)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If

                mvarMembers.Add(CType(sMember, IBaseOlapElement))

            Next


        Catch ex As Exception
            mvarMembers.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Runs only when LevelProperties has items. It fills mvarMembers from axis 1 of an MDX cell
    ''' set and returns silently when the cube gives no usable cell set. Any exception clears
    ''' mvarMembers, so ExtractAdomdMembers moves on to GetMembers.
    ''' </summary>
    Private Sub ExtractAdomdMembersbyCellSet()

        Dim lMbrs As String = ""

        Dim tempName As String

        tempName = "[Measures].[" & GarroTix.Strings.GuidHelper.GetGUID(False, True) & "]|"
        lMbrs = lMbrs & "WITH|"
        lMbrs = lMbrs & "MEMBER|"
        lMbrs = lMbrs & tempName
        lMbrs = lMbrs & "AS|"
        lMbrs = lMbrs & "'|"
        lMbrs = lMbrs & "IIf|"
        lMbrs = lMbrs & "(|"
        lMbrs = lMbrs & Me.Heirarchy.UniqueName & ".CurrentMember.Level.Name=""" & Name & """"
        lMbrs = lMbrs & ",|"
        lMbrs = lMbrs & Me.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Me.LevelProperties.Item(0).Name & """)"
        lMbrs = lMbrs & ",""""|"
        lMbrs = lMbrs & ")|"
        lMbrs = lMbrs & "|"
        lMbrs = lMbrs & "'|"
        lMbrs = lMbrs & "SELECT|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & tempName
        lMbrs = lMbrs & "}|"
        lMbrs = lMbrs & "ON AXIS(0)|"
        lMbrs = lMbrs & ",|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & Me.UniqueName & ".AllMembers|"
        lMbrs = lMbrs & "}|"


        lMbrs = lMbrs & "DIMENSION PROPERTIES|"

        ' Builds the DIMENSION PROPERTIES list. Two properties A and B on level L give
        ' "L.[A],|L.[B]", with the separator added only from the second entry on.
        Dim strProperty As String = ""

        For i = 0 To Me.LevelProperties.Count - 1

            If strProperty <> "" Then
                strProperty = strProperty & ",|"
            End If
            strProperty = strProperty & Me.UniqueName & ".[" & Me.LevelProperties.Item(i).Name & "]"

        Next

        lMbrs = lMbrs & strProperty & "|"
        lMbrs = lMbrs & "ON AXIS(1)|"
        lMbrs = lMbrs & "FROM|"
        lMbrs = lMbrs & "[" & Me.Cube.Name & "]"

        ' Measures
        lMbrs = ""

        ' The query sent to the cube puts an empty set on axis 0, so no measure cells are
        ' requested. Axis 1 holds every member of this level, each carrying the listed dimension
        ' properties.
        lMbrs = lMbrs & "SELECT|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & ""
        lMbrs = lMbrs & "}|"
        lMbrs = lMbrs & "ON AXIS(0)|"
        lMbrs = lMbrs & ",|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & Me.UniqueName & ".AllMembers|"
        lMbrs = lMbrs & "}|"
        lMbrs = lMbrs & "DIMENSION PROPERTIES|"
        lMbrs = lMbrs & strProperty & "|"
        lMbrs = lMbrs & "ON AXIS(1)|"
        lMbrs = lMbrs & "FROM|"
        lMbrs = lMbrs & "[" & Me.Cube.Name & "]"

        ' The pieces are joined with "|" and the whole text goes through OptimizeMdxCommand before
        ' execution.
        lMbrs = CommonRoutines.OptimizeMdxCommand(lMbrs)

        Try

            Dim mError As VirtualErrorInfoBase

            mError = Nothing

            Dim CellSet As ADOMD.CellSet
            CellSet = Me.Cube.ExecuteCellSet(lMbrs, mError)

            ' No cell set, no axis 1, or an axis with no positions ends the method with nothing
            ' added, which triggers the GetMembers fallback.
            If CellSet Is Nothing OrElse CellSet.Axes(1) Is Nothing OrElse CellSet.Axes(1).Positions.Count <= 0 Then Exit Sub

            Dim adIter As ADOMD.Position
            Dim adiMember As ADOMD.Member
            Dim sMember As Member

            For Each adIter In CellSet.Axes(1).Positions
                If adIter.Members.Count <= 0 Then Continue For

                For Each adiMember In adIter.Members

                    If ServerType = OlapServerType.ORACLE Then
                        ' On Oracle the Member is attached to the level the cube finds from the
                        ' ADOMD member's LevelName, not necessarily this instance.
                        sMember = New Member(Me.Cube.LevelFromUniqueName(adiMember.LevelName))
                        sMember.UniqueName = adiMember.UniqueName
                    Else
                        sMember = New Member(Me, adiMember)
                    End If

                    sMember.OlapType = OlapType.Member
                    sMember.Name = adiMember.Name
                    sMember.UniqueName = adiMember.UniqueName
                    sMember.MemberCaption = adiMember.Caption

                    ' As in ExtractAdomdMembers, a ChildCount above Integer.MaxValue throws, and
                    ' the Catch below clears every member added so far.
                    sMember.MemberChildrenCardinality = CInt(adiMember.ChildCount)

                    If sMember.UniqueName.Equals(Heirarchy.DefaultMember) Then
                        sMember.MemberDefault = True
                    Else
                        sMember.MemberDefault = False
                    End If

                    If adiMember.MemberProperties IsNot Nothing Then

                        If adiMember.MemberProperties.Count > 0 Then

                            ' Members of the measures level keep no properties. The GoTo skips the
                            ' copy but still reaches the Add below, and the comparison ignores
                            ' case through ToUpper.
                            If UniqueName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                GoTo DoNothing
                            End If

                            Dim adiMemberProperty As ADOMD.MemberProperty
                            Dim sMemberProperty As MemberProperty

                            For Each adiMemberProperty In adiMember.MemberProperties
                                ' Only ADOMD properties whose unique name is one of this level's
                                ' properties are copied. Name is kept exactly as ADOMD reports it,
                                ' without the bracket stripping done in ExtractAdomdMembers.
                                If LevelProperties.Count > 0 AndAlso LevelProperties.ItemByUniqueName(adiMemberProperty.UniqueName) IsNot Nothing Then
                                    sMemberProperty = New MemberProperty(sMember)

                                    sMemberProperty.Name = adiMemberProperty.Name
                                    sMemberProperty.UniqueName = adiMemberProperty.UniqueName

                                    ' A Nothing value is not assigned, so the MemberProperty keeps
                                    ' whatever Value it was constructed with.
                                    If Not adiMemberProperty.Value Is Nothing Then
                                        sMemberProperty.Value = adiMemberProperty.Value
                                    End If

                                    sMember.AddCustomMemberProperty(sMemberProperty)

                                End If
                            Next
                        End If
                    End If

DoNothing:

                    mvarMembers.Add(CType(sMember, IBaseOlapElement))

                Next
            Next
        Catch ex As Exception
            mvarMembers.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Sends a WITH MEMBER query whose calculated measure returns the first level property for
    ''' members at this level and an empty string otherwise. The measure gets a fresh GUID name so
    ''' it cannot clash with a cube measure. Members on axis 1 are then loaded as in
    ''' ExtractAdomdMembersbyCellSet. Because it reads LevelProperties.Item(0), it needs at least
    ''' one level property.
    ''' </summary>
    Private Sub ExtractAdomdMembersbyCellSet_original()

        Dim lMbrs As String = ""

        Dim MeasuresName As String

        MeasuresName = "[Measures].[" & GarroTix.Strings.GuidHelper.GetGUID(False, True) & "]|"
        lMbrs = lMbrs & "WITH|"
        lMbrs = lMbrs & "MEMBER|"
        lMbrs = lMbrs & MeasuresName
        lMbrs = lMbrs & "AS|"
        lMbrs = lMbrs & "'|"
        lMbrs = lMbrs & "IIf|"
        lMbrs = lMbrs & "(|"
        lMbrs = lMbrs & Me.Heirarchy.UniqueName & ".CurrentMember.Level.Name=""" & Name & """"
        lMbrs = lMbrs & ",|"
        ' Item(0) throws when the level has no properties; that exception happens before the Try,
        ' so it reaches the caller.
        lMbrs = lMbrs & Me.Heirarchy.UniqueName & ".CurrentMember.Properties(""" & Me.LevelProperties.Item(0).Name & """)"
        lMbrs = lMbrs & ",""""|"
        lMbrs = lMbrs & ")|"
        lMbrs = lMbrs & "|"
        lMbrs = lMbrs & "'|"
        lMbrs = lMbrs & "SELECT|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & MeasuresName
        lMbrs = lMbrs & "}|"
        lMbrs = lMbrs & "ON AXIS(0)|"
        lMbrs = lMbrs & ",|"
        lMbrs = lMbrs & "{|"
        lMbrs = lMbrs & Me.UniqueName & ".AllMembers|"
        lMbrs = lMbrs & "}|"


        lMbrs = lMbrs & "DIMENSION PROPERTIES|"

        Dim strProperty As String = ""

        For i = 0 To Me.LevelProperties.Count - 1

            If strProperty <> "" Then
                strProperty = strProperty & ",|"
            End If
            strProperty = strProperty & Me.UniqueName & ".[" & Me.LevelProperties.Item(i).Name & "]"

        Next

        lMbrs = lMbrs & strProperty & "|"
        lMbrs = lMbrs & "ON AXIS(1)|"
        lMbrs = lMbrs & "FROM|"
        lMbrs = lMbrs & "[" & Me.Cube.Name & "]"

        lMbrs = CommonRoutines.OptimizeMdxCommand(lMbrs)

        Try

            Dim mError As VirtualErrorInfoBase

            mError = Nothing

            Dim CellSet As ADOMD.CellSet
            CellSet = Me.Cube.ExecuteCellSet(lMbrs, mError)

            If CellSet Is Nothing OrElse CellSet.Axes(1) Is Nothing OrElse CellSet.Axes(1).Positions.Count <= 0 Then Exit Sub

            Dim adIter As ADOMD.Position
            Dim adiMember As ADOMD.Member
            Dim sMember As Member

            For Each adIter In CellSet.Axes(1).Positions
                If adIter.Members.Count <= 0 Then Continue For

                For Each adiMember In adIter.Members

                    If ServerType = OlapServerType.ORACLE Then
                        ' Here Oracle members are attached to this level itself instead of a level
                        ' looked up from the member's LevelName.
                        sMember = New Member(Me)
                        sMember.UniqueName = adiMember.UniqueName
                    Else
                        sMember = New Member(Me, adiMember)
                    End If

                    sMember.OlapType = OlapType.Member
                    sMember.Name = adiMember.Name
                    sMember.UniqueName = adiMember.UniqueName
                    sMember.MemberCaption = adiMember.Caption

                    sMember.MemberChildrenCardinality = CInt(adiMember.ChildCount)

                    If sMember.UniqueName.Equals(Heirarchy.DefaultMember) Then
                        sMember.MemberDefault = True
                    Else
                        sMember.MemberDefault = False
                    End If

                    If adiMember.MemberProperties IsNot Nothing Then

                        If adiMember.MemberProperties.Count > 0 Then

                            If UniqueName.ToUpper = "[Measures].[MeasuresLevel]".ToUpper Then
                                GoTo DoNothing
                            End If

                            Dim adiMemberProperty As ADOMD.MemberProperty
                            Dim sMemberProperty As MemberProperty

                            For Each adiMemberProperty In adiMember.MemberProperties
                                ' This reads the backing field mvarLevelProperties directly, where
                                ' ExtractAdomdMembersbyCellSet goes through the LevelProperties
                                ' property.
                                If mvarLevelProperties.Count > 0 AndAlso mvarLevelProperties.ItemByUniqueName(adiMemberProperty.UniqueName) IsNot Nothing Then
                                    sMemberProperty = New MemberProperty(sMember)

                                    sMemberProperty.Name = adiMemberProperty.Name
                                    sMemberProperty.UniqueName = adiMemberProperty.UniqueName

                                    If Not adiMemberProperty.Value Is Nothing Then
                                        sMemberProperty.Value = adiMemberProperty.Value
                                    End If

                                    sMember.AddCustomMemberProperty(sMemberProperty)

                                End If
                            Next
                        End If
                    End If

DoNothing:

                    mvarMembers.Add(CType(sMember, IBaseOlapElement))

                Next
            Next
        Catch ex As Exception
            mvarMembers.Clear()
        End Try
    End Sub


#End Region

#End Region

#Region " Functions "

    ''' <summary>
    ''' Reports True for every level, whether or not LevelProperties has any entries.
    ''' </summary>
    Public ReadOnly Property HasMemberProperties As Boolean Implements IHasMemberProperties.HasMemberProperties
        Get
            Return True
        End Get
    End Property

    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    Public Property SelectedLanguage As SCons.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(value As SCons.LanguageEnum)
            ' Setting the language already selected returns early and leaves mvarCulture as it
            ' was.
            If mvarSelectedLanguage = value Then Exit Property

            mvarSelectedLanguage = value

            ' mvarCulture gets a starting value the first time the language changes, so a language
            ' outside the Select Case still leaves a non-null culture.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If

            ' Five languages map to specific cultures. Any other enum value keeps the culture held
            ' before; for example, switching from French to an unlisted language keeps fr-FR.
            Select Case mvarSelectedLanguage
                Case SCons.LanguageEnum.English
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                Case SCons.LanguageEnum.Croatian
                    mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                Case SCons.LanguageEnum.French
                    mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                Case SCons.LanguageEnum.German
                    mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                Case SCons.LanguageEnum.Spanish
                    mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
            End Select
        End Set
    End Property


#End Region

End Class

''' <summary>
''' Holds one level reference plus unique name, full name, parent unique name and parent caption
''' strings. The level is fixed at construction while the four strings stay read-write.
''' </summary>
Public Class LevelMemberCache

    ''' <summary>
    ''' All four strings start as String.Empty, so reading them gives an empty string rather than
    ''' Nothing until a caller assigns Nothing.
    ''' </summary>
    Public Sub New(ByRef MyLevel As Level)

        mvarLevel = MyLevel
        mvarUniqueName = String.Empty
        mvarFullName = String.Empty
        mvarParentUniqueName = String.Empty
        mvarParentCaption = String.Empty
    End Sub

    Private mvarParentCaption As String
    Public Property ParentCaption() As String
        Get
            Return mvarParentCaption
        End Get
        Set(ByVal Value As String)
            mvarParentCaption = Value
        End Set
    End Property

    Private mvarParentUniqueName As String
    Public Property ParentUniqueName() As String
        Get
            Return mvarParentUniqueName
        End Get
        Set(ByVal Value As String)
            mvarParentUniqueName = Value
        End Set
    End Property

    Private mvarUniqueName As String
    Public Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property

    Private mvarFullName As String
    Public Property FullName() As String
        Get
            Return mvarFullName
        End Get
        Set(ByVal Value As String)
            mvarFullName = Value
        End Set
    End Property


    ''' <summary>
    ''' Set only by the constructor; the ReadOnly property exposes it with no setter.
    ''' </summary>
    Private mvarLevel As Level
    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property

End Class
