' Rebuilds the designer's axis contents from the saved query XML kept for the column, filter and
' measures axes. Each Get...Members method fills its cached ParserObjects collection from the
' first QueryAxisMembers child of its axis element and resolves each entry through GetMember.
' Column and filter entries that GetMember cannot resolve go to ReconstructMember, which picks a
' local calculated member, set or named-set builder from the element's leading type attribute. The
' named-set builder puts the new set in a shared temporary group on the cube and links it to
' matching cube hierarchies. Entries that still fail are reported and recorded as missing, so the
' returned collections hold only resolved objects.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class QueryDesigner
    Inherits QueryBase
  Implements Server.ILocalization

#Region " Private Fields "

#End Region


#Region " Set Local Calculated MDX Expressions "

  ''' <summary>
  ''' Builds a query-local NamedSet from a saved element and wraps it in a ParserObject. Returns
  ''' Nothing when the element has no Dimensions attribute, when the temporary group cannot be
  ''' obtained, or when any step throws.
  ''' </summary>
  Public Function LocalCalculatedNamedSetFromXmlElement(ByVal myelement As System.Xml.XmlElement, Optional ByVal Source As String = "") As ParserObject
    Dim sUName As String = ""
    Dim sSelectedAttributes() As String

    Dim bIsDone As Boolean = False
    Dim xNode As System.Xml.XmlNode
    Dim Dim0 As Dimension = Nothing
    Dim oHeirarchy As Heirarchy = Nothing
    Dim oLevel As Level = Nothing
    Dim oMember As Member = Nothing
    Dim parentObj As ParserObject = Nothing

    Dim sFirstDimensionUName As String = ""
    Dim m As Integer
    Dim newNS As NamedSet
    Dim gNSubNS As NamedSetGroup
    Dim gNSubNST As NamedSetGroup

    Try
      For Each xNode In myelement.Attributes
        If xNode.Name = "Dimensions" Then
          sUName = xNode.InnerText
        End If
      Next
      ' An absent or empty Dimensions attribute stops here, before any named-set group is looked
      ' up or created on the cube.
      If sUName = "" Then
        Return parentObj
      End If
      sFirstDimensionUName = sUName
      ' The separator between hierarchy names is rewritten so Split cuts only between bracketed
      ' names, e.g. "[Date].[Year],[Product].[Cat]" becomes "[Date].[Year]|[Product].[Cat]" and
      ' splits into two names.
      sUName = Replace(sUName, "],[", "]|[")
      sSelectedAttributes = Split(sUName, "|")
      ' Split always returns at least one element, so bIsDone is True whenever sUName is
      ' non-empty.
      If sSelectedAttributes.Length() > 0 Then bIsDone = True

      If bIsDone = True Then
        Try
          'Setting Expressions 
          Dim bVerarb As Boolean = False
          ' gNSubNS starts as Nothing on every call, so the search always runs. The
          ' case-insensitive name match lets every reloaded set reuse one existing temporary group
          ' instead of creating another.
          If gNSubNS Is Nothing Then
            For Each gNSubNST In Me.Cube.UserNamedSetGroups
              If gNSubNST.Name.ToUpper = "X-CPTempNamedSetGroup".ToUpper Then
                gNSubNS = gNSubNST
                bVerarb = True
                Exit For
              End If
            Next
          End If
          If bVerarb = False Then
            gNSubNS = Me.Cube.CreateNamedSetGroup("X-CPTempNamedSetGroup")
          End If
          ' CreateNamedSetGroup may give no group; the method then returns Nothing without
          ' reporting an error.
          If gNSubNS Is Nothing Then
            Return Nothing
          End If
          newNS = New NamedSet(gNSubNS)
          ' A set read back from the file is local to this query: the parser declares it (WITH SET) only with that scope.
          newNS.SetScope = NamedSetScopeType.LocalCalculated
          ' Attributes not listed are ignored, and the dimension and level names are skipped
          ' because hierarchies come from the Dimensions list. CBool throws on non-boolean text,
          ' which the Catch below reports, and the method then returns Nothing.
          For Each xNode In myelement.Attributes
            Select Case xNode.Name
              Case "DimensionUniqueName"
              Case "HeirarchyUniqueName"
                newNS.Heirarchy.UniqueName = xNode.InnerText
              Case "LevelUniqueName", "LevelDepth"
              Case "IsIncluded"
                newNS.IsIncluded = CBool(xNode.InnerText)
              Case "IsVisible"
                newNS.IsVisible = CBool(xNode.InnerText)
              Case "MdxExpression"
                newNS.SetExpression = xNode.InnerText
              Case "UniqueName"
                newNS.UniqueName = xNode.InnerText
            End Select
          Next
          ' The caption is the unique name with brackets removed while escaped "]]" pairs survive
          ' through a placeholder, e.g. "[Sales]]Set]" becomes "Sales]]Set". The Name takes the
          ' same text.
          newNS.Caption = newNS.UniqueName
          newNS.Caption = Replace(newNS.Caption, "]]", "CP1H2345")
          newNS.Caption = Replace(newNS.Caption, "]", "")
          newNS.Caption = Replace(newNS.Caption, "[", "")
          newNS.Caption = Replace(newNS.Caption, "CP1H2345", "]]")
          newNS.Name = newNS.Caption

          'Dimension Objekte finden und einsetzen
          Dim sem As Integer = 0
          Dim cSE As Integer = 0
          Dim hierarchyFound As Boolean = False
          ' Each selected name is matched case-insensitively against every hierarchy of every cube
          ' dimension. The first match is added and the search for that name stops. A name with no
          ' match adds nothing and raises no error.
          For cSE = 0 To sSelectedAttributes.Length() - 1 Step 1
            hierarchyFound = False
            For Each Dim0 In Me.Cube.Dimensions
              If True Then
                If Dim0.Heirarchies.Count > 0 Then
                  For Each oHeirarchy In Dim0.Heirarchies
                    If oHeirarchy.UniqueName.ToUpper = sSelectedAttributes(cSE).ToUpper Then
                      newNS.Heirarchies.Add(oHeirarchy)
                      bIsDone = True
                      hierarchyFound = True
                      Exit For
                    End If
                  Next
                  If hierarchyFound = True Then
                    Exit For
                  End If
                End If
              End If
            Next
          Next

          ' DimensionNames receives every split name, matched or not, and SetDimensions rejoins
          ' them with commas, restoring the original list text, e.g.
          ' "[Date].[Year],[Product].[Cat]".
          For sem = 0 To sSelectedAttributes.Length() - 1 Step 1
            newNS.DimensionNames.Add(sSelectedAttributes(sem).ToString())
            If sem = 0 Then
              newNS.SetDimensions = sSelectedAttributes(sem).ToString()
            Else
              newNS.SetDimensions = newNS.SetDimensions + "," + sSelectedAttributes(sem).ToString()
            End If
          Next
          m = 0
          ' parentObj is assigned only here, so an exception at any earlier step leaves it Nothing
          ' for the Return below.
          parentObj = New ParserObject(newNS)
        Catch ex As Exception
          GetErrorMessage(ex, "Designer/LCS", Source)
        End Try
      End If
      Return parentObj
    Finally
    End Try
  End Function

#End Region


#Region " Get Members Methods "
  ''' <summary>
  ''' Returns the column-axis objects, building them from mvarItemColumnAxis only while the cached
  ''' collection is empty.
  ''' </summary>
  Public Function GetColumnMembers() As ParserObjects
    Dim xItem As System.Xml.XmlElement
    Dim nChildType As ParserObjectEnum = ParserObjectEnum.Member
    Dim parentObj As ParserObject
    Dim xMemberRoot As System.Xml.XmlElement = Nothing

    Dim SourceName As String = "column area"
    Try
      If mvarColumnParserObjects Is Nothing Then _
        mvarColumnParserObjects = New ParserObjects(True, True)
      If Cube Is Nothing Then Return mvarColumnParserObjects
      ' A non-empty collection is returned as is, so later calls never re-read the XML. An empty
      ' result is rebuilt on the next call.
      If mvarColumnParserObjects.Count > 0 Then Return mvarColumnParserObjects
      If mvarItemColumnAxis Is Nothing Then Return mvarColumnParserObjects
      If mvarItemColumnAxis.ChildNodes Is Nothing Then Return mvarColumnParserObjects
      If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Return mvarColumnParserObjects
      ' Only the first QueryAxisMembers child is used; any further ones are ignored.
      For Each xItem In mvarItemColumnAxis.ChildNodes
        If xItem.Name.Equals("QueryAxisMembers") Then
          xMemberRoot = xItem
          Exit For
        End If
      Next
      If xMemberRoot Is Nothing Then Return mvarColumnParserObjects
      If xMemberRoot.ChildNodes Is Nothing Then Return mvarColumnParserObjects
      If xMemberRoot.ChildNodes.Count <= 0 Then Return mvarColumnParserObjects
      For Each xItem In xMemberRoot.ChildNodes
        parentObj = GetMember(xItem)
        If Not parentObj Is Nothing Then
          mvarColumnParserObjects.Add(parentObj)
          ' The axis tag is set after Add, marking the object as belonging to the column (x) axis.
          parentObj.AxisIndexEnum = AdomdInterop.Server.AxisIndexEnum.xAxisEnum
        Else
          Try
            If True Then
              parentObj = ReconstructMember(xItem, SourceName)
              If Not parentObj Is Nothing Then
                mvarColumnParserObjects.Add(parentObj)
                parentObj.AxisIndexEnum = AdomdInterop.Server.AxisIndexEnum.xAxisEnum
              Else ' Not found member
                ' An unresolvable entry is both reported with the area name and passed to
                ' ItIsMissingMember. It is never added to the collection.
                ReconstructErrorMessage(SourceName, xItem)
                ItIsMissingMember(xItem)
              End If
            Else
              ItIsMissingMember(xItem)
            End If
          Catch ex As Exception
            GetErrorMessage(ex, "MissingMembers", SourceName)
          End Try
        End If
      Next
      Return mvarColumnParserObjects
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Chooses a builder from the first attribute only, so "type" must come first on the element.
  ''' Unknown type values give Nothing, and any exception, such as an element with no attributes, is
  ''' swallowed and also gives Nothing.
  ''' </summary>
  Private Function ReconstructMember(ByVal myelement As System.Xml.XmlElement, ByVal Source As String) As ParserObject
    Dim returnVal As ParserObject = Nothing
    Try
      If myelement.Attributes.Item(0).Name = "type" AndAlso myelement.Attributes.Item(0).InnerText = "LocalCalculatedMember" Then
        returnVal = Me.LocalCalculatedMemberFromXmlElement(myelement, Source)
      ElseIf myelement.Attributes.Item(0).Name = "type" AndAlso myelement.Attributes.Item(0).InnerText = "LocalCalculatedSet" Then
        returnVal = Me.LocalCalculatedSetFromXmlElement(myelement, Source)
      ElseIf myelement.Attributes.Item(0).Name = "type" AndAlso myelement.Attributes.Item(0).InnerText = "NamedSet" Then
        returnVal = Me.LocalCalculatedNamedSetFromXmlElement(myelement, Source)
      End If
    Catch ex As Exception
      Return Nothing
    End Try
    Return returnVal
  End Function

  ''' <summary>
  ''' Same lookup and fallback order as GetColumnMembers, but reads mvarItemFilterAxis and tags
  ''' objects with the filter axis.
  ''' </summary>
  Public Function GetFilterMembers() As ParserObjects
    Dim xItem As System.Xml.XmlElement
    Dim nChildType As ParserObjectEnum = ParserObjectEnum.Member
    Dim parentObj As ParserObject
    Dim xMemberRoot As System.Xml.XmlElement = Nothing

    Dim SourceName As String = "filter area"
    Try
      If mvarFilterParserObjects Is Nothing Then _
        mvarFilterParserObjects = New ParserObjects(True, True)
      If Cube Is Nothing Then Return mvarFilterParserObjects
      If mvarFilterParserObjects.Count > 0 Then Return mvarFilterParserObjects
      If mvarItemFilterAxis Is Nothing Then Return mvarFilterParserObjects
      If mvarItemFilterAxis.ChildNodes Is Nothing Then Return mvarFilterParserObjects
      If mvarItemFilterAxis.ChildNodes.Count <= 0 Then Return mvarFilterParserObjects
      For Each xItem In mvarItemFilterAxis.ChildNodes
        If xItem.Name.Equals("QueryAxisMembers") Then
          xMemberRoot = xItem
          Exit For
        End If
      Next
      If xMemberRoot Is Nothing Then Return mvarFilterParserObjects
      If xMemberRoot.ChildNodes Is Nothing Then Return mvarFilterParserObjects
      If xMemberRoot.ChildNodes.Count <= 0 Then Return mvarFilterParserObjects
      For Each xItem In xMemberRoot.ChildNodes
        parentObj = GetMember(xItem)
        If Not parentObj Is Nothing Then
          mvarFilterParserObjects.Add(parentObj)
          parentObj.AxisIndexEnum = AdomdInterop.Server.AxisIndexEnum.FilterAxisEnum
        Else
          Try
            If True Then
              parentObj = ReconstructMember(xItem, SourceName)
              If Not parentObj Is Nothing Then
                mvarFilterParserObjects.Add(parentObj)
                parentObj.AxisIndexEnum = AdomdInterop.Server.AxisIndexEnum.FilterAxisEnum
              Else ' Not found member
                ReconstructErrorMessage(SourceName, xItem)
                ItIsMissingMember(xItem)
              End If
            Else
              ItIsMissingMember(xItem)
            End If
          Catch ex As Exception
            GetErrorMessage(ex, "MissingMembers", SourceName)
          End Try
        End If
      Next
      Return mvarFilterParserObjects
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Fills the measures collection from mvarItemDataAxis, with no ReconstructMember fallback and no
  ''' axis tag on the added objects.
  ''' </summary>
  Public Function GetDataMembers() As ParserObjects
    Dim xItem As System.Xml.XmlElement
    Dim nChildType As ParserObjectEnum = ParserObjectEnum.Member
    Dim parentObj As ParserObject
    Dim xMemberRoot As System.Xml.XmlElement = Nothing
    Dim SourceName As String = "measures area"
    Try
      If mvarDataParserObjects Is Nothing Then _
        mvarDataParserObjects = New ParserObjects(True, True)
      If Cube Is Nothing Then Return mvarDataParserObjects
      If mvarDataParserObjects.Count > 0 Then Return mvarDataParserObjects
      If mvarItemDataAxis Is Nothing Then Return mvarDataParserObjects
      If mvarItemDataAxis.ChildNodes Is Nothing Then Return mvarDataParserObjects
      If mvarItemDataAxis.ChildNodes.Count <= 0 Then Return mvarDataParserObjects
      For Each xItem In mvarItemDataAxis.ChildNodes
        If xItem.Name.Equals("QueryAxisMembers") Then
          xMemberRoot = xItem
          Exit For
        End If
      Next
      If xMemberRoot Is Nothing Then Return mvarDataParserObjects
      If xMemberRoot.ChildNodes Is Nothing Then Return mvarDataParserObjects
      If xMemberRoot.ChildNodes.Count <= 0 Then Return mvarDataParserObjects
      For Each xItem In xMemberRoot.ChildNodes
        parentObj = GetMember(xItem)
        If Not parentObj Is Nothing Then
          mvarDataParserObjects.Add(parentObj)
        Else
          Try
            ' An unresolved QueryAxisMember has only its UniqueName recorded in MissingMembers.
            ' Entries without that attribute, and any exception, are dropped silently.
            If xItem.Name.Equals("QueryAxisMember") Then
              If xItem.Attributes.Count > 0 Then
                Dim xAttributes As System.Xml.XmlAttribute
                For Each xAttributes In xItem.Attributes
                  If xAttributes.Name.Equals("UniqueName") Then
                    MissingMembers.Add(xAttributes.Value)
                    Exit For
                  End If
                Next
              End If
            End If
          Catch ex As Exception
          End Try
        End If
      Next
      Return mvarDataParserObjects
    Finally
    End Try
  End Function
#End Region
End Class
