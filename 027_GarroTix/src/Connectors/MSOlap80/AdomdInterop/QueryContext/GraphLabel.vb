' Holds the labels used for graph categories, together with the collections that gather them and
' GroupSetter objects. A GraphLabel carries a value, a key, two indexes and a tag. Its
' ShortToolTip builds a multi-line description from whatever the tag holds and fills Caption as it
' does so, so Caption only has content after ShortToolTip has been read. GraphLabels and
' GroupSetters are CollectionBase lists. Their Add skips items already present by a key pair, and
' their string indexers search linearly for the first match.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Public Class GraphLabel
    Private mvarValue As String
    Private mvarKey As String
    Private mvarIndex As Integer
    Private mvarIndex2 As Integer
    ''' <summary>
    ''' The tag's exact type decides what ShortToolTip describes: a GroupSetter, a
    ''' QueryAdomdCellMembers or a QueryTableParserMembers. Any other type leaves the tooltip empty.
    ''' </summary>
    Private mvarTag As Object
    ''' <summary>
    ''' Cache for ShortToolTip. Neither constructor sets it, so it starts as Nothing and is
    ''' normalised on the first read.
    ''' </summary>
    Private mvarShortToolTip As String
    ''' <summary>
    ''' Written only by ShortToolTip. Both constructors reset it to empty.
    ''' </summary>
    Private mvarCaption As String
    Public Sub New()
        mvarValue = ""
        mvarKey = ""
        mvarIndex = 0
        mvarIndex2 = 0
        mvarTag = Nothing
        mvarCaption = ""
    End Sub
    ''' <summary>
    ''' MyKey together with MyIndex identifies the label inside GraphLabels. MyIndex2 and MyTag are
    ''' optional and default to 0 and Nothing.
    ''' </summary>
    Public Sub New(ByVal MyValue As String, ByVal MyKey As String, ByVal MyIndex As Integer, Optional ByVal MyTag As Object = Nothing, Optional MyIndex2 As Integer = 0)
        mvarValue = MyValue
        mvarKey = MyKey
        mvarIndex = MyIndex
        mvarIndex2 = MyIndex2
        mvarTag = MyTag
        mvarCaption = ""
    End Sub
    Public Property Value() As String
        Get
            Value = mvarValue
        End Get
        Set(ByVal vData As String)
            mvarValue = vData
        End Set
    End Property
    Public Property Key() As String
        Get
            Key = mvarKey
        End Get
        Set(ByVal vData As String)
            mvarKey = vData

        End Set
    End Property
    Public Property Index() As Integer
        Get
            Index = mvarIndex
        End Get
        Set(ByVal vData As Integer)
            mvarIndex = vData
        End Set
    End Property
    Public Property Index2() As Integer
        Get
            Index2 = mvarIndex2
        End Get
        Set(ByVal vData As Integer)
            mvarIndex2 = vData
        End Set
    End Property
    Public Property Tag() As Object

        Get
            Tag = mvarTag
        End Get

        Set(ByVal vData As Object)
            mvarTag = vData
        End Set
    End Property
    ''' <summary>
    ''' Stays empty until ShortToolTip has been read with a recognised tag that has content.
    ''' </summary>
    ReadOnly Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
    End Property
    ''' <summary>
    ''' The text is built once and then cached. Later reads return the stored text while it is
    ''' non-empty, even if Tag has changed since. When a build yields nothing (no tag, an
    ''' unrecognised tag type, or no usable members), the text stays empty and every read builds it
    ''' again.
    ''' </summary>
    ReadOnly Property ShortToolTip() As String
        Get

            If mvarShortToolTip Is Nothing Then
                mvarShortToolTip = ""
            End If
            If mvarShortToolTip = "" Then
                ' Caption is rebuilt together with the tooltip and starts from empty on each
                ' build.
                mvarCaption = ""
                Select Case mvarTag Is Nothing
                    Case True
                        Return mvarShortToolTip
                    Case Else
                        ' These are exact type tests, so a subclass of any of these types takes
                        ' none of the branches.
                        Select Case mvarTag.GetType Is GetType(GroupSetter)
                            Case True 'Group Setter
                                With CType(mvarTag, GroupSetter)
                                    ' A GroupSetter yields a single line, and its measure caption
                                    ' becomes Caption.
                                    mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.Z0041_CAPTION & ": " & .MeasureCaption
                                    mvarCaption = .MeasureCaption
                                End With
                            Case Else
                                Select Case mvarTag.GetType Is GetType(QueryAdomdCellMembers)
                                    Case True 'Multiple Values founded at the table
                                        Dim Members As QueryAdomdCellMembers = CType(mvarTag, QueryAdomdCellMembers)
                                        ' An empty member list returns empty text, so the next
                                        ' read tries again.
                                        If Members.Count <= 0 Then Return ""
                                        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Members.Cube
                                        ' Each member adds a block, separated from the previous
                                        ' block by a dashed line. Caption becomes the member
                                        ' captions joined by ", ": members A and B give "A, B".
                                        For Each MyMember As Microsoft.AnalysisServices.AdomdClient.Member In Members
                                            If Not mvarShortToolTip = "" Then
                                                mvarShortToolTip = mvarShortToolTip & vbCrLf & "-----------------------------------------" & vbCrLf
                                            End If
                                            mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.Z0041_CAPTION & ": " & MyMember.Caption & ControlChars.NewLine
                                            If Not mvarCaption = "" Then mvarCaption = mvarCaption & ", "
                                            mvarCaption = mvarCaption & MyMember.Caption
                                            ' The dimension, hierarchy and level lines are added
                                            ' only when the cube is known and resolves the
                                            ' member's level name. Otherwise the block holds only
                                            ' the caption line.
                                            If MyCube IsNot Nothing Then
                                                Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                                                MyLevel = MyCube.LevelFromUniqueName(MyMember.LevelName)
                                                If MyLevel IsNot Nothing Then
                                                    mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.ELEMENT_DIMENSION & ": " & MyLevel.Dimension.Name & ControlChars.NewLine
                                                    mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.Z0037_DBAmode & ": " & MyLevel.Heirarchy.Name & ControlChars.NewLine
                                                    mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_LEVEL & ": " & MyLevel.Caption

                                                End If
                                            End If
                                        Next
                                    Case Else
                                        Select Case mvarTag.GetType Is GetType(QueryTableParserMembers)
                                            Case True 'One value founded at the table 
                                                Dim CurrentMember As QueryTableParserMembers = CType(mvarTag, QueryTableParserMembers)
                                                If CurrentMember.Count <= 0 Then Return ""
                                                For Each MyMember As QueryTableParserMember In CurrentMember
                                                    ' Only members on the column axis are described. If
                                                    ' none are, the text stays empty and is rebuilt on
                                                    ' the next read.
                                                    If MyMember.TableAxisIndex = TableAxisIndexEnum.Columns Then
                                                        If Not mvarShortToolTip = "" Then
                                                            mvarShortToolTip = mvarShortToolTip & vbCrLf & "-----------------------------------------" & vbCrLf
                                                        End If
                                                        mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.Z0041_CAPTION & ": " & MyMember.Caption & ControlChars.NewLine
                                                        mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.ELEMENT_DIMENSION & ": " & MyMember.Level.Dimension.Name & ControlChars.NewLine
                                                        mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.Z0037_DBAmode & ": " & MyMember.Level.Heirarchy.Name & ControlChars.NewLine
                                                        mvarShortToolTip = mvarShortToolTip & Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_LEVEL & ": " & MyMember.LevelCaption
                                                        If Not mvarCaption = "" Then mvarCaption = mvarCaption & ", "
                                                        mvarCaption = mvarCaption & MyMember.Caption
                                                    End If

                                                Next
                                            Case Else
                                                Select Case mvarTag.GetType Is GetType(QueryStaticReportMembers)

                                                End Select
                                        End Select
                                End Select

                        End Select
                End Select
            End If
            Return mvarShortToolTip
        End Get
    End Property

