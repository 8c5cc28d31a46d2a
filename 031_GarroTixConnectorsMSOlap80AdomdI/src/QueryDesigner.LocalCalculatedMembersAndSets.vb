' Rebuilds designer-local calculated members and sets from saved XML elements, resolving each
' against the current Cube's dimensions, hierarchies and levels and wrapping the result in a
' ParserObject. Members come in two attribute layouts, told apart by where a non-empty
' MdxExpression attribute sits: at index 7 most attributes are read by name, at index 8 they are
' read by position, and anything else is handed to GetMember. Both methods return Nothing when the
' structural lookup fails or when a conversion throws, and a thrown error is passed to
' GetErrorMessage.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization


#Region "Public Methods"




#Region "Serialization"


#Region "Deserialization"

    ''' <summary>
    ''' Regardless of layout, attributes 1, 2 and 3 must hold the dimension, hierarchy and level
    ''' unique names, compared case-insensitively against the Cube.
    ''' </summary>
    Public Function LocalCalculatedMemberFromXmlElement(ByVal myelement As XmlElement, Optional ByVal Source As String = "") As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
        Dim ishe As Boolean = False
        Dim dim1 As Server.Dimension = Nothing
        Dim he As Server.Heirarchy = Nothing
        Dim lv As Server.Level = Nothing
        Dim mm As Server.Member = Nothing
        Dim po As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = Nothing
        ' Integer flag used as a Boolean in the If tests below, so any nonzero value counts as
        ' true.
        Dim isexpression As Integer
        ' AndAlso short-circuits, so Item(7) is only read when at least eight attributes exist.
        If myelement.Attributes.Count > 7 AndAlso myelement.Attributes.Item(7).Name = "MdxExpression" AndAlso myelement.Attributes.Item(7).InnerText <> "" Then
            isexpression = 1
        Else
            isexpression = 0
        End If
        If isexpression Then
            For Each dim1 In Cube.Dimensions
                If dim1.UniqueName.ToUpper = myelement.Attributes.Item(1).InnerText.ToUpper Then
                    ' A matching dimension with no hierarchies does not end the search, so a later
                    ' dimension with the same unique name can still match.
                    If dim1.Heirarchies.Count > 0 Then

                        For Each he In dim1.Heirarchies
                            If he.UniqueName.ToUpper = myelement.Attributes.Item(2).InnerText.ToUpper Then

                                For Each lv In he.Levels
                                    If lv.UniqueName.ToUpper = myelement.Attributes.Item(3).InnerText.ToUpper Then
                                        ' After Exit For, lv keeps the matched level, which the
                                        ' member is built on below; ishe is set only when all
                                        ' three names matched.
                                        ishe = True
                                        Exit For
                                    End If
                                Next
                                Exit For
                            End If
                        Next

                        ' The search stops at the first matching dimension that has hierarchies,
                        ' even if no hierarchy or level matched there, leaving ishe False and the
                        ' result Nothing.
                        Exit For
                    End If

                End If
            Next

            If ishe Then
                ' Placeholder member on the matched level, used only if the Cube has no member
                ' with the saved unique name.
                Dim tmpmm2 As New Server.Member(lv)
                Dim uniquename As String = ""
                Dim node As XmlNode
                ' Found by attribute name rather than position; stays empty if no UniqueName
                ' attribute exists.
                For Each node In myelement.Attributes
                    If node.Name = "UniqueName" Then
                        uniquename = node.InnerText
                    End If
                Next

                tmpmm2.UniqueName = uniquename
                mm = Cube.MemberFromUniqueName(uniquename)
                Dim calcmember1 As Server.LocalCalculatedMember

                ' An existing Cube member takes precedence over the placeholder as the base of the
                ' calculated member.
                If mm Is Nothing Then
                    calcmember1 = New Server.LocalCalculatedMember(tmpmm2)
                Else

                    calcmember1 = New Server.LocalCalculatedMember(mm)
                End If

                ' CInt and CBool throw on malformed LevelDepth, IsIncluded or IsVisible text,
                ' which lands in the Catch and leaves po as Nothing.
                Try
                    For Each node1 As XmlNode In myelement.Attributes

                        If node1.Name = "DimensionUniqueName" Then
                            calcmember1.Dimension.UniqueName = node1.InnerText
                        ElseIf node1.Name = "HeirarchyUniqueName" Then
                            calcmember1.Heirarchy.UniqueName = node1.InnerText
                        ElseIf node1.Name = "LevelUniqueName" Then
                            calcmember1.Level.UniqueName = node1.InnerText
                        ElseIf node1.Name = "LevelDepth" Then
                            calcmember1.Level.Depth = CInt(node1.InnerText)
                        ElseIf node1.Name = "IsIncluded" Then
                            calcmember1.IsIncluded = CBool(node1.InnerText)
                        ElseIf node1.Name = "IsVisible" Then
                            calcmember1.IsVisible = CBool(node1.InnerText)

                        ElseIf node1.Name = "MdxExpression" Then
                            calcmember1.Expression = node1.InnerText
                        ElseIf node1.Name = "UniqueName" Then
                            calcmember1.UniqueName = node1.InnerText

                        ElseIf node1.Name = "Name" Then
                            ' Name attribute supplies both Caption and Name; attributes not listed
                            ' here are ignored.
                            calcmember1.Caption = node1.InnerText
                            calcmember1.Name = node1.InnerText

                        End If


                    Next


                    ' Flag set after all attributes so the object is marked designer-local before
                    ' being wrapped.
                    calcmember1.IsItDesignerLocalObject = True
                    po = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(calcmember1)

                Catch ex As Exception
                    ' Source is upper-cased and tagged "Designer/LCM" for the error report; the
                    ' function still returns Nothing.
                    GetErrorMessage(ex, "Designer/LCM", Source.ToUpper)
                End Try
            End If
        Else

            ' Second layout: needs at least nine attributes with a non-empty MdxExpression at
            ' index 8.
            If myelement.Attributes.Count > 8 AndAlso myelement.Attributes.Item(8).Name = "MdxExpression" AndAlso myelement.Attributes.Item(8).InnerText <> "" Then
                isexpression = 1
            Else
                isexpression = 0
            End If
            If isexpression Then
                For Each dim1 In Cube.Dimensions
                    If dim1.UniqueName.ToUpper = myelement.Attributes.Item(1).InnerText.ToUpper Then
                        If dim1.Heirarchies.Count > 0 Then

                            For Each he In dim1.Heirarchies
                                If he.UniqueName.ToUpper = myelement.Attributes.Item(2).InnerText.ToUpper Then

                                    For Each lv In he.Levels
                                        If lv.UniqueName.ToUpper = myelement.Attributes.Item(3).InnerText.ToUpper Then
                                            ishe = True
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next

                            Exit For
                        End If

                    End If
                Next

                If ishe Then
                    Dim calcmember2 As New Server.Member(lv)
                    ' In this layout index 7 holds the unique name of the base member looked up in
                    ' the Cube.
                    calcmember2.UniqueName = myelement.Attributes.Item(7).InnerText
                    mm = Cube.MemberFromUniqueName(myelement.Attributes.Item(7).InnerText)
                    ' Same preference as the first layout: the existing Cube member if found, else
                    ' the placeholder on the matched level.
                    Dim calcmember1 As New Server.LocalCalculatedMember(If(mm Is Nothing, calcmember2, mm))

                    Try
                        calcmember1.Dimension.UniqueName = myelement.Attributes.Item(1).InnerText
                        calcmember1.Heirarchy.UniqueName = myelement.Attributes.Item(2).InnerText
                        calcmember1.Level.UniqueName = myelement.Attributes.Item(3).InnerText
                        ' Positional reads: index 4 depth, 5 own unique name, 6 expression, 8
                        ' caption; a non-numeric depth throws into the Catch.
                        calcmember1.Level.Depth = CInt(myelement.Attributes.Item(4).Value)

                        calcmember1.IsItDesignerLocalObject = True

                        calcmember1.UniqueName = myelement.Attributes.Item(5).InnerText

                        ' Caption and Name both come from index 8, the attribute named
                        ' MdxExpression in this layout.
                        calcmember1.Caption = myelement.Attributes.Item(8).InnerText
                        calcmember1.Name = calcmember1.Caption


                        calcmember1.Expression = myelement.Attributes.Item(6).InnerText
                        po = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(calcmember1)
                    Catch ex As Exception
                        GetErrorMessage(ex, "Designer/LCM", Source.ToUpper)
                    End Try

                End If

            Else
                ' Neither layout matched, so resolution is delegated to GetMember with the whole
                ' element.
                po = GetMember(myelement)

            End If
        End If
        Return po
    End Function

    ''' <summary>
    ''' Unlike members, a set only needs attributes 1 and 2 to match a dimension and hierarchy; no
    ''' level is resolved.
    ''' </summary>
    Public Function LocalCalculatedSetFromXmlElement(ByVal myelement As XmlElement, Optional ByVal Source As String = "") As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject
        Dim ishe As Boolean = False
        Dim dim1 As Server.Dimension = Nothing
        Dim he As Server.Heirarchy = Nothing
        Dim lv As Server.Level = Nothing
        Dim mm As Server.Member = Nothing
        Dim po As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = Nothing

        For Each dim1 In Cube.Dimensions
            If dim1.UniqueName.ToUpper = myelement.Attributes.Item(1).InnerText.ToUpper Then
                If dim1.Heirarchies.Count > 0 Then

                    For Each he In dim1.Heirarchies
                        If he.UniqueName.ToUpper = myelement.Attributes.Item(2).InnerText.ToUpper Then
                            ' After Exit For, he keeps the matched hierarchy, which the set is
                            ' built on.
                            ishe = True

                            Exit For
                        End If
                    Next

                    ' As with members, only the first matching dimension with hierarchies is
                    ' searched.
                    Exit For
                End If

            End If
        Next

        If ishe Then
            ' The set is constructed over the matched hierarchy; the attribute loop may then
            ' overwrite the dimension and hierarchy unique names.
            Dim calcmember1 As New Server.LocalCalculatedSet(he)
            Try
                For Each node1 As XmlNode In myelement.Attributes

                    If node1.Name = "DimensionUniqueName" Then
                        calcmember1.Dimension.UniqueName = node1.InnerText
                    ElseIf node1.Name = "HeirarchyUniqueName" Then
                        calcmember1.Heirarchy.UniqueName = node1.InnerText
                    ElseIf node1.Name = "LevelUniqueName" Then
                    ElseIf node1.Name = "LevelDepth" Then
                    ElseIf node1.Name = "IsIncluded" Then
                        calcmember1.IsIncluded = CBool(node1.InnerText)
                    ElseIf node1.Name = "IsVisible" Then
                        calcmember1.IsVisible = CBool(node1.InnerText)

                    ElseIf node1.Name = "MdxExpression" Then
                        calcmember1.Expression = node1.InnerText
                    ElseIf node1.Name = "UniqueName" Then
                        calcmember1.UniqueName = node1.InnerText

                    End If


                Next

                ' Caption is the unique name with square brackets stripped while escaped "]]"
                ' pairs survive via a temporary token, e.g. "[Sales]]Set]" becomes
                ' "[SalesCP1H2345Set]", then "SalesCP1H2345Set", then "Sales]]Set".
                calcmember1.Caption = calcmember1.UniqueName
                calcmember1.Caption = Replace(calcmember1.Caption, "]]", "CP1H2345")
                calcmember1.Caption = Replace(calcmember1.Caption, "]", "")
                calcmember1.Caption = Replace(calcmember1.Caption, "[", "")
                calcmember1.Caption = Replace(calcmember1.Caption, "CP1H2345", "]]")
                calcmember1.Name = calcmember1.Caption

                calcmember1.IsItDesignerLocalObject = True
                po = New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(calcmember1)

            Catch ex As Exception
                ' Unlike the member method, Source is passed here without upper-casing, under the
                ' tag "Designer/LCS".
                GetErrorMessage(ex, "Designer/LCS", Source)
            End Try
        End If


        ' Nothing when no dimension and hierarchy matched or when an attribute conversion threw.
        Return po
    End Function

#End Region
#End Region

#End Region

End Class
