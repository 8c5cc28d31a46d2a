' Maps an OLAP hierarchy level depth to one of the OlapIcons16 level icons. Two methods give the
' same mapping, one as an Integer and one as the enum value itself.
Namespace Controls.MSOlap80.AdomdControlBase
    Public Class IconHelper

        ''' <summary>
        ''' Depth 0 maps to LevelAll and depths 1 to 15 map to Level1 to Level15. Example: a depth
        ''' of 3 gives Level3, returned converted to its Integer value.
        ''' </summary>
        Public Shared Function GetLevelIconIndex(ByVal MyDepth As Integer) As Integer
            Dim myIndex As OlapIcons16

            Select Case myDepth
                Case 0
                    myIndex = OlapIcons16.LevelAll
                Case 1
                    myIndex = OlapIcons16.Level1
                Case 2
                    myIndex = OlapIcons16.Level2
                Case 3
                    myIndex = OlapIcons16.Level3
                Case 4
                    myIndex = OlapIcons16.Level4
                Case 5
                    myIndex = OlapIcons16.Level5
                Case 6
                    myIndex = OlapIcons16.Level6
                Case 7
                    myIndex = OlapIcons16.Level7
                Case 8
                    myIndex = OlapIcons16.Level8
                Case 9
                    myIndex = OlapIcons16.Level9
                Case 10
                    myIndex = OlapIcons16.Level10
                Case 11
                    myIndex = OlapIcons16.Level11
                Case 12
                    myIndex = OlapIcons16.Level12
                Case 13
                    myIndex = OlapIcons16.Level13
                Case 14
                    myIndex = OlapIcons16.Level14
                Case 15
                    myIndex = OlapIcons16.Level15
                ' Every depth outside 0 to 15, including negative depths, falls here. For example,
                ' both 20 and -1 give Level16.
                Case Else
                    myIndex = OlapIcons16.Level16
            End Select

            Return myIndex

        End Function
        ''' <summary>
        ''' Uses the same table as GetLevelIconIndex but returns the enum typed, so callers can
        ''' compare it with OlapIcons16 members.
        ''' </summary>
        Public Shared Function GetLevelOlapIcon(ByVal MyDepth As Integer) As OlapIcons16
            Dim myIndex As OlapIcons16

            Select Case myDepth
                Case 0
                    myIndex = OlapIcons16.LevelAll
                Case 1
                    myIndex = OlapIcons16.Level1
                Case 2
                    myIndex = OlapIcons16.Level2
                Case 3
                    myIndex = OlapIcons16.Level3
                Case 4
                    myIndex = OlapIcons16.Level4
                Case 5
                    myIndex = OlapIcons16.Level5
                Case 6
                    myIndex = OlapIcons16.Level6
                Case 7
                    myIndex = OlapIcons16.Level7
                Case 8
                    myIndex = OlapIcons16.Level8
                Case 9
                    myIndex = OlapIcons16.Level9
                Case 10
                    myIndex = OlapIcons16.Level10
                Case 11
                    myIndex = OlapIcons16.Level11
                Case 12
                    myIndex = OlapIcons16.Level12
                Case 13
                    myIndex = OlapIcons16.Level13
                Case 14
                    myIndex = OlapIcons16.Level14
                Case 15
                    myIndex = OlapIcons16.Level15
                Case Else
                    myIndex = OlapIcons16.Level16
            End Select

            Return myIndex
        End Function
    End Class
End Namespace