End Class
Public Class GraphLabels
    Inherits CollectionBase
    Private Counter As Integer = 0
    ''' <summary>
    ''' A label counts as a duplicate when both its Key (ignoring case) and its Index match. A new
    ''' label is appended and its position returned. When a match exists, nothing is added and the
    ''' position of the passed instance is returned, which is -1 unless that same object is the one
    ''' already held.
    ''' </summary>
    Public Function Add(ByVal MyCategory As GraphLabel) As Integer
        If Not CheckingExistingItem(MyCategory.Key, MyCategory.Index) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As GraphLabel)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As GraphLabel
        Get
            Return CType(List(Index), GraphLabel)
        End Get

    End Property
    ''' <summary>
    ''' Case-insensitive linear search on Key alone. Add allows one key under several Index values,
    ''' so in that case the earliest of those labels is returned. Returns Nothing when no key
    ''' matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As GraphLabel
        Get
            If Count <= 0 Then Return Nothing
            Dim I As Integer = 0
            Dim Total As Integer = Count - 1
            For I = 0 To Total
                Dim Label As GraphLabel = Item(I)
                If Label.Key.ToUpper.Equals(Mykey.ToUpper) Then Return Label
            Next I
            Return Nothing
        End Get

    End Property
    Public Sub Remove(ByVal Category As GraphLabel)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As GraphLabel) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As GraphLabel) As Integer
        Return List.IndexOf(Category)
    End Function
    ''' <summary>
    ''' Both keys are upper-cased before comparing, so "Sales" and "SALES" count as the same key.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String, ByVal MyIndex As Integer) As Boolean
        If Count <= 0 Then Return False
        Dim I As Integer = 0
        Dim Total As Integer = Count - 1
        For I = 0 To Total
            Dim Label As GraphLabel = Item(I)
            If Label.Key.ToUpper.Equals(Key.ToUpper) AndAlso Label.Index = MyIndex Then Return True
        Next I
        Return False
    End Function
