' Turns the row-axis part of a saved query definition (XML held in mvarItemRowAxis) into a tree of
' hierarchies, levels and members for the static report panel. A first pass over the row axis
' finds the QueryAxisMembers list and the QueryAxisHeirarchies reference list; the latter goes
' through GetTempHierarchies. Each complete QueryAxisMember is then filed under its hierarchy
' (keyed by unique name) and level, and the member is stored on the hierarchy. A last pass fills
' missing upper levels from the reference list, orders levels and members, and flags one measures
' hierarchy. mvarItemRowAxis must be set before the call; mvarIsFullViewAvailable may be cleared
' as a side effect.
Imports System.Xml

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Licensing

Partial Public Class QueryStaticReportPanel
  Inherits BaseObject
  Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle

#Region "Constants"
#End Region

#Region "Class Variables"

#End Region

  '''<summary>
  '''i.e. The Heirarchies Object tha represents the table structure for the upper left corner of the bucket 
  '''that will become the table structure inside the bucket
  '''</summary>
  Public Function GetRowHeirarchies(Optional ByRef MyMeasureStatus As Boolean = False) As QueryStaticReportHeirarchies

    ' ********************************
    ' Retrieve Query DefinitionDocument 
    ' ********************************
    If QueryStaticReport.QueryDocument Is Nothing Then
      ' Normally returns Nothing but
      ' this module is not responsible for code environment. This is the final point.
      Return New QueryStaticReportHeirarchies
    End If

    ' Every early exit returns a new collection instead of Nothing, so callers never receive
    ' Nothing from this function.
    If mvarItemRowAxis Is Nothing Then
      Return New QueryStaticReportHeirarchies
    ElseIf mvarItemRowAxis.Name.Equals("QueryRowAxis") = False Then
      Return New QueryStaticReportHeirarchies
    ElseIf mvarItemRowAxis.ChildNodes Is Nothing Then
      Return New QueryStaticReportHeirarchies
    ElseIf mvarItemRowAxis.ChildNodes.Count <= 0 Then
      Return New QueryStaticReportHeirarchies
    End If

    Dim myQueryAxisMembers As System.Xml.XmlElement = Nothing
    Dim myQueryAxisHeirarchies As QueryStaticReportHeirarchies = Nothing
    ' The loop variable is typed XmlElement, so every child node must be an element. If
    ' QueryAxisMembers or QueryAxisHeirarchies appears more than once, the last one wins.
    For Each myItem As System.Xml.XmlElement In mvarItemRowAxis.ChildNodes
      Select Case myItem.Name
        Case "QueryAxisMembers"
          myQueryAxisMembers = myItem
        Case "QueryAxisHeirarchies"
          Dim myTempHeirarchiesNode As System.Xml.XmlElement = DirectCast(myItem, System.Xml.XmlElement)
          ' The reference hierarchies read here are used only later, to supply levels above the
          ' deepest level that members actually use. If no such element exists this stays Nothing
          ' and gap filling is skipped.
          myQueryAxisHeirarchies = GetTempHierarchies(myTempHeirarchiesNode)
      End Select
    Next

    ' Without a member list the result is empty, even when reference hierarchies were read.
    If myQueryAxisMembers Is Nothing Then
      Return New QueryStaticReportHeirarchies
    ElseIf myQueryAxisMembers.ChildNodes Is Nothing Then
      Return New QueryStaticReportHeirarchies
    ElseIf myQueryAxisMembers.ChildNodes.Count <= 0 Then
      Return New QueryStaticReportHeirarchies
    End If

    Dim myRSC As Integer
    ' These two are declared outside the member loop, so a member whose XML has no MPNUM or MPUN
    ' element inherits the values of the previous member.
    Dim myTempMPUN As String = "" 'Member Property Unique Names, delimited by ||||||||
    Dim myTempMPNUM As Integer = 0
    ' ************************************************************
    ' Create collection of Temp Hierarchy objects (each with unique 
    ' level collections added)
    ' ************************************************************
    Dim myTempHierarchies As New QueryStaticReportHeirarchies
    For Each myItem As System.Xml.XmlElement In myQueryAxisMembers.ChildNodes

      ' Children with any other name are ignored.
      If myItem.Name.Equals("QueryAxisMember") Then

        ' ------------------------------------------
        ' Get Row And Column
        ' ------------------------------------------
        Dim myRow As Integer = 0
        ' Row and Column default to 0 and stay 0 when the attribute is blank or not numeric.
        Dim myColumn As Integer = 0
        If myItem.Attributes.Count > 0 Then
          For Each myAttribute As System.Xml.XmlAttribute In myItem.Attributes
            Select Case myAttribute.Name
              Case "Row"
                If myAttribute.Value Is Nothing Then
                  myRow = 0
                ElseIf myAttribute.Value.Trim = "" Then
                  myRow = 0
                ElseIf IsNumeric(myAttribute.Value) Then
                  myRow = XmlConvert.ToInt32(myAttribute.Value)
                End If
              Case "Column"
                If myAttribute.Value Is Nothing Then
                  myColumn = 0
                ElseIf myAttribute.Value.Trim = "" Then
                  myColumn = 0
                ElseIf IsNumeric(myAttribute.Value) Then
                  myColumn = XmlConvert.ToInt32(myAttribute.Value)
                End If
            End Select
          Next
        End If

        If myItem.ChildNodes.Count > 0 Then
          ' ---------------------------------------------
          ' Gather Dimension, Heirarchy and Member Names
          ' ---------------------------------------------
          Dim myDimensionName As String = ""
          Dim myHeirarchyName As String = ""
          Dim myDimensionUniqueName As String = ""
          Dim myHeirarchyUniqueName As String = ""
          Dim myTempLevelUniqueName As String = ""
          Dim myTempLevelDepth As Integer = -1
          Dim myTempLevelCaption As String = ""
          Dim myTempMemberUniqueName As String = ""
          Dim myTempMemberCaption As String = ""
          Dim myTempMemberFullName As String = ""
          ' Each field is read only when its first child is a CDATA section. Plain text content,
          ' or a missing element, leaves the default (empty string, -1 depth). Unknown element
          ' names are ignored.
          For Each myItemEL As System.Xml.XmlElement In myItem.ChildNodes
            Select Case myItemEL.Name
              Case "DimensionName"
                If myItemEL.ChildNodes Is Nothing Then
                  myDimensionName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myDimensionName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myDimensionName = myData.Value
                End If
              Case "DimensionUniqueName"
                If myItemEL.ChildNodes Is Nothing Then
                  myDimensionUniqueName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myDimensionUniqueName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myDimensionUniqueName = myData.Value
                End If
              Case "HeirarchyName"
                If myItemEL.ChildNodes Is Nothing Then
                  myHeirarchyName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myHeirarchyName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myHeirarchyName = myData.Value
                End If
              Case "HeirarchyUniqueName"
                If myItemEL.ChildNodes Is Nothing Then
                  myHeirarchyUniqueName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myHeirarchyUniqueName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myHeirarchyUniqueName = myData.Value
                End If
              Case "LevelUniqueName"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempLevelUniqueName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempLevelUniqueName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempLevelUniqueName = myData.Value
                End If
              Case "LevelCaption"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempLevelCaption = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempLevelCaption = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempLevelCaption = myData.Value
                End If
              ' -1 marks an unknown depth. A depth that cannot be parsed also ends as -1, which
              ' later makes the member incomplete.
              Case "LevelDepth"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempLevelDepth = -1
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempLevelDepth = -1
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  Try
                    myTempLevelDepth = XmlConvert.ToInt32(myData.Value)
                  Catch Ex As Exception
                    myTempLevelDepth = -1
                  End Try
                End If
              Case "MemberUniqueName"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempMemberUniqueName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempMemberUniqueName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempMemberUniqueName = myData.Value
                End If
              Case "MemberCaption"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempMemberCaption = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempMemberCaption = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempMemberCaption = myData.Value
                End If
              Case "MemberFullName"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempMemberFullName = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempMemberFullName = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempMemberFullName = myData.Value
                End If
              ' A parse failure keeps the prior value, which is 0 or the count carried over from
              ' an earlier member.
              Case "MPNUM"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempMPNUM = 0
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempMPNUM = 0
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  Try
                    myTempMPNUM = CType(myData.Value, Integer)
                  Catch Ex As Exception
                    'Skip
                  End Try
                End If
              Case "MPUN"
                If myItemEL.ChildNodes Is Nothing Then
                  myTempMPUN = ""
                ElseIf myItemEL.ChildNodes.Count <= 0 Then
                  myTempMPUN = ""
                ElseIf myItemEL.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                  Dim myData As System.Xml.XmlCDataSection = CType(myItemEL.ChildNodes(0), XmlCDataSection)
                  myTempMPUN = myData.Value
                End If
            End Select
          Next

          ' ---------------------------------
          ' Create Hierarchie within collection of TempHierarchies
          ' ---------------------------------
          Dim myHas_Required_Data_Items As Boolean = True
          If myHeirarchyName = "" Then myHas_Required_Data_Items = False
          If myDimensionUniqueName = "" Then myHas_Required_Data_Items = False
          If myDimensionName = "" Then myHas_Required_Data_Items = False
          If myHeirarchyUniqueName = "" Then myHas_Required_Data_Items = False
          If myTempLevelUniqueName = "" Then myHas_Required_Data_Items = False
          If myTempLevelDepth = -1 Then myHas_Required_Data_Items = False
          If myTempLevelCaption = "" Then myHas_Required_Data_Items = False
          If myTempMemberCaption = "" Then myHas_Required_Data_Items = False
          If myTempMemberUniqueName = "" Then myHas_Required_Data_Items = False
          If myTempMemberFullName = "" Then myHas_Required_Data_Items = False
          ' This check runs even for incomplete members. Once any member's full name is "*" the
          ' flag stays False; nothing here sets it back to True.
          If mvarIsFullViewAvailable = True Then
            If myTempMemberFullName = "*" Then
              mvarIsFullViewAvailable = False
            End If
          End If
          If myHas_Required_Data_Items Then
            ' Hierarchies are looked up by unique name. Only the first member of a hierarchy
            ' decides its names and MemberPropertiesCount; later members' MPNUM values do not
            ' change the hierarchy.
            Dim myTempHierarchy As QueryStaticReportHierarchy = myTempHierarchies(myHeirarchyUniqueName)
            If myTempHierarchy Is Nothing Then
              myTempHierarchy = New QueryStaticReportHierarchy(myHeirarchyName, myHeirarchyUniqueName, myDimensionName, myDimensionUniqueName)
              myTempHierarchy.MemberPropertiesCount = myTempMPNUM
              myRSC = myTempHierarchies.Add(myTempHierarchy)
            End If

            If myTempHierarchy Is Nothing = False Then

              ' Levels are matched by hierarchy and level unique name. The first member seen at a
              ' level fixes that level's caption and depth.
              Dim myTempLevel As QueryStaticReportLevel = myTempHierarchy.QueryStaticReportLevels(myTempHierarchy.HierarchyUniqueName, myTempLevelUniqueName)
              If myTempLevel Is Nothing Then
                myTempLevel = New QueryStaticReportLevel(myTempHierarchy, myTempLevelUniqueName, myTempLevelCaption, CType(myTempLevelDepth, Integer))
                myRSC = myTempHierarchy.QueryStaticReportLevels.Add(myTempLevel)
              End If

              If myTempLevel Is Nothing = False Then

                ' A new member object is made for every QueryAxisMember element; no duplicate
                ' check happens here.
                Dim myMember As New QueryStaticReportMember(myTempLevel, myTempMemberUniqueName, myTempMemberCaption, myTempMemberFullName)
                myMember.TableAxisIndex = CType(TableAxisIndexEnum.Row, TableAxisIndexEnum)
                myMember.Row = myRow
                myMember.Column = myColumn
                myMember.Visible = True
                If myTempMPNUM > 0 Then
                  ' Property names are separated by eight pipe characters. For example,
                  ' "A||||||||B" gives two names, and "A||||||||" gives one because empty pieces
                  ' are skipped. MemberPropertiesCount comes from MPNUM, not from the number of
                  ' names, so the two can differ. When MPNUM is 0 the MPUN text is ignored.
                  Dim myProps As String() = Split(myTempMPUN, "||||||||")
                  If myProps.Length > 0 Then
                    myMember.MemberPropertiesCount = myTempMPNUM
                    For myPropIndex As Integer = 0 To myProps.Length - 1
                      If String.IsNullOrEmpty(myProps(myPropIndex)) = False Then
                        myMember.MemberProperties.Add(myProps(myPropIndex))
                      End If
                    Next
                  End If

                End If

                If myMember Is Nothing = False Then
                  'Add member to its Hierarchy (not the temp level)
                  myRSC = myTempHierarchy.QueryStaticReportMembers.Add(myMember, False)
                End If

              End If

            End If

          End If

        End If

      End If

    Next

    ' Count is 0 when no member had every required field, and a fresh collection is returned in
    ' that case.
    If myTempHierarchies Is Nothing Then
      Return New QueryStaticReportHeirarchies
    ElseIf myTempHierarchies.Count <= 0 Then
      Return New QueryStaticReportHeirarchies
    End If

    ' For each hierarchy, myDepth becomes the largest level depth used by its members, or -1 if it
    ' has no levels.
    For Each myTempHierarchy As QueryStaticReportHierarchy In myTempHierarchies
      Dim myDepth As Integer = -1
      If myTempHierarchy.QueryStaticReportLevels.Count > 0 Then
        For Each myTempLevel As QueryStaticReportLevel In myTempHierarchy.QueryStaticReportLevels
          If myTempLevel.LevelDepth > myDepth Then
            myDepth = myTempLevel.LevelDepth
          End If
        Next
      End If
      ' Gap filling only runs when members sit below depth 0. It also needs the matching reference
      ' hierarchy to have strictly more levels than myDepth, since positions 0 to myDepth are
      ' read. Example: members only at depth 2, with reference levels at positions 0 to 3 (count 4
      ' > 2). The loop then checks positions 0, 1 and 2 and adds the two upper levels it lacks,
      ' using their reference captions and depths. With exactly 3 reference levels nothing is
      ' added.
      If myDepth > 0 Then
        If myQueryAxisHeirarchies Is Nothing = False Then
          If myQueryAxisHeirarchies.Count > 0 Then
            If myQueryAxisHeirarchies(myTempHierarchy.HierarchyUniqueName) Is Nothing = False Then
              If myQueryAxisHeirarchies(myTempHierarchy.HierarchyUniqueName).QueryStaticReportLevels.Count > myDepth Then
                For myLevelDepth As Integer = 0 To myDepth
                  ' The reference level is taken by its position in the reference hierarchy's
                  ' level list.
                  Dim myLevelFromReport As QueryStaticReportLevel = myQueryAxisHeirarchies(myTempHierarchy.HierarchyUniqueName).QueryStaticReportLevels(myLevelDepth)
                  Dim myLevelFound As Boolean = False
                  For Each myLevel As QueryStaticReportLevel In myTempHierarchy.QueryStaticReportLevels
                    ' Levels are compared by unique name only, so a level already created from
                    ' member data is not added again.
                    If myLevel.LevelUniqueName.Equals(myLevelFromReport.LevelUniqueName) Then
                      myLevelFound = True
                      Exit For
                    End If
                  Next
                  If myLevelFound = False Then
                    Dim myNewLevel As New QueryStaticReportLevel(myTempHierarchy, myLevelFromReport.LevelUniqueName, myLevelFromReport.LevelCaption, myLevelFromReport.LevelDepth)
                    myRSC = myTempHierarchy.QueryStaticReportLevels.Add(myNewLevel)
                  End If
                Next
              End If
            End If
          End If
        End If
      End If

      ' Called after gap filling so that the added levels are included in the ordering.
      myTempHierarchy.ArrangeLevels()
      If myTempHierarchy.QueryStaticReportLevels.Count > 0 Then
        For Each myTempLevel As QueryStaticReportLevel In myTempHierarchy.QueryStaticReportLevels
          ' MyMeasureStatus is ByRef. Once it is True, whether passed in that way or set by an
          ' earlier hierarchy, no further hierarchy is flagged. At most one hierarchy per call
          ' gets IsMeasureHeirarchy, and the caller sees True on return if one was found.
          If MyMeasureStatus = False Then
            ' A level counts as the measures level if either its caption or its unique name
            ' matches the measures token.
            If myTempLevel.LevelCaption = TOKEN_MEASURES_LEVEL_CAPTION Or myTempLevel.LevelUniqueName = TOKEN_MEASURES_LEVEL_UNIQUE_NAME Then
              myTempHierarchy.IsMeasureHeirarchy = True
              MyMeasureStatus = True
            End If
          End If
          ' Members are stored on the hierarchy, not on a level, so each level is given the whole
          ' member list to arrange its own members from.
          myTempLevel.ArrangeMembers(myTempHierarchy.HierarchyUniqueName, myTempHierarchy.QueryStaticReportMembers)
        Next
      End If

    Next

    ' The collection returned here has at least one hierarchy, each with levels ordered and
    ' members arranged.
    Return myTempHierarchies
  End Function

End Class
