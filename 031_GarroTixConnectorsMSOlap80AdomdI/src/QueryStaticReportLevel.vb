''' <summary>
''' One level of a hierarchy that reads hierarchy and dimension names through its owner and keeps
''' its own members, and Clone copies name, caption and depth under an owner the caller passes,
''' without members. ArrangeMembers adds a member here for each table member, keeping its unique
''' name, full name and axis, with a caption cut from the full name. A trailing '.DATAMEMBER' and
''' the character before it are removed, then the hierarchy unique name and a leading dot, and the
''' rest is split on ']' into segments stripped of '[' and '.[' markers. Example:
''' '[Time].[1997].[Q1]' under '[Time]' gives segments 1997 and Q1. The caption is Item(LevelDepth)
''' of these segments, or empty when there are no more than LevelDepth of them.
''' </summary>
Public Class QueryStaticReportLevel
    Private Const DATAMEMBER_TOKEN As String = ".DATAMEMBER"
    Private Const MEMBER_SEPARATOR As String = "]" & ".[" ' [Time].[1997].[Q1].[1].[January]
    Private Const MEMBER_SEPARATOR_EXTENDED As String = "]" & ".&[" ' [Time].[All].&[1997].[Q1].[1].[January]

    Private mvarQueryStaticReportHierarchy As QueryStaticReportHierarchy ' local copy
    Private mvarQueryStaticReportMembers As QueryStaticReportMembers 'local copy

    Private mvarLevelUniqueName As String 'local copy
    Private mvarLevelCaption As String 'local copy
    Private mvarLevelDepth As Integer 'local copy

    Public Sub New(ByRef MyQueryStaticReportHierarchy As QueryStaticReportHierarchy, ByVal MyLevelUniqueName As String, ByVal MyLevelCaption As String, ByVal MyLevelDepth As Integer)
        Me.mvarQueryStaticReportHierarchy = MyQueryStaticReportHierarchy
        Me.mvarLevelUniqueName = MyLevelUniqueName
        Me.mvarLevelCaption = MyLevelCaption
        Me.mvarLevelDepth = MyLevelDepth
        Me.mvarQueryStaticReportMembers = New QueryStaticReportMembers
    End Sub

    Public Function Clone(ByRef MyQueryStaticReportHierarchy As QueryStaticReportHierarchy) As QueryStaticReportLevel
        Dim TargetQueryStaticReportLevel As QueryStaticReportLevel
        TargetQueryStaticReportLevel = New QueryStaticReportLevel(MyQueryStaticReportHierarchy, Me.mvarLevelUniqueName, Me.mvarLevelCaption, Me.mvarLevelDepth)

        Return TargetQueryStaticReportLevel
    End Function

    Public ReadOnly Property QueryStaticReportMembers() As QueryStaticReportMembers
        Get
            Return Me.mvarQueryStaticReportMembers
        End Get
    End Property

    Public ReadOnly Property QueryStaticReportHierarchy() As QueryStaticReportHierarchy
        Get
            Return Me.mvarQueryStaticReportHierarchy
        End Get
    End Property

    Public ReadOnly Property HierarchyName() As String
        Get
            HierarchyName = Me.QueryStaticReportHierarchy.HierarchyName
        End Get
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            HierarchyUniqueName = Me.QueryStaticReportHierarchy.HierarchyUniqueName
        End Get
    End Property

    Public ReadOnly Property DimensionName() As String
        Get
            DimensionName = Me.QueryStaticReportHierarchy.DimensionName
        End Get
    End Property

    Public ReadOnly Property DimensionUniqueName() As String
        Get
            DimensionUniqueName = Me.QueryStaticReportHierarchy.DimensionUniqueName
        End Get
    End Property

    Public ReadOnly Property LevelUniqueName() As String
        Get
            LevelUniqueName = mvarLevelUniqueName
        End Get
    End Property

    Public ReadOnly Property LevelCaption() As String
        Get
            LevelCaption = mvarLevelCaption
        End Get
    End Property

    Public ReadOnly Property LevelDepth() As Integer
        Get
            LevelDepth = mvarLevelDepth
        End Get
    End Property

    Public Sub ArrangeMembers(ByVal MyHeirarchyUniqueName As String, ByRef MyTableMembers As QueryStaticReportMembers)
        Dim CurrentSeparatorsCount As Integer
        Dim MyMembers() As String
        Dim MyMember() As String
        Dim CurrentLevelMember As String = ""


        For Each MyQueryStaticReportMember As QueryStaticReportMember In MyTableMembers
            Dim CurrentMember As String
            CurrentMember = MyQueryStaticReportMember.MemberFullName


            If (Right(CurrentMember, Len(DATAMEMBER_TOKEN)) = DATAMEMBER_TOKEN) Then
                CurrentSeparatorsCount = InStr(CurrentMember, DATAMEMBER_TOKEN)
                CurrentMember = Left(CurrentMember, CurrentSeparatorsCount - 2)
            End If

            CurrentMember = Replace(CurrentMember, MyHeirarchyUniqueName, "")
            CurrentSeparatorsCount = InStr(CurrentMember, ".")
            If (CurrentSeparatorsCount = 1) Then CurrentMember = Mid(CurrentMember, CurrentSeparatorsCount + 1, Len(CurrentMember))

            MyMembers = CurrentMember.Split("]"c)

            Dim MyTargetMemebersCollection As New GarroTix.Strings.StringCollection

            For i As Integer = MyMembers.GetLowerBound(0) To MyMembers.GetUpperBound(0)
                If (Not (MyMembers(i) = "")) Then
                    MyMembers(i) = MyMembers(i).Replace(".&[", "")
                    MyMembers(i) = MyMembers(i).Replace(".[", "")
                    MyMembers(i) = MyMembers(i).Replace("[", "")
                    MyMembers(i) = MyMembers(i).Replace("]", "")

                    MyMember = MyMembers(i).Split("]"c)
                    If (MyMember.Length > 0) Then
                        For j As Integer = MyMember.GetLowerBound(0) To MyMember.GetUpperBound(0)
                            If (Not (MyMember(j) = "")) Then
                                MyMember(j) = MyMember(j).Replace(".[", "")
                                MyMember(j) = MyMember(j).Replace("[", "")
                                MyMember(j) = MyMember(j).Replace("]", "")
                                MyTargetMemebersCollection.Add(MyMember(j))
                            End If
                        Next
                    Else
                        MyTargetMemebersCollection.Add(MyMembers(i))
                    End If
                End If
            Next

            If (MyTargetMemebersCollection.Count > 0) Then
                If (MyTargetMemebersCollection.Count > LevelDepth) Then
                    CurrentLevelMember = MyTargetMemebersCollection.Item(LevelDepth)
                Else
                    CurrentLevelMember = ""
                End If
            Else
                CurrentLevelMember = ""
            End If

            Dim NewQueryStaticReportMember As New QueryStaticReportMember(Me, MyQueryStaticReportMember.MemberUniqueName, _
                                                                          CurrentLevelMember, MyQueryStaticReportMember.MemberFullName)
            NewQueryStaticReportMember.TableAxisIndex = MyQueryStaticReportMember.TableAxisIndex
            Me.QueryStaticReportMembers.Add(NewQueryStaticReportMember, False)
        Next

    End Sub
End Class
