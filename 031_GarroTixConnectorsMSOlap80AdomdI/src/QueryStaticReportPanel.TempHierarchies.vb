' Rebuilds a report panel's hierarchies and their levels from saved XML, where each
' QueryAxisHeirarchy entry holds a name, a unique name and then either a member-property count or
' a list of levels. Entries are merged by hierarchy unique name, so one entry can supply the count
' and another the levels for the same hierarchy, in either order. Within a hierarchy, levels are
' merged by level unique name and only complete levels are kept. Malformed values fall back to
' defaults instead of raising, and an absent or empty root yields an empty collection.
Option Explicit On

Imports System
Imports System.Xml
Imports System.Windows.Forms
Imports System.Drawing

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Common.Definitions
Imports GarroTix.Common.Interaces
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.FileIO
Imports GarroTix.Connectors.MSOlap80.AdomdServer
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.ToolSubObjects
Imports GarroTix.Connectors.MSOlap80.SolutionObjectsInterfaces
Imports GarroTix.Connectors.MSOlap80.SolutionController.Views
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsers
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Utility.XML
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.MiniGraph.VB
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion
Imports GarroTix.Orion.VB

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle


#Region " Report_Heirarchies XML Loader "

#Region " LoadHeirarchyElementToCollection "

    ''' <summary>
    ''' Reads only the direct children of the given element; any child not named QueryAxisHeirarchy
    ''' is passed over without effect on the result.
    ''' </summary>
    Private Function GetTempHierarchies(ByVal MyHeirarchAxisMembersElement As XmlElement) As QueryStaticReportHeirarchies
        ' This counter is declared outside the loop and is reset for each entry. A hierarchy
        ' whose third child is not MPcount starts from a count of 0.
        Dim _TempStaticCounter As Integer = 0
        ' Each of these guards returns a new empty collection rather than Nothing, so callers can
        ' loop over the result without a null check.
        If MyHeirarchAxisMembersElement Is Nothing = True Then Return New QueryStaticReportHeirarchies
        If MyHeirarchAxisMembersElement.ChildNodes Is Nothing = True Then Return New QueryStaticReportHeirarchies
        If MyHeirarchAxisMembersElement.ChildNodes.Count <= 0 Then Return New QueryStaticReportHeirarchies

        Dim _TempHeirarchies As New QueryStaticReportHeirarchies
        Dim _IndexOfAccuracy As Integer
        Dim _HeirarchyElement As XmlElement
        For Each _HeirarchyElement In MyHeirarchAxisMembersElement.ChildNodes
            ' The name comparison is case-sensitive and uses the qualified name, so differently
            ' cased or prefixed entries are skipped.
            If _HeirarchyElement.Name.Equals("QueryAxisHeirarchy") = True Then
                ' Order-by and sort-order are never read from the XML; every hierarchy built here
                ' gets both as empty strings.
                Dim _HeirarchyOrderBy As String = ""
                Dim _HeirarchySortOrder As String = ""
                Dim _HierarchyName As String = ""
                Dim _HierarchyUniqueName As String = ""
                _TempStaticCounter = 0

                Dim _NewHeirarchy As QueryStaticReportHierarchy = Nothing

                ' The three children are read by position, not looked up by name: name first,
                ' unique name second, and the third decides whether the entry carries a count or
                ' levels. An entry with fewer than three children is skipped entirely.
                If _HeirarchyElement.ChildNodes.Count >= 3 Then
                    ' If the first child is misnamed or has no leading CDATA section, the name
                    ' stays empty and the creation check below skips the whole entry.
                    If _HeirarchyElement.ChildNodes(0).Name = "HeirarchyName" Then
                        Dim _tempHierarchyNameElement As XmlElement = _HeirarchyElement.ChildNodes(0)

                        If _tempHierarchyNameElement.ChildNodes Is Nothing = True Then _HierarchyName = ""
                        If _tempHierarchyNameElement.ChildNodes.Count <= 0 Then _HierarchyName = ""

                        ' Only a CDATA section as the first child counts; plain text content
                        ' leaves the value empty.
                        If _tempHierarchyNameElement.ChildNodes.Count > 0 AndAlso _tempHierarchyNameElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                            Dim _tempAxisMemberCData As XmlCDataSection = _tempHierarchyNameElement.ChildNodes(0)
                            _HierarchyName = _tempAxisMemberCData.Value
                        End If

                    End If

                    If _HeirarchyElement.ChildNodes(1).Name = "HeirarchyUniqueName" Then
                        Dim _tempHierarchyUniqueNameElement As XmlElement = _HeirarchyElement.ChildNodes(1)

                        If _tempHierarchyUniqueNameElement.ChildNodes Is Nothing = True Then _HierarchyUniqueName = ""
                        If _tempHierarchyUniqueNameElement.ChildNodes.Count <= 0 Then _HierarchyUniqueName = ""

                        If _tempHierarchyUniqueNameElement.ChildNodes.Count > 0 AndAlso _tempHierarchyUniqueNameElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                            Dim _tempAxisMemberCData As XmlCDataSection = _tempHierarchyUniqueNameElement.ChildNodes(0)
                            _HierarchyUniqueName = _tempAxisMemberCData.Value
                        End If

                    End If
                    ' Parse the Heirarchy MemberProperty Count 
                    If _HeirarchyElement.ChildNodes(2).Name = "MPcount" Then
                        Dim _MPCountElement As XmlElement = _HeirarchyElement.ChildNodes(2)


                        ' An MPcount element with no usable content leaves the counter at 0, and
                        ' the assignment further down then sets an already merged hierarchy's
                        ' count to 0 as well.
                        If _MPCountElement.ChildNodes Is Nothing = True Then _TempStaticCounter = 0
                        If _MPCountElement.ChildNodes.Count <= 0 Then _TempStaticCounter = 0

                        If _MPCountElement.ChildNodes.Count > 0 AndAlso _MPCountElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                            Dim _MPCDATA As XmlCDataSection = _MPCountElement.ChildNodes(0)
                            Try
                                ' CType uses Visual Basic string conversion, not the XmlConvert
                                ' parse used for level depth; any failure, such as non-numeric
                                ' text or overflow, leaves the count at 0.
                                _TempStaticCounter = CType(_MPCDATA.Value, Integer)
                            Catch ex As Exception
                                _TempStaticCounter = 0
                            End Try

                        End If
                    End If

                    '  Load the Levels from the QueryAxisLevels Element
                    If _HierarchyName <> "" AndAlso _HierarchyUniqueName <> "" Then
                        ' The lookup merges repeated entries. Example: an entry with unique name
                        ' [Time] and MPcount 2 creates the hierarchy with count 2; a later [Time]
                        ' entry holding QueryAxisLevels finds that same object and only adds
                        ' levels, so the count stays 2. If the levels entry comes first, the
                        ' hierarchy starts at 0 and the later MPcount entry raises it to 2.
                        _NewHeirarchy = _TempHeirarchies.Item(_HierarchyUniqueName)
                        If _NewHeirarchy Is Nothing = True Then
                            ' The display name from the first entry for a unique name is kept;
                            ' later entries with a different name do not rename the hierarchy.
                            _NewHeirarchy = New QueryStaticReportHierarchy(_HierarchyName, _HierarchyUniqueName, _HeirarchyOrderBy, _HeirarchySortOrder)
                            _NewHeirarchy.MemberPropertiesCount = _TempStaticCounter
                            _IndexOfAccuracy = _TempHeirarchies.Add(_NewHeirarchy)
                        End If
                    End If

                    ' When the name or unique name was empty, _NewHeirarchy is still Nothing here,
                    ' so the entry's count and levels are ignored.
                    If Not _NewHeirarchy Is Nothing Then


                        ' This runs only for entries that carry MPcount, so the last such entry
                        ' with a given unique name decides the count.
                        If _HeirarchyElement.ChildNodes(2).Name = "MPcount" Then _NewHeirarchy.MemberPropertiesCount = _TempStaticCounter

                        ' The levels list is read only when it is the third child; a
                        ' QueryAxisLevels element in any other position is ignored.
                        If _HeirarchyElement.ChildNodes(2).Name = "QueryAxisLevels" Then
                            If _HeirarchyElement.ChildNodes(2).ChildNodes.Count > 0 Then
                                Dim _LevelElement As XmlElement
                                For Each _LevelElement In _HeirarchyElement.ChildNodes(2).ChildNodes
                                    Dim _LevelUniqueName As String = ""
                                    ' -1 marks a missing depth, so a level whose stored depth is
                                    ' really -1 counts as incomplete and is dropped.
                                    Dim _LevelDepth As Integer = -1
                                    Dim _LevelCaption As String = ""
                                    ' A level's children are matched by name in any order; unknown
                                    ' children are ignored, and a repeated child can overwrite the
                                    ' value read from an earlier one.
                                    If _LevelElement.Name = "QueryAxisLevel" AndAlso _LevelElement.ChildNodes.Count > 0 Then
                                        Dim _childElement As XmlElement
                                        For Each _childElement In _LevelElement.ChildNodes
                                            Select Case _childElement.Name
                                                Case "LevelUniqueName"
                                                    If _childElement.ChildNodes Is Nothing = True Then _LevelUniqueName = ""
                                                    If _childElement.ChildNodes.Count <= 0 Then _LevelUniqueName = ""

                                                    If _childElement.ChildNodes.Count > 0 AndAlso _childElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                                                        Dim _tempAxisMemberCData As XmlCDataSection = _childElement.ChildNodes(0)
                                                        _LevelUniqueName = _tempAxisMemberCData.Value
                                                    End If
                                                Case "LevelCaption"
                                                    If _childElement.ChildNodes Is Nothing = True Then _LevelCaption = ""
                                                    If _childElement.ChildNodes.Count <= 0 Then _LevelCaption = ""

                                                    If _childElement.ChildNodes.Count > 0 AndAlso _childElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                                                        Dim _tempAxisMemberCData As XmlCDataSection = _childElement.ChildNodes(0)
                                                        _LevelCaption = _tempAxisMemberCData.Value
                                                    End If
                                                Case "LevelDepth"
                                                    If _childElement.ChildNodes Is Nothing = True Then _LevelDepth = -1
                                                    If _childElement.ChildNodes.Count <= 0 Then _LevelDepth = -1

                                                    If _childElement.ChildNodes.Count > 0 AndAlso _childElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) = True Then
                                                        Dim _tempAxisMemberCData As XmlCDataSection = _childElement.ChildNodes(0)
                                                        Try
                                                            ' XmlConvert.ToInt32 parses without regard to
                                                            ' culture; text such as 2 gives depth 2, while
                                                            ' non-numeric or out-of-range text falls back to -1
                                                            ' and the level is dropped.
                                                            _LevelDepth = XmlConvert.ToInt32(_tempAxisMemberCData.Value)

                                                        Catch ex As Exception
                                                            _LevelDepth = -1
                                                        End Try
                                                    End If
                                            End Select
                                        Next
                                    End If
                                    ' All three values are required; a level with a caption and
                                    ' unique name but no valid depth, for example, is skipped
                                    ' without any error.
                                    If _LevelUniqueName = "" OrElse _LevelDepth = -1 OrElse _LevelCaption = "" Then
                                        ' Levels must have a UniqueName, Depth and Caption
                                    Else
                                        ' Levels are keyed by hierarchy unique name plus level
                                        ' unique name, so a level repeated across entries is added
                                        ' once and keeps its first caption and depth.
                                        Dim _NewLevel As QueryStaticReportLevel = _NewHeirarchy.QueryStaticReportLevels.Item(_NewHeirarchy.HierarchyUniqueName, _LevelUniqueName)
                                        If _NewLevel Is Nothing = True Then
                                            ' The level receives the merged hierarchy object as
                                            ' its owner, so levels from separate entries with the
                                            ' same unique name all attach to one hierarchy.
                                            _NewLevel = New QueryStaticReportLevel(_NewHeirarchy, _LevelUniqueName, _LevelCaption, _LevelDepth)
                                            _IndexOfAccuracy = _NewHeirarchy.QueryStaticReportLevels.Add(_NewLevel)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Entries that failed any check leave no trace in the returned collection.
        Return _TempHeirarchies

    End Function

#End Region
#End Region

End Class