End Class
''' <summary>
''' Follows the same pattern as GraphLabels, but keyed by UniqueName together with MeasureName, and
''' every match is case-sensitive.
''' </summary>
Public Class GroupSetters
    Inherits CollectionBase
    ''' <summary>
    ''' A GroupSetter with the same UniqueName and MeasureName blocks the add. As in GraphLabels,
    ''' the returned position is that of the passed instance, so it is -1 if a different object
    ''' matched.
    ''' </summary>
    Public Function Add(ByVal MyCategory As GroupSetter) As Integer
        If Not CheckingExistingItem(MyCategory.UniqueName, MyCategory.MeasureName) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As GroupSetter)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As GroupSetter
        Get
            Return CType(List(Index), GroupSetter)
        End Get

    End Property
    ''' <summary>
    ''' Matches on UniqueName only. Several setters can share a UniqueName under different measures,
    ''' and the earliest one in the list is returned.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As GroupSetter
        Get
            If Count <= 0 Then Return Nothing
            Dim I As Integer = 0
            Dim Total As Integer = Count - 1
            For I = 0 To Total
                Dim Label As GroupSetter = Item(I)
                If Label.UniqueName.Equals(Mykey) Then Return Label
            Next I
            Return Nothing
        End Get

    End Property
    ''' <summary>
    ''' Looks up the same pair that Add uses to reject duplicates. Returns the first match, or
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String, ByVal MyMeasureName As String) As GroupSetter
        Get
            If Count <= 0 Then Return Nothing
            Dim I As Integer = 0
            Dim Total As Integer = Count - 1
            For I = 0 To Total
                Dim Label As GroupSetter = Item(I)
                If Label.UniqueName.Equals(Mykey) AndAlso Label.MeasureName.Equals(MyMeasureName) Then Return Label
            Next I
            Return Nothing
        End Get

    End Property
    Public Sub Remove(ByVal Category As GroupSetter)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As GroupSetter) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As GroupSetter) As Integer
        Return List.IndexOf(Category)
    End Function
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim I As Integer = 0
        Dim Total As Integer = Count - 1
        For I = 0 To Total
            Dim Label As GroupSetter = Item(I)
            If Label.UniqueName.Equals(Key) Then Return True
        Next I
        Return False
    End Function

    ''' <summary>
    ''' Used by Add. Both parts are compared with String.Equals, which is ordinal, so case matters.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Mykey As String, ByVal MyMeasureName As String) As Boolean
        If Count <= 0 Then Return False
        Dim I As Integer = 0
        Dim Total As Integer = Count - 1
        For I = 0 To Total
            Dim Label As GroupSetter = Item(I)
            If Label.UniqueName.Equals(Mykey) AndAlso Label.MeasureName.Equals(MyMeasureName) Then Return True
        Next I
        Return False


    End Function
End Class
End Namespace
