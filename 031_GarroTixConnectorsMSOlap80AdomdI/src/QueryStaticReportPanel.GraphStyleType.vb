' Stores the query's graph style type as the "value" attribute of a GraphStyleType element under
' the query document's root. It shares the element reference, the document, the root and the file
' path with the rest of the partial class. Reading never creates anything, while writing creates
' the element if needed and saves the document.
Imports GarroTix.Orion.Core
Imports GarroTix.Common
Imports GarroTix.Orion
Imports GarroTix.Common.Utility
Imports GarroTix.Common.Definitions 
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ADOMD
Imports GarroTix.Connectors.Common.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryService

Imports System.Xml.XPath


Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle



#Region "  Private member variables  "
#Region "  GraphStyle node & references  "

#End Region 'GraphStyle
#End Region 'member variables

#Region "  Properties  "
#Region "  GraphStyle  "
    Public Property QueryStyleType_Graph() As String
        Get

            ' With no GraphStyleType element, the getter returns "" instead of failing, so callers
            ' can treat "" as not set.
            If mvarItemQueryStyleType_Graph Is Nothing Then
                QueryStyleType_Graph = ""
            Else
                If mvarItemQueryStyleType_Graph.Attributes.Count > 0 Then
                    ' Only the first attribute is checked, so <GraphStyleType id="x" value="Bar"/>
                    ' yields "".
                    If mvarItemQueryStyleType_Graph.Attributes(0).Name = "value" Then
                        If mvarItemQueryStyleType_Graph.Attributes(0).Value Is Nothing Then
                            QueryStyleType_Graph = ""
                        Else
                            ' A whitespace-only value such as "  " is reported as "", but any
                            ' other value comes back untrimmed.
                            If mvarItemQueryStyleType_Graph.Attributes(0).Value.Trim = "" Then
                                QueryStyleType_Graph = ""
                            Else
                                Try
                                    QueryStyleType_Graph = mvarItemQueryStyleType_Graph.Attributes(0).Value
                                Catch ex As Exception
                                    QueryStyleType_Graph = ""
                                End Try
                            End If
                        End If
                    Else
                        QueryStyleType_Graph = ""
                    End If
                Else
                    QueryStyleType_Graph = ""
                End If
            End If
        End Get
        Set(ByVal Value As String)
            ' The element is created on the first assignment and appended under the root, and
            ' later assignments reuse it.
            If mvarItemQueryStyleType_Graph Is Nothing Then
                mvarItemQueryStyleType_Graph = QueryDocument.CreateElement("GraphStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Graph)
            End If

            mvarItemQueryStyleType_Graph.SetAttribute("value", Value)
            ' Each assignment writes the whole document to mvarItemFile right away.
            QueryDocument.Save(mvarItemFile)

        End Set
    End Property


#End Region 'GraphStyle
#End Region 'Properties
End Class 'QueryStaticReportPanel
