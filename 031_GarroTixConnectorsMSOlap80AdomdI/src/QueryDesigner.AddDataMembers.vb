' Rebuilds the data-axis section of the designer's XML query document from a list of parser
' objects and writes it to the item file. AddDataMembers first finds or creates a QueryDataAxis
' element with QueryAxisMembers and QueryAxisFunctions children. It empties the members child and
' saves the document once. It then refills the shared mvarDataParserObjects cache with clones of
' the input and writes one QueryAxisMember element per cached object, saving again at the end. KPI
' and measure objects get extra data taken from their server objects, and calculated measures
' carry their whole definition as CDATA child elements.
Imports System.Data.OleDb
Imports System.Xml
Imports GarroTix.Common
Imports GarroTix.Common.Resources
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.GeneralLibraries
Imports Garrotix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
#If Not MINITARGET = "Basic" And Not MINITARGET = "Pro" Then
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
#End If

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization


#Region "Public Method"

    ''' <summary>
    ''' Replaces the members of the data axis with the given objects and keeps the function list as
    ''' it is. MyParserObjects is passed ByRef but is only read. When QueryDocument is Nothing the
    ''' method returns without touching the file. Otherwise the file is saved even when the list is
    ''' Nothing or empty, which leaves an empty member list and an empty cache.
    ''' </summary>
    Public Sub AddDataMembers(ByRef MyParserObjects As ParserObjects)
        If QueryDocument Is Nothing Then
            Exit Sub
        End If
        Dim myItemDataAxisMember As XmlElement
        ' Both start as Nothing so the checks below can tell whether an existing axis already had
        ' these children.
        Dim myItemAxisMembers As XmlElement = Nothing
        Dim myItemAxisFunctions As XmlElement = Nothing
        Dim myItemAxisXmlCDataSection As XmlCDataSection
        Dim myItemAxisXmlElement As XmlElement
        ' mvarItemDataAxis persists across calls. The first call builds the axis under the
        ' document root, and later calls reuse the same element.
        If mvarItemDataAxis Is Nothing Then
            mvarItemDataAxis = QueryDocument.CreateElement("QueryDataAxis")
            ' Needs the document to already have a root element, since the new axis is appended to
            ' DocumentElement.
            QueryDocument.DocumentElement.AppendChild(mvarItemDataAxis)

            myItemAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            myItemAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
            mvarItemDataAxis.AppendChild(myItemAxisMembers)
            mvarItemDataAxis.AppendChild(myItemAxisFunctions)
        Else
            ' If the stored element has any other name, neither child is looked up here, so both
            ' are created fresh and appended to it below.
            If mvarItemDataAxis.Name.Equals("QueryDataAxis") Then
                If Not mvarItemDataAxis.ChildNodes Is Nothing Then
                    If mvarItemDataAxis.ChildNodes.Count > 0 Then
                        Dim myItemAxis As XmlElement
                        Dim myItemAxisName As String

                        ' Children are scanned in order, and the first child with any other name
                        ' ends the scan. A members or functions element that comes after it is
                        ' therefore not found, and a new one is appended. For example, children
                        ' Members, Other, Functions yield only Members here, and a second
                        ' QueryAxisFunctions element is added below.
                        For Each myItemAxis In mvarItemDataAxis.ChildNodes
                            myItemAxisName = myItemAxis.Name
                            If myItemAxisName = "QueryAxisMembers" Then
                                myItemAxisMembers = myItemAxis
                            ElseIf myItemAxisName = "QueryAxisFunctions" Then
                                myItemAxisFunctions = myItemAxis
                            Else
                                Exit For
                            End If
                        Next

                    End If
                End If
            End If
        End If
        ' Either creates the missing members element or empties the existing one. RemoveAll on an
        ' XmlElement drops its attributes as well as all child members.
        If myItemAxisMembers Is Nothing Then
            myItemAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            mvarItemDataAxis.AppendChild(myItemAxisMembers)
        Else
            If Not myItemAxisMembers.ChildNodes Is Nothing Then
                If myItemAxisMembers.ChildNodes.Count > 0 Then
                    myItemAxisMembers.RemoveAll()
                End If
            End If
        End If
        ' The functions element is only created when it is missing. Existing function entries are
        ' never cleared by this method.
        If myItemAxisFunctions Is Nothing Then
            myItemAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
            mvarItemDataAxis.AppendChild(myItemAxisFunctions)
        End If

        ' This first save stores the cleared member list. The file therefore holds an empty axis
        ' if a later step throws or the method returns early.
        QueryDocument.Save(Me.ItemFile)

        ' The cache is emptied before the input is checked. A Nothing or empty input thus leaves
        ' the cache empty, matching the axis just saved.
        If Not mvarDataParserObjects Is Nothing Then
            mvarDataParserObjects.Clear()
        End If

        If MyParserObjects Is Nothing Then
            Exit Sub
        End If
        If MyParserObjects.Count <= 0 Then
            Exit Sub
        End If

        Dim myClonedParserObject As ParserObject
        Dim myParserObject As ParserObject
        ' The cache stores what Clone returns, not the caller's object. Objects whose Clone
        ' returns Nothing are skipped, and because the XML below is built only from this cache,
        ' skipped objects never reach the file.
        For Each myParserObject In MyParserObjects
            myClonedParserObject = myParserObject.Clone()
            If Not myClonedParserObject Is Nothing Then
                mvarDataParserObjects.Add(myClonedParserObject)
            End If
        Next

        ' The cache can still be empty here when every Clone returned Nothing. In that case the
        ' document saved above, with its empty member list, stands.
        If mvarDataParserObjects Is Nothing Then
            Exit Sub
        End If

        If mvarDataParserObjects.Count <= 0 Then
            Exit Sub
        End If
        ' Each cached object becomes one QueryAxisMember, appended in cache order. That is the
        ' input order minus any skipped objects.
        For Each myParserObject In mvarDataParserObjects
            myItemDataAxisMember = QueryDocument.CreateElement("QueryAxisMember")
            ' These attributes are written for every object type. The attribute names are the keys
            ' stored in the file, so renaming one, including HeirarchyUniqueName, changes the
            ' saved format.
            myItemDataAxisMember.SetAttribute("type", myParserObject.ObjectType.ToString())
            myItemDataAxisMember.SetAttribute("DimensionUniqueName", myParserObject.DimensionUniqueName)
            myItemDataAxisMember.SetAttribute("HeirarchyUniqueName", myParserObject.HierarchyUniqueName)
            myItemDataAxisMember.SetAttribute("LevelUniqueName", myParserObject.LevelUniqueName)
            myItemDataAxisMember.SetAttribute("LevelDepth", myParserObject.LevelDepth.ToString())
            myItemDataAxisMember.SetAttribute("IsCalculated", myParserObject.IsCalculated.ToString())
            myItemDataAxisMember.SetAttribute("DisplayName", myParserObject.DisplayName.ToString())
            ' XmlConvert writes lowercase true or false, while the ToString calls above use each
            ' value's own formatting.
            myItemDataAxisMember.SetAttribute("IsIncluded", XmlConvert.ToString(myParserObject.IsIncluded))
            myItemDataAxisMember.SetAttribute("IsVisible", XmlConvert.ToString(myParserObject.Isvisible))
            ' KPIs take UniqueName from the KPI's Name instead of the parser object's UniqueName.
            ' GetType Is matches only the exact KPIMember type. A derived type, a missing server
            ' object or a missing KPI therefore leaves the element with no UniqueName and no
            ' Direction attribute.
            If myParserObject.ObjectType = ParserObjectEnum.KPI Then
                Dim myKpiMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember
                If Not myParserObject.ServerObject Is Nothing AndAlso _
                   myParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember) Then
                    myKpiMember = myParserObject.ServerObject
                    If Not myKpiMember.KPI Is Nothing Then
                        myItemDataAxisMember.SetAttribute("UniqueName", myKpiMember.KPI.Name)
                        myItemDataAxisMember.SetAttribute("Direction", myKpiMember.CPKPIOption.ToString())
                    End If
                End If
            Else
                ' Every non-KPI type, measures included, takes UniqueName straight from the parser
                ' object.
                myItemDataAxisMember.SetAttribute("UniqueName", myParserObject.UniqueName)
            End If
            ' MeasureGroup is written for every measure. Everything after it needs a server object
            ' of exactly the Measure type, not a subclass.
            If myParserObject.ObjectType = ParserObjectEnum.Measure Then
                myItemDataAxisMember.SetAttribute("MeasureGroup", myParserObject.MeasureGroupUniqueName)
                If Not myParserObject.ServerObject Is Nothing AndAlso _
                   myParserObject.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                    myItemDataAxisMember.SetAttribute("IsMemberProperty", XmlConvert.ToString(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsMemberProperty))
                    ' Member properties store their name and expression. A measure that is both a
                    ' member property and a calculated member gets name written twice with the
                    ' same value. It also gets two MemberExpression children, one from each
                    ' branch.
                    If DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsMemberProperty Then
                        myItemDataAxisMember.SetAttribute("name", DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).Name)
                        myItemAxisXmlElement = QueryDocument.CreateElement("MemberExpression")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberExpression)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                    End If
                    myItemDataAxisMember.SetAttribute("IsCalculatedMember", XmlConvert.ToString(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsCalculatedMember))
                    ' SetAttribute overwrites the IsVisible and IsIncluded values written from the
                    ' parser object above. For these measures, the server object's flags are the
                    ' ones saved.
                    myItemDataAxisMember.SetAttribute("IsVisible", XmlConvert.ToString(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsVisible))
                    myItemDataAxisMember.SetAttribute("IsIncluded", XmlConvert.ToString(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsIncluded))
                    ' Calculated measures save their full definition as one child element per
                    ' property. Each value is wrapped in a CDATA section, so MDX text containing
                    ' characters such as < or & is stored without escaping.
                    If DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsCalculatedMember Then

                        myItemDataAxisMember.SetAttribute("name", DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).Name)

                        myItemAxisXmlElement = QueryDocument.CreateElement("MemberExpression")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberExpression)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        ' MDXwithALL is kept as its own element next to MemberExpression, so both
                        ' forms of the expression are saved for the measure.
                        myItemAxisXmlElement = QueryDocument.CreateElement("MDXwithALL")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MDXwithALL)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        ' Each block below repeats the same three steps: create the element, wrap
                        ' one property value in CDATA, and append it under the member element.
                        myItemAxisXmlElement = QueryDocument.CreateElement("MeasureTemplateType")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MeasureTemplateType)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("TemplateMeasureBase")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).TemplateMeasureBase)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("TemplateWithMeasureBase")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).TemplateWithMeasureBase)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        ' IsSimpleCalculation and the numbered measure, format, solve-order and
                        ' expression values are saved as pairs, one element for each of the two
                        ' measures.
                        myItemAxisXmlElement = QueryDocument.CreateElement("IsSimpleCalculation")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsSimpleCalculation)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure1")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure1)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure2")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure2)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure1format")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure1format)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure2format")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure2format)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure1solveorder")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure1solveorder)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure2solveorder")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure2solveorder)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure1withexpression")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure1withexpression)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure2withexpression")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure2withexpression)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure1withexpressionAll")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure1withexpressionAll)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationMeasure2withexpressionAll")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationMeasure2withexpressionAll)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        ' The low and high values are converted with ToString before being
                        ' wrapped, unlike the neighbouring properties, which are passed directly.
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationValue1Low")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationValue1Low.ToString)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("SimpleCalculationValue2High")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SimpleCalculationValue2High.ToString)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        ' The parallel level, lag and time hierarchy are saved as three separate
                        ' elements, each holding its property text unchanged.
                        myItemAxisXmlElement = QueryDocument.CreateElement("ParallelLevelUniqueName")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ParallelLevelUniqueName)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("ParallelLAG")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ParallelLAG)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("ParallelTimeHierarchy")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ParallelTimeHierarchy)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("WithMemberExpression")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).WithMemberExpression)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("FormatString")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FormatString)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        ' SolveOrder and FormatString are stored as CDATA text like the other
                        ' properties, not as attributes.
                        myItemAxisXmlElement = QueryDocument.CreateElement("SolveOrder")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).SolveOrder)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                        myItemAxisXmlElement = QueryDocument.CreateElement("TupleMDX")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).TupleMDX)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)
                        myItemAxisXmlElement = QueryDocument.CreateElement("TupleHierarchies")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).TupleHierarchies)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)


                        ' The element named TupleWithMDX holds the TupleWithMemberExpressionMDX
                        ' property, so the element name and the property name differ.
                        myItemAxisXmlElement = QueryDocument.CreateElement("TupleWithMDX")
                        myItemAxisXmlCDataSection = QueryDocument.CreateCDataSection(DirectCast(myParserObject.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).TupleWithMemberExpressionMDX)
                        myItemAxisXmlElement.AppendChild(myItemAxisXmlCDataSection)
                        myItemDataAxisMember.AppendChild(myItemAxisXmlElement)

                    End If
                End If
            End If
            ' The element is appended even when no type-specific data applied, so every cached
            ' object gets exactly one element under QueryAxisMembers.
            myItemAxisMembers.AppendChild(myItemDataAxisMember)

        Next

        ' This second save writes the rebuilt member list. Between the two saves, the file held
        ' only the cleared axis.
        QueryDocument.Save(Me.ItemFile)

    End Sub

#End Region

End Class
