Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class QueryDesigner

    ''' <summary>
    ''' Finds the cube object of a stored QueryAxisMember element (written by the Set*Members
    ''' methods: type, DimensionUniqueName, HeirarchyUniqueName, LevelUniqueName, UniqueName,
    ''' IsIncluded) and wraps it in a ParserObject. Nothing is returned when the cube holds no
    ''' such object or the element cannot be read; the callers then rebuild the member from its
    ''' expression or report it missing.
    ''' </summary>
    Private Function GetMember(ByVal MyElement As XmlElement) As ParserObject
        Try
            Dim MyType As String = MyElement.GetAttribute("type")
            Dim MyUniqueName As String = MyElement.GetAttribute("UniqueName").ToUpper
            Dim MyIncluded As String = MyElement.GetAttribute("IsIncluded")
            Dim MyObject As ParserObject = Nothing

            Select Case MyType
                Case ParserObjectEnum.Member.ToString
                    Dim MyMember As Server.Member = Cube.MemberFromUniqueName(MyElement.GetAttribute("UniqueName"))
                    If MyMember Is Nothing Then Return Nothing
                    If MyIncluded <> "" Then MyMember.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                    MyObject = New ParserObject(MyMember)

                Case ParserObjectEnum.CPMember.ToString
                    Dim MyDirection As String = MyElement.GetAttribute("Direction")
                    If MyDirection <> DeclaredName(CPMember.CPOption.CPOption_Math) Then
                        ' A member's list entry without a parent chain (Parent, Parallel Member...): the
                        ' writers keep its member's UniqueName, its option, a DescendantLevel element and,
                        ' for a parallel member, the level it was made for.
                        Dim MyMember As Server.Member = Cube.MemberFromUniqueName(MyElement.GetAttribute("UniqueName"))
                        If MyMember Is Nothing OrElse MyElement(CP_PARENT_MEMBERS) IsNot Nothing OrElse MyElement("InnerFunctions") IsNot Nothing OrElse Not [Enum].IsDefined(GetType(CPMember.CPOption), MyDirection) Then Return Nothing
                        Dim MyOption As CPMember.CPOption = CType([Enum].Parse(GetType(CPMember.CPOption), MyDirection), CPMember.CPOption)
                        Dim MyEntry As CPMember
                        If MyOption = CPMember.CPOption.CPOption_Parallel_Member Then
                            MyEntry = CPMember.CreateCPParallelMember(MyMember, MyElement.GetAttribute("MathBaseMemberUniqueName"), MyElement.GetAttribute("MathBaseMemberCaption"))
                        Else
                            MyEntry = New CPMember(MyMember, True, True)
                            MyEntry.CPMemberOption = MyOption
                        End If
                        If MyElement("DescendantLevel") IsNot Nothing Then MyEntry.DescendantLevel = Cube.LevelFromUniqueName(MyElement("DescendantLevel").GetAttribute("name"))
                        If MyIncluded <> "" Then MyEntry.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                        Return New ParserObject(MyEntry)
                    End If
                    ' A calculated member made in a list (AddRowMembers writes its Math fields): on
                    ' its base member, after the parent chain, with the fields its WITH MEMBER reads.
                    Dim MyBaseMember As Server.Member = Cube.MemberFromUniqueName(MyElement.GetAttribute("MathBaseMemberUniqueName"))
                    If MyBaseMember Is Nothing Then Return Nothing
                    Dim MyCPMember As CPMember = GetParentCPMember(MyBaseMember, MyElement(CP_PARENT_MEMBERS))
                    MyCPMember = If(MyCPMember Is Nothing, New CPMember(MyBaseMember), New CPMember(MyBaseMember, MyCPMember))
                    MyCPMember.CPMemberOption = CPMember.CPOption.CPOption_Math
                    For Each MyAttribute As XmlAttribute In MyElement.Attributes
                        If MyAttribute.Name.StartsWith("Math") Then CallByName(MyCPMember, MyAttribute.Name, CallType.Let, MyAttribute.Value)
                    Next
                    If MyIncluded <> "" Then MyCPMember.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                    MyObject = New ParserObject(MyCPMember)

                Case ParserObjectEnum.CPLevel.ToString
                    ' A level item with inner functions (Top Count...): its level, then the
                    ' InnerFunctions the writers keep on it, read by GetCPLevel.
                    Dim MyLevel As Server.Level = Cube.LevelFromUniqueName(MyElement.GetAttribute("LevelUniqueName"))
                    If MyLevel Is Nothing Then Return Nothing
                    Dim MyCPLevel As CPLevel = GetCPLevel(MyLevel, MyElement("InnerFunctions"))
                    If MyCPLevel Is Nothing Then Return Nothing
                    If MyIncluded <> "" Then MyCPLevel.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                    MyObject = New ParserObject(MyCPLevel)

                Case ParserObjectEnum.Measure.ToString
                    For Each MyMeasure As Server.Measure In Cube.Measures
                        If MyMeasure.UniqueName.ToUpper = MyUniqueName Then
                            If MyIncluded <> "" Then MyMeasure.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                            MyObject = New ParserObject(MyMeasure)
                            Exit For
                        End If
                    Next

                Case ParserObjectEnum.Dimension.ToString, ParserObjectEnum.Hierarchy.ToString, ParserObjectEnum.Level.ToString
                    For Each MyDimension As Server.Dimension In Cube.Dimensions
                        If MyType = ParserObjectEnum.Dimension.ToString AndAlso MyDimension.UniqueName.ToUpper = MyUniqueName Then
                            MyObject = New ParserObject(MyDimension)
                            Exit For
                        End If
                        For Each MyHierarchy As Server.Heirarchy In MyDimension.Heirarchies
                            If MyType = ParserObjectEnum.Hierarchy.ToString AndAlso MyHierarchy.UniqueName.ToUpper = MyUniqueName Then
                                If MyIncluded <> "" Then MyHierarchy.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                                MyObject = New ParserObject(MyHierarchy)
                                Exit For
                            End If
                            If MyType = ParserObjectEnum.Level.ToString Then
                                For Each MyLevel As Server.Level In MyHierarchy.Levels
                                    If MyLevel.UniqueName.ToUpper = MyUniqueName Then
                                        If MyIncluded <> "" Then MyLevel.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                                        MyObject = New ParserObject(MyLevel)
                                        Exit For
                                    End If
                                Next
                            End If
                            If MyObject IsNot Nothing Then Exit For
                        Next
                        If MyObject IsNot Nothing Then Exit For
                    Next
            End Select

            Return MyObject
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
