Imports System.Xml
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
                    ' A calculated member made in a list (AddRowMembers writes its Math fields): on
                    ' its base member, after the parent chain, with the fields its WITH MEMBER reads.
                    ' An entry of another option (a member's Last Child, Children, Descendants from
                    ' the list menus) stands on the member its UniqueName names, with the option its
                    ' Direction names and the level of its DescendantLevel element.
                    Dim MyCPOption As CPMember.CPOption = CType([Enum].Parse(GetType(CPMember.CPOption), MyElement.GetAttribute("Direction")), CPMember.CPOption)
                    Dim MyBaseMember As Server.Member = Cube.MemberFromUniqueName(MyElement.GetAttribute(If(MyCPOption = CPMember.CPOption.CPOption_Math, "MathBaseMemberUniqueName", "UniqueName")))
                    If MyBaseMember Is Nothing Then Return Nothing
                    Dim MyCPMember As CPMember = GetParentCPMember(MyBaseMember, MyElement(CP_PARENT_MEMBERS))
                    MyCPMember = If(MyCPMember Is Nothing, New CPMember(MyBaseMember), New CPMember(MyBaseMember, MyCPMember))
                    MyCPMember.CPMemberOption = MyCPOption
                    If MyElement("DescendantLevel") IsNot Nothing Then MyCPMember.DescendantLevel = Cube.LevelFromUniqueName(MyElement("DescendantLevel").GetAttribute("name"))
                    For Each MyAttribute As XmlAttribute In MyElement.Attributes
                        If MyAttribute.Name.StartsWith("Math") Then CallByName(MyCPMember, MyAttribute.Name, CallType.Let, MyAttribute.Value)
                    Next
                    If MyIncluded <> "" Then MyCPMember.IsIncluded = XmlConvert.ToBoolean(MyIncluded)
                    MyObject = New ParserObject(MyCPMember)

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
