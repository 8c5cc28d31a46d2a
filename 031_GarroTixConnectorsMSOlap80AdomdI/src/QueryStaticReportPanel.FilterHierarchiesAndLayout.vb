' Rebuilds the filter-axis hierarchies, levels and members saved in the static report's XML, and
' exposes the panel's measure and layout settings, each stored as a "value" attribute on its own
' element. GetFilterHeirarchies makes two passes over the QueryFilterAxis element. The first turns
' each complete QueryAxisMember into a member under its level and hierarchy. The second fills
' level gaps from the QueryAxisHeirarchies reference set, then arranges each hierarchy's levels
' and members. The property getters fall back to 0, False or "" when an element or attribute is
' missing or unreadable, and each setter writes its attribute and saves the whole document
' straight away.
Option Explicit On
Option Compare Binary
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports GarroTix.Common.Licensing.License
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Output


Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle, IQueryGraphStyle

#Region "Constants"
#End Region

#Region "Member Variables"

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the filter hierarchies as a collection keyed by hierarchy unique name.
    ''' MyMeasureStatus is passed ByRef: once it is True, no further hierarchy is flagged as the
    ''' measures hierarchy. It is set to True when one is found, so the caller can see that result.
    ''' A caller that passes True in prevents any flagging.
    ''' </summary>
    Public Function GetFilterHeirarchies(Optional ByRef MyMeasureStatus As Boolean = False) As QueryStaticReportHeirarchies


        '------------------------------------------------------
        'Gets all the filter heirarchies available to the 
        'static report template.
        '------------------------------------------------------

        If Me.QueryStaticReport.QueryDocument Is Nothing Then
            ' Each guard returns a fresh empty collection rather than Nothing, so callers can
            ' always iterate the result. Parsing goes ahead only when the document is loaded and
            ' the filter axis is an element named QueryFilterAxis with at least one child.
            Return New QueryStaticReportHeirarchies
        ElseIf mvarItemFilterAxis Is Nothing Then
            Return New QueryStaticReportHeirarchies
        ElseIf Not mvarItemFilterAxis.Name.Equals("QueryFilterAxis") Then
            Return New QueryStaticReportHeirarchies
        ElseIf mvarItemFilterAxis.ChildNodes Is Nothing Then
            Return New QueryStaticReportHeirarchies
        ElseIf mvarItemFilterAxis.ChildNodes.Count <= 0 Then
            Return New QueryStaticReportHeirarchies
        Else
            Dim MyQueryAxisMembers As XmlElement = Nothing
            Dim MyQueryAxisHeirarchies As XmlElement = Nothing
            Dim MyTempHeirarchies As QueryStaticReportHeirarchies = Nothing

            Dim MyItem As XmlElement = Nothing
            Dim MyItem2 As XmlElement
            Dim I As Integer
            Dim MyResults As New QueryStaticReportHeirarchies
            Dim MyHeirarchy As QueryStaticReportHierarchy
            Dim MyHeirarchyName As String = ""
            Dim MyHeirarchyUniqueName As String = ""
            Dim MyLevel As QueryStaticReportLevel
            Dim MyLevelCaption As String = ""
            Dim MyLevelDepth As Integer = -1
            Dim MyLevelUniqueName As String = ""
            Dim MyDimension As String = ""
            Dim MyDimensionUniqueName As String = ""
            Dim MyMemberUniqueName As String = ""
            Dim MyMemberCaption As String = ""
            Dim MyMemberFullName As String = ""
            Dim MyItemCDataSection As System.Xml.XmlCDataSection
            Dim MyMember As QueryStaticReportMember
            Dim MySuccess As Boolean
            Dim MyItemAttribute As XmlAttribute
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Dim MyItemName As String
            Dim MyFound As Boolean
            Dim MyMaxLevels As Integer
            Dim MySortOrderLevel2 As QueryStaticReportLevel
            Dim MyLevelIndex As Integer

            ' Locates the two sections this method needs. If a section occurs more than once, the
            ' last occurrence wins.
            For Each MyItem In mvarItemFilterAxis.ChildNodes
                MyItemName = MyItem.Name
                If MyItemName = "QueryAxisMembers" Then
                    MyQueryAxisMembers = MyItem

                ElseIf MyItemName = "QueryAxisHeirarchies" Then
                    MyQueryAxisHeirarchies = MyItem
                    ' The reference hierarchies built here are not returned. The second pass uses
                    ' them only to supply levels that no saved member covers.
                    MyTempHeirarchies = GetTempHierarchies(MyQueryAxisHeirarchies)
                End If
            Next
            ' Without a QueryAxisMembers section that has children there is nothing to build, so
            ' the result is empty even if reference hierarchies exist.
            If MyQueryAxisMembers Is Nothing Then
                Return New QueryStaticReportHeirarchies
            End If
            If MyQueryAxisMembers.ChildNodes Is Nothing Then
                Return New QueryStaticReportHeirarchies
            ElseIf MyQueryAxisMembers.ChildNodes.Count <= 0 Then
                Return New QueryStaticReportHeirarchies
            End If

            For Each MyItem In MyQueryAxisMembers.ChildNodes
                If MyItem.Name.Equals("QueryAxisMember") = True Then
                    ' Row and Column are reset for every member so that a member without these
                    ' attributes is placed at 0 and does not inherit the previous member's
                    ' position.
                    MyRow = 0
                    MyColumn = 0

                    If MyItem.Attributes.Count > 0 Then
                        For Each MyItemAttribute In MyItem.Attributes
                            ' A missing, blank or non-numeric Row leaves the value at 0. For
                            ' example, Row="3" gives 3 and Row="" gives 0. Column below follows
                            ' the same rule.
                            If MyItemAttribute.Name = "Row" Then
                                If MyItemAttribute.Value Is Nothing Then
                                    MyRow = 0
                                ElseIf MyItemAttribute.Value.Trim = "" Then
                                    MyRow = 0
                                ElseIf IsNumeric(MyItemAttribute.Value) = True Then
                                    MyRow = XmlConvert.ToInt32(MyItemAttribute.Value)
                                End If
                            ElseIf MyItemAttribute.Name = "Column" Then
                                If MyItemAttribute.Value Is Nothing Then
                                    MyColumn = 0
                                ElseIf MyItemAttribute.Value.Trim = "" Then
                                    MyColumn = 0
                                ElseIf IsNumeric(MyItemAttribute.Value) = True Then
                                    MyColumn = XmlConvert.ToInt32(MyItemAttribute.Value)
                                End If
                            End If
                        Next
                    End If

                    ' All text fields are reset before reading the children, so a field absent
                    ' from this member stays empty. That fails the completeness check below
                    ' instead of reusing the previous member's value.
                    If MyItem.ChildNodes.Count > 0 Then
                        MyHeirarchyName = ""
                        MyHeirarchyUniqueName = ""
                        MyDimension = ""
                        MyDimensionUniqueName = ""
                        MyLevelUniqueName = ""
                        MyLevelDepth = -1
                        MyLevelCaption = ""
                        MyMemberCaption = ""
                        MyMemberUniqueName = ""
                        MyMemberFullName = ""

                        For Each MyItem2 In MyItem.ChildNodes
                            ' Each field is read only when the child element's first node is a
                            ' CDATA section. Plain text content leaves the field at its reset
                            ' value, which later rejects the member.
                            Select Case MyItem2.Name
                                Case "DimensionName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyDimension = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyDimension = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyDimension = MyItemCDataSection.Value
                                    End If
                                Case "DimensionUniqueName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyDimensionUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyDimensionUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyDimensionUniqueName = MyItemCDataSection.Value
                                    End If
                                Case "HeirarchyName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyHeirarchyName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyHeirarchyName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyHeirarchyName = MyItemCDataSection.Value
                                    End If
                                Case "HeirarchyUniqueName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyHeirarchyUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyHeirarchyUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyHeirarchyUniqueName = MyItemCDataSection.Value
                                    End If
                                Case "LevelUniqueName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyLevelUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyLevelUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyLevelUniqueName = MyItemCDataSection.Value
                                    End If
                                Case "LevelCaption"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyLevelCaption = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyLevelCaption = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyLevelCaption = MyItemCDataSection.Value
                                    End If
                                ' Uses -1 as the "no depth" marker. A CDATA value of "2" gives
                                ' depth 2. A value that XmlConvert cannot parse, such as "two",
                                ' falls back to -1, which rejects the member.
                                Case "LevelDepth"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyLevelDepth = -1
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyLevelDepth = -1
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        Try
                                            MyLevelDepth = XmlConvert.ToInt32(MyItemCDataSection.Value)
                                        Catch ex As Exception
                                            MyLevelDepth = -1
                                        End Try
                                    End If
                                Case "MemberUniqueName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyMemberUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyMemberUniqueName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyMemberUniqueName = MyItemCDataSection.Value
                                    End If
                                Case "MemberCaption"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyMemberCaption = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyMemberCaption = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyMemberCaption = MyItemCDataSection.Value
                                    End If
                                Case "MemberFullName"
                                    If MyItem2.ChildNodes Is Nothing Then
                                        MyMemberFullName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count <= 0 Then
                                        MyMemberFullName = ""
                                    End If
                                    If MyItem2.ChildNodes.Count > 0 AndAlso MyItem2.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                        MyItemCDataSection = CType(MyItem2.ChildNodes(0), XmlCDataSection)
                                        MyMemberFullName = MyItemCDataSection.Value
                                    End If
                            End Select
                        Next
                        ' A member is kept only if all nine fields (hierarchy, dimension, level
                        ' and member names, captions and depth) are present. MemberFullName is not
                        ' checked because it is replaced on the next step.
                        MySuccess = True

                        If MyHeirarchyName = "" Then
                            MySuccess = False
                        End If

                        If MyDimensionUniqueName = "" Then
                            MySuccess = False
                        End If

                        If MyDimension = "" Then
                            MySuccess = False
                        End If

                        If MyHeirarchyUniqueName = "" Then
                            MySuccess = False
                        End If

                        If MyLevelUniqueName = "" Then
                            MySuccess = False
                        End If

                        If MyLevelDepth = -1 Then
                            MySuccess = False
                        End If

                        If MyLevelCaption = "" Then
                            MySuccess = False
                        End If

                        If MyMemberCaption = "" Then
                            MySuccess = False
                        End If

                        If MyMemberUniqueName = "" Then
                            MySuccess = False
                        End If

                        ' The full name stored on the member is always its caption. Any
                        ' MemberFullName content read above is discarded.
                        MyMemberFullName = MyMemberCaption

                        If MySuccess = True Then
                            ' Members that share a hierarchy unique name are grouped under one
                            ' hierarchy object. The names and dimension of the first such member
                            ' fixed that object when it was created.
                            MyHeirarchy = MyResults.Item(MyHeirarchyUniqueName)

                            If MyHeirarchy Is Nothing Then
                                MyHeirarchy = New QueryStaticReportHierarchy(MyHeirarchyName, MyHeirarchyUniqueName, MyDimension, MyDimensionUniqueName)
                                I = MyResults.Add(MyHeirarchy)

                            End If

                            If Not MyHeirarchy Is Nothing Then
                                ' Levels are looked up by hierarchy unique name plus level unique
                                ' name. The first member seen for a level fixes that level's
                                ' caption and depth.
                                MyLevel = MyHeirarchy.QueryStaticReportLevels.Item(MyHeirarchy.HierarchyUniqueName, MyLevelUniqueName)
                                If MyLevel Is Nothing Then
                                    MyLevel = New QueryStaticReportLevel(MyHeirarchy, MyLevelUniqueName, MyLevelCaption, MyLevelDepth)
                                    I = MyHeirarchy.QueryStaticReportLevels.Add(MyLevel)
                                End If

                                If Not MyLevel Is Nothing Then
                                    MyMember = New QueryStaticReportMember(MyLevel, MyMemberUniqueName, MyMemberCaption, MyMemberFullName)
                                    ' Every filter member is placed on the X axis at its saved Row
                                    ' and Column and made visible, whatever its position in the
                                    ' source XML.
                                    MyMember.TableAxisIndex = TableAxisIndexEnum.XAxis
                                    MyMember.Row = MyRow
                                    MyMember.Column = MyColumn
                                    MyMember.Visible = True

                                    If Not MyMember Is Nothing Then
                                        I = MyHeirarchy.QueryStaticReportMembers.Add(MyMember, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            '----------------------------------------------------
            'The following process is required to deal with the
            'removal of crumb columns that have no member
            'for the saved view (Heirarchies mostly not in the
            'saved view).
            '----------------------------------------------------

            'Get max levels for heirarchy
            '----------------------------
            If MyResults Is Nothing Then
                ' If no member passed the completeness check, an empty collection is returned and
                ' the gap-filling pass is skipped.
                Return New QueryStaticReportHeirarchies
            ElseIf MyResults.Count <= 0 Then
                Return New QueryStaticReportHeirarchies
            End If

            ' Second pass: gives each hierarchy its missing intermediate levels, arranges its
            ' levels and members, and detects the measures hierarchy.
            For Each MyHeirarchy In MyResults
                ' Starts at -1 so that a hierarchy with no levels keeps -1. Otherwise it ends at
                ' the deepest LevelDepth among the levels its members use.
                MyMaxLevels = -1
                If MyHeirarchy.QueryStaticReportLevels.Count > 0 Then
                    For Each MyLevel In MyHeirarchy.QueryStaticReportLevels
                        If MyLevel.LevelDepth > MyMaxLevels Then
                            MyMaxLevels = MyLevel.LevelDepth
                        End If
                    Next
                End If

                ' Gap filling runs only when the deepest level is below depth 0. A hierarchy whose
                ' members all sit at depth 0 keeps just the levels it has.
                If MyMaxLevels > 0 Then
                    If Not MyTempHeirarchies Is Nothing Then
                        If MyTempHeirarchies.Count > 0 Then

                            If Not MyTempHeirarchies.Item(MyHeirarchy.HierarchyUniqueName) Is Nothing Then
                                ' The reference hierarchy must have more levels than the maximum
                                ' depth, so that index MyMaxLevels exists. For example, members at
                                ' depths 0 and 2 give a maximum of 2. A reference with 4 levels is
                                ' then scanned at indexes 0, 1 and 2, and the level at index 1 is
                                ' added if no member used it.
                                If MyTempHeirarchies.Item(MyHeirarchy.HierarchyUniqueName).QueryStaticReportLevels.Count > MyMaxLevels Then
                                    For I = 0 To MyMaxLevels
                                        MySortOrderLevel2 = MyTempHeirarchies.Item(MyHeirarchy.HierarchyUniqueName).QueryStaticReportLevels(I)
                                        MyFound = False
                                        For Each MyLevel In MyHeirarchy.QueryStaticReportLevels
                                            ' Levels are matched by LevelUniqueName alone. Caption
                                            ' and depth differences between the saved and
                                            ' reference levels are not compared.
                                            If MyLevel.LevelUniqueName.Equals(MySortOrderLevel2.LevelUniqueName) = True Then
                                                MyFound = True
                                                Exit For
                                            End If
                                        Next
                                        If MyFound = False Then
                                            'Create and add level to heirarchy
                                            '---------------------------------
                                            MyLevel = New QueryStaticReportLevel(MyHeirarchy, MySortOrderLevel2.LevelUniqueName, MySortOrderLevel2.LevelCaption, MySortOrderLevel2.LevelDepth)
                                            ' The added level copies the reference level's unique
                                            ' name, caption and depth, and starts with no members
                                            ' of its own.
                                            MyLevelIndex = MyHeirarchy.QueryStaticReportLevels.Add(MyLevel)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If

                ' ArrangeLevels is called only after the gap levels have been added, so it works
                ' on the complete level set.
                MyHeirarchy.ArrangeLevels()

                If MyHeirarchy.QueryStaticReportLevels.Count > 0 Then
                    For Each MyLevel In MyHeirarchy.QueryStaticReportLevels
                        ' Only the first hierarchy found with a level whose caption or unique name
                        ' matches the measures tokens is flagged. After that, MyMeasureStatus is
                        ' True and later hierarchies are not checked.
                        If MyMeasureStatus = False Then
                            If MyLevel.LevelCaption = TOKEN_MEASURES_LEVEL_CAPTION Or _
                                MyLevel.LevelUniqueName = TOKEN_MEASURES_LEVEL_UNIQUE_NAME Then
                                MyHeirarchy.IsMeasureHeirarchy = True
                                MyMeasureStatus = True
                            End If
                        End If

                        ' Each level is passed the hierarchy's whole member collection together
                        ' with the hierarchy unique name, including levels that were just added
                        ' and have no members.
                        MyLevel.ArrangeMembers(MyHeirarchy.HierarchyUniqueName, MyHeirarchy.QueryStaticReportMembers)
                    Next
                End If
            Next

            ' The collection holds only hierarchies that have at least one complete member.
            Return MyResults

        End If

    End Function
#End Region

#Region "Query Exceptions"

    ''' <summary>
    ''' Returns the markup inside the query exceptions element, or "" when that element is not set.
    ''' </summary>
    Public Overridable Function GetQueryExceptionsInnerXML() As String
        Dim MyResults As String = ""

        If mvarItemQueryExceptionsStyle Is Nothing Then
            Return MyResults
        Else
            Return mvarItemQueryExceptionsStyle.InnerXml
        End If

    End Function

    ''' <summary>
    ''' Replaces the query exceptions markup and saves the document. It returns False without
    ''' changing anything when the markup is empty or the element is not set.
    ''' </summary>
    Public Overridable Function SetQueryExceptionsInnerXML(ByVal MyInnerXML As String) As Boolean

        If MyInnerXML = "" Then
            Return False
        ElseIf mvarItemQueryExceptionsStyle Is Nothing Then
            Return False
        Else
            If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then
                If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                    ' XmlElement.RemoveAll removes the element's attributes as well as its
                    ' children, so any attributes on the exceptions element are dropped.
                    mvarItemQueryExceptionsStyle.RemoveAll()
                End If
            End If
            ' Assigning InnerXml parses the string. Malformed markup throws here, before the save,
            ' but after the element has already been emptied in memory.
            mvarItemQueryExceptionsStyle.InnerXml = MyInnerXML
            ' Saves the query document to the path in mvarItemFile directly, where the property
            ' setters below call QueryStaticReport.SaveDocument instead.
            QueryStaticReport.QueryDocument.Save(mvarItemFile)
            Return True
        End If

    End Function

#End Region

#Region "XML Access"
    ''' <summary>
    ''' Returns the root element including its own tag and attributes, or "" when no root is set.
    ''' </summary>
    Public Function GetOuterXML() As String
        Dim MyResults As String = ""

        If mvarItemRoot Is Nothing Then
            Return MyResults
        Else
            Return mvarItemRoot.OuterXml
        End If

    End Function

    ''' <summary>
    ''' Returns only the root element's children as markup, without the root tag, or "" when no root
    ''' is set.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim MyResults As String = ""

        If mvarItemRoot Is Nothing Then
            Return MyResults
        Else
            Return mvarItemRoot.InnerXml
        End If

    End Function
#End Region

#Region "IQueryDisplayMode Implementation"
    ''' <summary>
    ''' Returns the stored flag without reading the XML.
    ''' </summary>
    Public ReadOnly Property IsFullViewAvailable() As Boolean
        Get
            Return mvarIsFullViewAvailable
        End Get
    End Property
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Returns the live root element, not a copy. Edits made through it change the in-memory
    ''' document but are not saved until a save is triggered.
    ''' </summary>
    Public ReadOnly Property ItemRoot() As XmlElement
        Get
            Return mvarItemRoot
        End Get
    End Property

    ''' <summary>
    ''' Reads only the element's first attribute, and only when it is named "value". If "value" is
    ''' not the first attribute, the getter returns False even when that attribute exists. Missing,
    ''' blank or unparsable values also give False.
    ''' </summary>
    Public Property MeasureNotSpecified() As Boolean
        Get
            If mvarItemMeasureNotSpecified Is Nothing Then
                Return False
            ElseIf mvarItemMeasureNotSpecified.Attributes.Count <= 0 Then
                Return False
            ElseIf mvarItemMeasureNotSpecified.Attributes(0).Name <> "value" Then
                Return False
            ElseIf mvarItemMeasureNotSpecified.Attributes(0).Value Is Nothing Then
                Return False
            ElseIf mvarItemMeasureNotSpecified.Attributes(0).Value.Trim = "" Then
                Return False
            Else
                Try
                    ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0". For example, "1"
                    ' gives True, while "Yes" throws and is caught, giving False.
                    Return XmlConvert.ToBoolean(mvarItemMeasureNotSpecified.Attributes(0).Value)
                Catch ex As Exception
                    Return False
                End Try
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Writes lowercase "true" or "false", then saves the whole document. Each assignment
            ' therefore costs one document save.
            Me.mvarItemMeasureNotSpecified.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Stored as an integer "value" attribute. It reads as 0 when the element or its
    ''' first-attribute "value" is missing, blank or not an integer.
    ''' </summary>
    Public Property MeasureAxisPosition() As Integer
        Get
            If mvarItemMeasureAxisPosition Is Nothing Then
                Return 0
            ElseIf mvarItemMeasureAxisPosition.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarItemMeasureAxisPosition.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarItemMeasureAxisPosition.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarItemMeasureAxisPosition.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    ' XmlConvert.ToInt32 uses invariant rules and allows surrounding white space.
                    ' For example, " 12 " gives 12, while "1,000" or "2.5" throws and is caught,
                    ' giving 0.
                    Return XmlConvert.ToInt32(mvarItemMeasureAxisPosition.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Writes the integer in invariant form and saves the document immediately.
            Me.mvarItemMeasureAxisPosition.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Returns the first-attribute "value" text as stored, without trimming. A value made only of
    ''' white space is reported as "".
    ''' </summary>
    Public Property MeasuresInStatic() As String
        Get
            If mvarItemMeasures Is Nothing Then
                Return ""
            ElseIf mvarItemMeasures.Attributes.Count <= 0 Then
                Return ""
            ElseIf mvarItemMeasures.Attributes(0).Name <> "value" Then
                Return ""
            ElseIf mvarItemMeasures.Attributes(0).Value Is Nothing Then
                Return ""
            ElseIf mvarItemMeasures.Attributes(0).Value.Trim = "" Then
                Return ""
            Else
                Try
                    Return mvarItemMeasures.Attributes(0).Value
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(ByVal Value As String)
            ' Stores the string exactly as given, then saves the document.
            mvarItemMeasures.SetAttribute("value", Value)
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Same read rule as MeasureAxisPosition: 0 unless the first attribute is "value" and holds an
    ''' integer.
    ''' </summary>
    Public Property FixedRowCount() As Integer
        Get
            If mvarItemFixedRowCount Is Nothing Then
                Return 0
            ElseIf mvarItemFixedRowCount.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarItemFixedRowCount.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarItemFixedRowCount.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarItemFixedRowCount.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarItemFixedRowCount.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Writes and saves immediately, like the other setters, so setting several counts in a
            ' row saves the document once per assignment.
            Me.mvarItemFixedRowCount.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Same read and write rules as FixedRowCount, applied to the fixed column count element.
    ''' </summary>
    Public Property FixedColumnCount() As Integer
        Get
            If mvarItemFixedColumnCount Is Nothing Then
                Return 0
            ElseIf mvarItemFixedColumnCount.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarItemFixedColumnCount.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarItemFixedColumnCount.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarItemFixedColumnCount.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarItemFixedColumnCount.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            Me.mvarItemFixedColumnCount.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the row count with the same first-attribute "value" rule, defaulting to 0.
    ''' </summary>
    Public Property RowCount() As Integer
        Get
            If mvarItemRowCount Is Nothing Then
                Return 0
            ElseIf mvarItemRowCount.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarItemRowCount.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarItemRowCount.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarItemRowCount.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarItemRowCount.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarItemRowCount.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Reads the column count with the same first-attribute "value" rule, defaulting to 0.
    ''' </summary>
    Public Property ColumnCount() As Integer
        Get
            If mvarItemColumnCount Is Nothing Then
                Return 0
            ElseIf mvarItemColumnCount.Attributes.Count <= 0 Then
                Return 0
            ElseIf mvarItemColumnCount.Attributes(0).Name <> "value" Then
                Return 0
            ElseIf mvarItemColumnCount.Attributes(0).Value Is Nothing Then
                Return 0
            ElseIf mvarItemColumnCount.Attributes(0).Value.Trim = "" Then
                Return 0
            Else
                Try
                    Return XmlConvert.ToInt32(mvarItemColumnCount.Attributes(0).Value)
                Catch ex As Exception
                    Return 0
                End Try
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarItemColumnCount.SetAttribute("value", XmlConvert.ToString(Value))
            Me.QueryStaticReport.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Returns the live row axis element, not a copy, so changes to it affect the in-memory
    ''' document.
    ''' </summary>
    Public ReadOnly Property ItemRowAxis() As XmlElement
        Get
            Return mvarItemRowAxis
        End Get
    End Property

#End Region

End Class
