' Builds the column-axis hierarchy tree of a static report from the panel's stored query XML.
' GetColumnHeirarchies walks the "QueryColumnAxis" element and turns each complete
' "QueryAxisMember" record into a member, filed under a level, filed under a hierarchy.
' Hierarchies and levels are created the first time they are seen. It then fills level gaps from
' the axis's own hierarchy definition, which GetTempHierarchies reads. Last, it orders levels and
' members and flags a measures hierarchy. It reads mvarItemColumnAxis and can clear
' mvarIsFullViewAvailable as a side effect.
Imports GarroTix.Common.Logging
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Common.Licensing
Imports System.Math
Imports GarroTixAdomdServer2000
Imports GarroTixAdomdConstants
Imports GarroTix.MiniGraph
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml
Imports GarroTixInteropAdomdQueryContext
Imports GarroTixInteropAdomdParser
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTixCommonDefinitions
Imports GarroTixFileLibrary
Imports System.Windows.Forms

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle

#Region " private constants"
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' MyMeasureStatus is both input and output. If the caller passes True, no hierarchy in this
    ''' axis is flagged as the measures hierarchy. If it passes False, the flag goes on the first
    ''' hierarchy found with a measures level, and the argument comes back True.
    ''' </summary>
    Public Function GetColumnHeirarchies(Optional ByRef MyMeasureStatus As Boolean = False) As QueryStaticReportHeirarchies
        Dim myReturnCode As Integer
        Dim myMPNum As Integer = 0
        Dim myMembPropUnqName As String = ""
        Dim myMembPropCapt As String = ""
        ' Every early exit returns this empty collection rather than Nothing, so callers can
        ' always read Count.
        Dim myReturnHeirarchies As New QueryStaticReportHeirarchies

        ' All three guards must pass before any parsing. A missing document, no stored axis, or an
        ' element with another name (for example a row axis put in this field) gives an empty
        ' result.
        If QueryStaticReport.QueryDocument Is Nothing Then Return myReturnHeirarchies
        If mvarItemColumnAxis Is Nothing Then Return myReturnHeirarchies
        If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") = False Then Return myReturnHeirarchies

        If mvarItemColumnAxis.ChildNodes Is Nothing Then Return myReturnHeirarchies
        If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Return myReturnHeirarchies

        Dim myQueryAxisMembers As System.Xml.XmlElement = Nothing
        Dim myQueryAxisHierarchies As System.Xml.XmlElement = Nothing
        Dim myTempHierarchies As QueryStaticReportHeirarchies = Nothing

        ' Both children are located in one pass, in any order. If "QueryAxisHeirarchies" is
        ' absent, myTempHierarchies stays Nothing and the later level-filling step is skipped.
        For Each objXmlElement1 As System.Xml.XmlElement In mvarItemColumnAxis.ChildNodes
            Select Case objXmlElement1.Name
                Case "QueryAxisMembers"
                    myQueryAxisMembers = objXmlElement1
                Case "QueryAxisHeirarchies"
                    myQueryAxisHierarchies = objXmlElement1
                    myTempHierarchies = GetTempHierarchies(myQueryAxisHierarchies)
            End Select
        Next

        ' Without member records there is nothing to build, even when the hierarchy definition was
        ' found.
        If myQueryAxisMembers Is Nothing Then Return myReturnHeirarchies
        If myQueryAxisMembers.ChildNodes Is Nothing Then Return myReturnHeirarchies
        If myQueryAxisMembers.ChildNodes.Count <= 0 Then Return myReturnHeirarchies

        ' Children with any other name are ignored, so extra elements inside "QueryAxisMembers" do
        ' not disturb the result.
        For Each objXmlelement1 As System.Xml.XmlElement In myQueryAxisMembers.ChildNodes
            If objXmlelement1.Name.Equals("QueryAxisMember") Then
                ' Row and Column are reset for each member. A missing, blank or non-numeric
                ' attribute therefore leaves 0 instead of the previous member's value.
                Dim myRowIndex As Integer = 0
                Dim myColIndex As Integer = 0
                If objXmlelement1.Attributes.Count > 0 Then
                    For Each objxmlElement As System.Xml.XmlAttribute In objXmlelement1.Attributes
                        Select Case objxmlElement.Name
                            Case "Row"
                                If objxmlElement.Value Is Nothing Then
                                    myRowIndex = 0
                                ElseIf objxmlElement.Value.Trim = "" Then
                                    myRowIndex = 0
                                ElseIf IsNumeric(objxmlElement.Value) Then
                                    myRowIndex = XmlConvert.ToInt32(objxmlElement.Value)
                                End If
                            Case "Column"
                                If objxmlElement.Value Is Nothing Then
                                    myColIndex = 0
                                ElseIf objxmlElement.Value.Trim = "" Then
                                    myColIndex = 0
                                ElseIf IsNumeric(objxmlElement.Value) Then
                                    myColIndex = XmlConvert.ToInt32(objxmlElement.Value)
                                End If
                            Case Else
                        End Select
                    Next
                End If

                ' The fields below are declared inside this block, so each member starts from
                ' blank values. myMPNum and myMembPropUnqName are declared at function scope, so a
                ' member with no MPNUM or MPUN element keeps the values read for the member before
                ' it.
                If objXmlelement1.ChildNodes.Count > 0 Then
                    Dim myDimensionName As String = ""
                    Dim myHeirarchyUniqueName As String = ""
                    Dim myDimensionUniqueName As String = ""
                    Dim myHeirarchyName As String = ""

                    Dim myLevelUniqueName As String = ""
                    ' -1 means "no usable depth". The completeness check below rejects any member
                    ' whose depth was missing or did not parse.
                    Dim myLevelDepth As Integer = -1
                    Dim myLevelCaption As String = ""

                    Dim myMemberCaption As String = ""
                    Dim myMemberUniqueName As String = ""
                    Dim myMemberFullName As String = ""
                    ' Each field is read only when its first child node is a CDATA section. Plain
                    ' text content or an empty element leaves the field at its blank default.
                    For Each objXmlelement As System.Xml.XmlElement In objXmlelement1.ChildNodes
                        Select Case objXmlelement.Name
                            Case "DimensionName"
                                If objXmlelement.ChildNodes Is Nothing Then myDimensionName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myDimensionName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myDimensionName = myCdataSection.Value
                                End If
                            Case "DimensionUniqueName"
                                If objXmlelement.ChildNodes Is Nothing Then myDimensionUniqueName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myDimensionUniqueName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myDimensionUniqueName = myCdataSection.Value
                                End If
                            Case "HeirarchyName"
                                If objXmlelement.ChildNodes Is Nothing Then myHeirarchyName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myHeirarchyName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myHeirarchyName = myCdataSection.Value
                                End If
                            Case "HeirarchyUniqueName"
                                If objXmlelement.ChildNodes Is Nothing Then myHeirarchyUniqueName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myHeirarchyUniqueName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myHeirarchyUniqueName = myCdataSection.Value
                                End If
                            Case "LevelUniqueName"
                                If objXmlelement.ChildNodes Is Nothing Then myLevelUniqueName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myLevelUniqueName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myLevelUniqueName = myCdataSection.Value
                                End If
                            Case "LevelCaption"
                                If objXmlelement.ChildNodes Is Nothing Then myLevelCaption = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myLevelCaption = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myLevelCaption = myCdataSection.Value
                                End If
                            ' LevelDepth is the only field whose text is validated. A value such
                            ' as "abc" makes XmlConvert throw, the catch sets -1, and the member
                            ' is dropped.
                            Case "LevelDepth"
                                If objXmlelement.ChildNodes Is Nothing Then myLevelDepth = -1
                                If objXmlelement.ChildNodes.Count <= 0 Then myLevelDepth = -1
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    Try
                                        myLevelDepth = XmlConvert.ToInt32(myCdataSection.Value)
                                    Catch ex As Exception
                                        myLevelDepth = -1
                                    End Try
                                End If
                            Case "MemberUniqueName"
                                If objXmlelement.ChildNodes Is Nothing Then myMemberUniqueName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myMemberUniqueName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myMemberUniqueName = myCdataSection.Value
                                End If
                            Case "MemberCaption"
                                If objXmlelement.ChildNodes Is Nothing Then myMemberCaption = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myMemberCaption = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myMemberCaption = myCdataSection.Value
                                End If
                            Case "MemberFullName"
                                If objXmlelement.ChildNodes Is Nothing Then myMemberFullName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myMemberFullName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myMemberFullName = myCdataSection.Value
                                End If
                            ' A failed CInt leaves myMPNum at whatever value it held before, which
                            ' is 0 or the previous member's count.
                            Case "MPNUM"
                                If objXmlelement.ChildNodes Is Nothing Then myMPNum = 0
                                If objXmlelement.ChildNodes.Count <= 0 Then myMPNum = 0
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    Try
                                        myMPNum = CInt(myCdataSection.Value)
                                    Catch ex As Exception

                                    End Try
                                End If
                            ' MPUN holds all member-property unique names in one string. They are
                            ' split apart further down, and only when MPNUM is above zero.
                            Case "MPUN"
                                If objXmlelement.ChildNodes Is Nothing Then myMembPropUnqName = ""
                                If objXmlelement.ChildNodes.Count <= 0 Then myMembPropUnqName = ""
                                If objXmlelement.ChildNodes.Count > 0 AndAlso objXmlelement.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                    Dim myCdataSection As System.Xml.XmlCDataSection = CType(objXmlelement.ChildNodes(0), System.Xml.XmlCDataSection)
                                    myMembPropUnqName = myCdataSection.Value
                                End If
                            Case Else

                        End Select
                    Next

                    ' store the info in the return object
                    Dim myDataOK As Boolean = True
                    ' A member is used only when all ten fields are present and its depth parsed.
                    ' One blank field, for example an empty MemberCaption, skips the record
                    ' without any error.
                    If myHeirarchyName = "" Then myDataOK = False
                    If myDimensionUniqueName = "" Then myDataOK = False
                    If myDimensionName = "" Then myDataOK = False
                    If myHeirarchyUniqueName = "" Then myDataOK = False
                    If myLevelUniqueName = "" Then myDataOK = False
                    If myLevelDepth = -1 Then myDataOK = False
                    If myLevelCaption = "" Then myDataOK = False
                    If myMemberCaption = "" Then myDataOK = False
                    If myMemberUniqueName = "" Then myDataOK = False
                    If myMemberFullName = "" Then myDataOK = False

                    ' This test runs before the completeness check, so a "*" full name turns full
                    ' view off even for a record that is then skipped. Once False, the flag is
                    ' never set back to True here.
                    If mvarIsFullViewAvailable Then
                        If myMemberFullName = "*" Then mvarIsFullViewAvailable = False
                    End If

                    If myDataOK = True Then
                        Dim myNewHeirarchy As QueryStaticReportHierarchy
                        ' Hierarchies are keyed by unique name, so members that share a hierarchy
                        ' unique name end up in one hierarchy. Its MemberPropertiesCount comes
                        ' from the first member that creates it.
                        myNewHeirarchy = myReturnHeirarchies(myHeirarchyUniqueName)
                        If (myNewHeirarchy Is Nothing) Then
                            myNewHeirarchy = New QueryStaticReportHierarchy(myHeirarchyName, myHeirarchyUniqueName, myDimensionName, myDimensionUniqueName)
                            myNewHeirarchy.MemberPropertiesCount = myMPNum
                            myReturnCode = myReturnHeirarchies.Add(myNewHeirarchy)
                        End If

                        If myNewHeirarchy Is Nothing = False Then
                            Dim myNewLevel As QueryStaticReportLevel
                            ' Levels are looked up by hierarchy and level unique name. The caption
                            ' and depth stored are the ones from the first member that creates the
                            ' level.
                            myNewLevel = myNewHeirarchy.QueryStaticReportLevels(myNewHeirarchy.HierarchyUniqueName, myLevelUniqueName)
                            If myNewLevel Is Nothing Then
                                myNewLevel = New QueryStaticReportLevel(myNewHeirarchy, myLevelUniqueName, myLevelCaption, myLevelDepth)
                                myReturnCode = myNewHeirarchy.QueryStaticReportLevels.Add(myNewLevel)
                            End If

                            If Not myNewLevel Is Nothing Then
                                Dim myNewMember As QueryStaticReportMember
                                ' Every record makes a new member object, even if an identical one
                                ' was already added. Row and Column keep its cell position in the
                                ' column header grid.
                                myNewMember = New QueryStaticReportMember(myNewLevel, myMemberUniqueName, myMemberCaption, myMemberFullName)
                                myNewMember.TableAxisIndex = TableAxisIndexEnum.ColumnAxis
                                myNewMember.Row = myRowIndex
                                myNewMember.Column = myColIndex
                                myNewMember.Visible = True

                                If myMPNum > 0 Then
                                    ' The names are separated by eight pipe characters. For
                                    ' example, "A||||||||B" gives the two names A and B.
                                    Dim myMemberPropertiesArray() As String = Split(myMembPropUnqName, "||||||||")
                                    If myMemberPropertiesArray.Length > 0 Then
                                        myNewMember.MemberPropertiesCount = myMPNum
                                        For i As Integer = 0 To myMemberPropertiesArray.Length - 1 Step 1
                                            ' Empty pieces are skipped. The member's
                                            ' MemberPropertiesCount still comes from MPNUM, so it
                                            ' can be larger than the number of names actually
                                            ' stored.
                                            If String.IsNullOrEmpty(myMemberPropertiesArray(i)) = False Then
                                                myNewMember.MemberProperties.Add(myMemberPropertiesArray(i))
                                            End If
                                        Next i
                                    End If
                                End If

                                If myNewMember Is Nothing = False Then
                                    ' Members are stored on the hierarchy, not on the level. Each
                                    ' level later picks out its own members from this shared
                                    ' collection.
                                    myReturnCode = myNewHeirarchy.QueryStaticReportMembers.Add(myNewMember, False)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' From here on, each hierarchy that has at least one member is finished off. No hierarchy
        ' is created without a member, so none has zero levels.
        If myReturnHeirarchies Is Nothing Then Return myReturnHeirarchies
        If myReturnHeirarchies.Count <= 0 Then Return myReturnHeirarchies

        For Each objhierarchy As QueryStaticReportHierarchy In myReturnHeirarchies
            ' The deepest depth among the levels this axis actually uses. It decides how far down
            ' the definition's levels are copied in.
            Dim myMaxLevelDepth As Integer = -1
            If objhierarchy.QueryStaticReportLevels.Count > 0 Then
                For Each objLevel As QueryStaticReportLevel In objhierarchy.QueryStaticReportLevels
                    If objLevel.LevelDepth > myMaxLevelDepth Then myMaxLevelDepth = objLevel.LevelDepth
                Next
            End If

            ' A hierarchy whose deepest level is at depth 0 has no levels above it that could be
            ' missing, so the fill is skipped.
            If myMaxLevelDepth > 0 Then
                If myTempHierarchies Is Nothing = False Then

                    If myTempHierarchies.Count > 0 Then
                        If myTempHierarchies(objhierarchy.HierarchyUniqueName) Is Nothing = False Then
                            ' The fill runs only when the axis definition for this hierarchy has
                            ' a level at every position up to the deepest depth used.
                            If myTempHierarchies(objhierarchy.HierarchyUniqueName).QueryStaticReportLevels.Count > myMaxLevelDepth Then
                                Dim myTempLevel As QueryStaticReportLevel
                                ' For example, suppose the members use depths 0 and 2 and the
                                ' definition holds 3 levels. Then positions 0, 1 and 2 are
                                ' checked, and only the definition's level at position 1 is added,
                                ' because it matches no existing level unique name.
                                For myCount As Integer = 0 To myMaxLevelDepth Step 1
                                    myTempLevel = myTempHierarchies(objhierarchy.HierarchyUniqueName).QueryStaticReportLevels(myCount)
                                    Dim myDataOk As Boolean = False
                                    For Each objLevel As QueryStaticReportLevel In objhierarchy.QueryStaticReportLevels
                                        If objLevel.LevelUniqueName.Equals(myTempLevel.LevelUniqueName) Then
                                            myDataOk = True
                                            Exit For
                                        End If
                                    Next
                                    ' A level is matched by its unique name, not by its depth. A
                                    ' definition level is added only when no existing level
                                    ' carries the same unique name.
                                    If myDataOk = False Then
                                        Dim myNewLevel As QueryStaticReportLevel
                                        ' An added level takes its caption and depth from the
                                        ' definition and has no members of its own. It only fills
                                        ' the gap so that the intermediate level is present in the
                                        ' hierarchy.
                                        myNewLevel = New QueryStaticReportLevel(objhierarchy, myTempLevel.LevelUniqueName, myTempLevel.LevelCaption, myTempLevel.LevelDepth)
                                        myReturnCode = objhierarchy.QueryStaticReportLevels.Add(myNewLevel)
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            ' Levels are ordered after the gaps are filled, so added levels take their place among
            ' the original ones.
            objhierarchy.ArrangeLevels()

            If objhierarchy.QueryStaticReportLevels.Count > 0 Then
                For Each objLevel As QueryStaticReportLevel In objhierarchy.QueryStaticReportLevels
                    ' The check is skipped once MyMeasureStatus is True. At most one hierarchy is
                    ' flagged per call, and none at all when the caller passed True.
                    If MyMeasureStatus = False Then
                        ' A level counts as measures when either its caption or its unique name
                        ' matches the measures token, so one of the two is enough.
                        If objLevel.LevelCaption = TOKEN_MEASURES_LEVEL_CAPTION Or objLevel.LevelUniqueName = TOKEN_MEASURES_LEVEL_UNIQUE_NAME Then
                            objhierarchy.IsMeasureHeirarchy = True
                            MyMeasureStatus = True
                        End If
                    End If
                    ' Each level receives the hierarchy unique name and the hierarchy's full
                    ' member collection. Levels filled in above are arranged as well.
                    objLevel.ArrangeMembers(objhierarchy.HierarchyUniqueName, objhierarchy.QueryStaticReportMembers)
                Next
            End If
        Next
        ' The collection is returned with levels arranged and measures flagged. MyMeasureStatus
        ' tells the caller whether a measures hierarchy has been seen.
        Return myReturnHeirarchies
    End Function

#End Region

End Class
