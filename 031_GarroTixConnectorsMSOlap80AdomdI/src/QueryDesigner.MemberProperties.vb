' Saves the row-axis and column-axis member properties of a parser query into the designer's XML
' query document, and reads them back. The Add methods find or create a QueryRowAxis or
' QueryColumnAxis element under the document root. They clear its ParserMemberProperties container
' and save ItemFile. Then they write one ParserMemberProperty element per property on that axis,
' with a ParserFilterConditions child holding each condition's text as CDATA, and save again. The
' Get methods walk the same layout, match each stored entry to an instance in the passed
' collection by name and unique name, and restore IncludeInMeasure and filter conditions onto that
' instance. Both pairs share QueryDocument, ItemFile and the mvarItemRowAxis and
' mvarItemColumnAxis fields, so the writer and the reader must keep the same element and attribute
' names.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports System.Xml

#End Region

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

#Region " Propiedades "

#End Region

#Region " Métodos "

#Region " Métodos Xml "

    ''' <summary>
    ''' Replaces the saved row-axis property section with the given collection, writing only
    ''' properties whose AxisIndex is onRows, so one collection can hold both axes.
    ''' </summary>
    Public Sub AddRowMemberProperties( _
            ByRef MyParserMemberProperties As ParserMemberProperties)
        Dim ixm As XmlElement
        Dim xcd As XmlCDataSection
        Dim xeMP, xeP, xeFC As XmlElement
        Dim xeF As XmlElement
        Dim MyParserMemberProperty As ParserMemberProperty
        Dim MyParserFilterCondition As ParserFilterCondition

        ' With no document loaded, nothing is cleared or written and ItemFile is not saved.
        If QueryDocument Is Nothing Then
            Exit Sub
        End If

        'Buscamos si hay resultado.
        xeP = Nothing
        xeF = Nothing

        ' When the field is Nothing, a new QueryRowAxis element and an empty
        ' ParserMemberProperties container are appended under the root, and the field keeps the
        ' axis element for later calls.
        If mvarItemRowAxis Is Nothing Then
            mvarItemRowAxis = QueryDocument.CreateElement("QueryRowAxis")
            QueryDocument.DocumentElement.AppendChild(mvarItemRowAxis)
            xeP = QueryDocument.CreateElement(GetType(ParserMemberProperties).Name)
            mvarItemRowAxis.AppendChild(xeP)
        Else
            ' An existing axis element is searched only if it is named QueryRowAxis, and the first
            ' child named ParserMemberProperties becomes the container.
            If mvarItemRowAxis.Name.Equals("QueryRowAxis") AndAlso _
                    Not mvarItemRowAxis.ChildNodes Is Nothing AndAlso _
                    mvarItemRowAxis.ChildNodes.Count > 0 Then
                For Each ixm In mvarItemRowAxis.ChildNodes
                    If ixm.Name.Equals(GetType(ParserMemberProperties).Name) Then
                        xeP = ixm
                        Exit For
                    End If
                Next
            End If
        End If

        ' RemoveAll drops every child and attribute of an existing container, so the section is
        ' replaced rather than merged with earlier saves.
        If xeP Is Nothing Then
            xeP = QueryDocument.CreateElement(GetType(ParserMemberProperties).Name)
            mvarItemRowAxis.AppendChild(xeP)
        ElseIf Not xeP.ChildNodes Is Nothing AndAlso _
                xeP.ChildNodes.Count > 0 Then
            xeP.RemoveAll()
        End If

        ' This save runs before the input checks, so a Nothing or empty collection still persists
        ' the cleared section. For example, passing an empty collection erases all previously
        ' saved row properties from the file.
        QueryDocument.Save(ItemFile)

        If MyParserMemberProperties Is Nothing Then Exit Sub
        If MyParserMemberProperties.Count <= 0 Then Exit Sub

        For Each MyParserMemberProperty In MyParserMemberProperties
            If MyParserMemberProperty.AxisIndex = ParserAxisIndex.onRows Then
                xeF = QueryDocument.CreateElement(GetType(ParserMemberProperty).Name)

                If Not MyParserMemberProperty.Source Is Nothing Then
                    Dim found As Boolean = True

                    ' Select Case True runs the first Case whose expression is True. The
                    ' comparison is on the exact runtime type, so a Source of any other type, a
                    ' subclass included, gets no type attribute.
                    Select Case found
                        Case MyParserMemberProperty.Source.GetType Is GetType(LevelProperty) : xeF.SetAttribute("type", GetType(LevelProperty).Name)
                        Case MyParserMemberProperty.Source.GetType Is GetType(MemberProperty) : xeF.SetAttribute("type", GetType(MemberProperty).Name)
                    End Select
                End If

                xeF.SetAttribute("name", MyParserMemberProperty.Name)
                xeF.SetAttribute("UniqueName", MyParserMemberProperty.PropertyUniqueName)
                ' XmlConvert writes "true" or "false", which XmlConvert.ToBoolean reads back in
                ' the Get methods.
                xeF.SetAttribute("IncludeInMeasure", XmlConvert.ToString(MyParserMemberProperty.IncludeInMeasure))

                ' The ParserFilterConditions element is appended even when the property has no
                ' conditions. This keeps it as the first child of each property element, which is
                ' where the Get methods look for it.
                xeMP = QueryDocument.CreateElement(GetType(ParserFilterConditions).Name)

                If Not MyParserMemberProperty.FilterConditions Is Nothing AndAlso _
                        MyParserMemberProperty.FilterConditions.Count > 0 Then
                    For Each MyParserFilterCondition In MyParserMemberProperty.FilterConditions
                        xeFC = QueryDocument.CreateElement(GetType(ParserFilterCondition).Name)
                        ' A CDATA section stores the BuildString text without escaping. On load,
                        ' ParserFilterCondition.ParseString parses that same text back.
                        xcd = QueryDocument.CreateCDataSection(MyParserFilterCondition.BuildString)
                        xeFC.AppendChild(xcd)
                        xeMP.AppendChild(xeFC)
                    Next
                End If

                xeF.AppendChild(xeMP)

                xeP.AppendChild(xeF)
            End If
        Next

        ' A second save persists the new property elements to the same ItemFile as the first save.
        QueryDocument.Save(ItemFile)
    End Sub

    ''' <summary>
    ''' Column-axis counterpart of AddRowMemberProperties, with the same layout under
    ''' QueryColumnAxis and only onColumns properties written. Keep it in step with
    ''' GetColumnMemberProperties.
    ''' </summary>
    Public Sub AddColumnMemberProperties( _
            ByRef MyParserMemberProperties As ParserMemberProperties)
        Dim ixm As XmlElement
        Dim xcd As XmlCDataSection
        Dim xeMP, xeP, xeFC As XmlElement
        Dim xeF As XmlElement
        Dim MyParserMemberProperty As ParserMemberProperty
        Dim MyParserFilterCondition As ParserFilterCondition

        If QueryDocument Is Nothing Then
            Exit Sub
        End If

        'Buscamos si hay resultado.
        xeP = Nothing
        xeF = Nothing

        ' Creates and keeps the column-axis element with an empty container when none exists yet.
        If mvarItemColumnAxis Is Nothing Then
            mvarItemColumnAxis = QueryDocument.CreateElement("QueryColumnAxis")
            QueryDocument.DocumentElement.AppendChild(mvarItemColumnAxis)
            xeP = QueryDocument.CreateElement(GetType(ParserMemberProperties).Name)
            mvarItemColumnAxis.AppendChild(xeP)
        Else
            If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") AndAlso _
                    Not mvarItemColumnAxis.ChildNodes Is Nothing AndAlso _
                    mvarItemColumnAxis.ChildNodes.Count > 0 Then
                For Each ixm In mvarItemColumnAxis.ChildNodes
                    If ixm.Name.Equals(GetType(ParserMemberProperties).Name) Then
                        xeP = ixm
                        Exit For
                    End If
                Next
            End If
        End If

        ' Creates the container if missing, or clears an existing one so only this call's
        ' properties remain.
        If xeP Is Nothing Then
            xeP = QueryDocument.CreateElement(GetType(ParserMemberProperties).Name)
            mvarItemColumnAxis.AppendChild(xeP)
        ElseIf Not xeP.ChildNodes Is Nothing AndAlso _
                xeP.ChildNodes.Count > 0 Then
            xeP.RemoveAll()
        End If

        ' Saves the cleared section even if the collection turns out to be Nothing or empty below.
        QueryDocument.Save(ItemFile)

        If MyParserMemberProperties Is Nothing Then Exit Sub
        If MyParserMemberProperties.Count <= 0 Then Exit Sub

        For Each MyParserMemberProperty In MyParserMemberProperties
            ' Properties of any other axis are skipped here and belong to the row-axis writer.
            If MyParserMemberProperty.AxisIndex = ParserAxisIndex.onColumns Then
                xeF = QueryDocument.CreateElement(GetType(ParserMemberProperty).Name)

                If Not MyParserMemberProperty.Source Is Nothing Then
                    Dim found As Boolean = True
                    Select Case found
                        Case MyParserMemberProperty.Source.GetType Is GetType(LevelProperty) : xeF.SetAttribute("type", GetType(LevelProperty).Name)
                        Case MyParserMemberProperty.Source.GetType Is GetType(MemberProperty) : xeF.SetAttribute("type", GetType(MemberProperty).Name)
                    End Select
                End If

                xeF.SetAttribute("name", MyParserMemberProperty.Name)
                xeF.SetAttribute("UniqueName", MyParserMemberProperty.PropertyUniqueName)
                xeF.SetAttribute("IncludeInMeasure", XmlConvert.ToString(MyParserMemberProperty.IncludeInMeasure))

                ' Always written, even with no conditions, so it stays the first child that
                ' GetColumnMemberProperties checks.
                xeMP = QueryDocument.CreateElement(GetType(ParserFilterConditions).Name)

                If Not MyParserMemberProperty.FilterConditions Is Nothing AndAlso _
                        MyParserMemberProperty.FilterConditions.Count > 0 Then
                    For Each MyParserFilterCondition In MyParserMemberProperty.FilterConditions
                        xeFC = QueryDocument.CreateElement(GetType(ParserFilterCondition).Name)
                        xcd = QueryDocument.CreateCDataSection(MyParserFilterCondition.BuildString)
                        xeFC.AppendChild(xcd)
                        xeMP.AppendChild(xeFC)
                    Next
                End If

                xeF.AppendChild(xeMP)

                xeP.AppendChild(xeF)
            End If
        Next

        QueryDocument.Save(ItemFile)
    End Sub

    ''' <summary>
    ''' Builds no new properties from the file. Each stored row entry is looked up in the passed
    ''' collection, and the matching instance is updated in place, then added to a new result
    ''' collection. Entries with no match are dropped, and the result is never Nothing.
    ''' </summary>
    Public Function GetRowMemberProperties(ByRef MyParserMemberProperties As ParserMemberProperties) _
            As ParserMemberProperties
        Dim xeM, xeMP As XmlElement
        Dim MyParserMemberProperty As ParserMemberProperty
        Dim MyParserFilterCondition As ParserFilterCondition
        Dim xa As XmlAttribute
        Dim Result As New ParserMemberProperties
        Dim xe As XmlElement
        Dim Found As Boolean

        Dim mName, mUniqueName As String

        Dim xec As XmlCDataSection

        Dim ip As Boolean

        ' Each of these early exits returns the empty Result, including when the row axis has not
        ' been created.
        If MyParserMemberProperties Is Nothing Then Return Result
        If MyParserMemberProperties.Count <= 0 Then Return Result
        If mvarItemRowAxis Is Nothing Then Return Result
        If mvarItemRowAxis.ChildNodes Is Nothing Then Return Result
        If mvarItemRowAxis.ChildNodes.Count <= 0 Then Return Result

        xe = Nothing

        ' Uses the same first-match rule as the writer to find the ParserMemberProperties
        ' container.
        For Each xeM In mvarItemRowAxis.ChildNodes
            If xeM.Name.Equals(GetType(ParserMemberProperties).Name) Then
                xe = xeM
                Exit For
            End If
        Next

        If xe Is Nothing Then Return Result
        If xe.ChildNodes Is Nothing Then Return Result
        If xe.ChildNodes.Count <= 0 Then Return Result

        For Each xeMP In xe.ChildNodes
            If xeMP.Name.Equals(GetType(ParserMemberProperty).Name) AndAlso _
                    xeMP.Attributes.Count > 0 Then
                ' Assigning Nothing to a Boolean makes it False, so a missing IncludeInMeasure
                ' attribute reads as false. A missing name or UniqueName stays an empty string for
                ' the lookup.
                mName = "" : mUniqueName = "" : Found = Nothing
                MyParserMemberProperty = Nothing

                Try
                    For Each xa In xeMP.Attributes
                        Select Case xa.Name
                            Case "name" : mName = xa.Value
                            Case "UniqueName" : mUniqueName = xa.Value
                            Case "IncludeInMeasure" : Found = XmlConvert.ToBoolean(xa.Value)
                        End Select
                    Next

                    ' Matches on both name and unique name, so an entry whose property is no
                    ' longer in the passed collection yields Nothing and is skipped.
                    MyParserMemberProperty = MyParserMemberProperties(mName, mUniqueName)

                    ' Only ever sets True. A stored false leaves the instance's current value
                    ' alone, so an instance already True stays True when the file says false.
                    If Found Then
                        If Not MyParserMemberProperty Is Nothing Then MyParserMemberProperty.IncludeInMeasure = True
                    End If

                    If Not MyParserMemberProperty Is Nothing Then
                        ' Only the first child is examined, matching the layout the Add methods
                        ' write.
                        If Not xeMP.ChildNodes Is Nothing AndAlso _
                                xeMP.ChildNodes.Count > 0 AndAlso _
                                xeMP.ChildNodes(0).Name.Equals(GetType(ParserFilterConditions).Name) Then

                            xeM = xeMP.ChildNodes(0)

                            If Not xeM.ChildNodes Is Nothing AndAlso _
                                    xeM.ChildNodes.Count > 0 Then
                                ' Reuses xe as the loop variable. The outer For Each already holds
                                ' its enumerator, so reassigning xe does not change the outer
                                ' iteration.
                                For Each xe In xeM
                                    MyParserFilterCondition = Nothing
                                    xec = Nothing : ip = False

                                    ' A condition is kept only when the element is named
                                    ' ParserFilterCondition, its first child is non-empty CDATA,
                                    ' and ParseString returns True. Anything else is skipped
                                    ' without error.
                                    If xe.Name.Equals(GetType(ParserFilterCondition).Name) Then
                                        If Not xe.ChildNodes Is Nothing AndAlso _
                                                xe.ChildNodes.Count > 0 AndAlso _
                                                xe.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                            xec = xe.ChildNodes(0)

                                            If Not xec.Value = "" Then
                                                MyParserFilterCondition = New ParserFilterCondition
                                                ip = MyParserFilterCondition.ParseString(xec.Value)
                                            End If
                                        End If
                                    End If

                                    If Not MyParserFilterCondition Is Nothing AndAlso _
                                            ip Then
                                        ' Passed to FilterConditions.Add on the instance without
                                        ' clearing that collection first.
                                        MyParserMemberProperty.FilterConditions.Add(MyParserFilterCondition)
                                    End If
                                Next

                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception, such as ToBoolean failing on an IncludeInMeasure value other
                    ' than true, false, 1 or 0, discards only this entry and the loop continues.
                    ' Changes already made to the matched instance, such as IncludeInMeasure set
                    ' to True or conditions added before the failure, are not undone.
                    mName = "" : mUniqueName = "" : Found = Nothing
                    MyParserMemberProperty = Nothing
                End Try

                ' Only entries that matched an instance and raised no exception reach the result.
                If Not MyParserMemberProperty Is Nothing Then _
                        Result.Add(MyParserMemberProperty)

            End If
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Column-axis counterpart of GetRowMemberProperties, reading under the column-axis field with
    ''' the same matching and in-place update rules.
    ''' </summary>
    Public Function GetColumnMemberProperties(ByRef MyParserMemberProperties As ParserMemberProperties) _
            As ParserMemberProperties
        Dim xeM, xeMP As XmlElement
        Dim mName, mUniqueName As String
        Dim MyParserMemberProperty As ParserMemberProperty
        Dim MyParserFilterCondition As ParserFilterCondition
        Dim Result As New ParserMemberProperties
        Dim xa As XmlAttribute
        Dim xe As XmlElement
        Dim Found As Boolean

        Dim xec As XmlCDataSection

        Dim ip As Boolean

        ' Returns the empty Result when there is nothing to match against or no column axis
        ' section exists.
        If MyParserMemberProperties Is Nothing Then Return Result
        If MyParserMemberProperties.Count <= 0 Then Return Result
        If mvarItemColumnAxis Is Nothing Then Return Result
        If mvarItemColumnAxis.ChildNodes Is Nothing Then Return Result
        If mvarItemColumnAxis.ChildNodes.Count <= 0 Then Return Result

        xe = Nothing

        For Each xeM In mvarItemColumnAxis.ChildNodes
            If xeM.Name.Equals(GetType(ParserMemberProperties).Name) Then
                xe = xeM
                Exit For
            End If
        Next

        If xe Is Nothing Then Return Result
        If xe.ChildNodes Is Nothing Then Return Result
        If xe.ChildNodes.Count <= 0 Then Return Result

        For Each xeMP In xe.ChildNodes
            If xeMP.Name.Equals(GetType(ParserMemberProperty).Name) AndAlso _
                    xeMP.Attributes.Count > 0 Then
                mName = "" : mUniqueName = "" : Found = Nothing
                MyParserMemberProperty = Nothing

                Try
                    For Each xa In xeMP.Attributes
                        Select Case xa.Name
                            Case "name" : mName = xa.Value
                            Case "UniqueName" : mUniqueName = xa.Value
                            ' Only the value "true" or "1" leads to IncludeInMeasure being set,
                            ' and any unparsable value goes to the Catch below.
                            Case "IncludeInMeasure" : Found = XmlConvert.ToBoolean(xa.Value)
                        End Select
                    Next

                    MyParserMemberProperty = MyParserMemberProperties(mName, mUniqueName)

                    ' As on rows, a stored false never clears IncludeInMeasure on the instance.
                    If Found Then
                        If Not MyParserMemberProperty Is Nothing Then MyParserMemberProperty.IncludeInMeasure = True
                    End If

                    If Not MyParserMemberProperty Is Nothing Then
                        If Not xeMP.ChildNodes Is Nothing AndAlso _
                                xeMP.ChildNodes.Count > 0 AndAlso _
                                xeMP.ChildNodes(0).Name.Equals(GetType(ParserFilterConditions).Name) Then

                            xeM = xeMP.ChildNodes(0)

                            If Not xeM.ChildNodes Is Nothing AndAlso _
                                    xeM.ChildNodes.Count > 0 Then
                                ' Each child of the conditions container is checked separately,
                                ' and conditions that fail to parse are left out.
                                For Each xe In xeM
                                    MyParserFilterCondition = Nothing
                                    xec = Nothing : ip = False

                                    If xe.Name.Equals(GetType(ParserFilterCondition).Name) Then
                                        If Not xe.ChildNodes Is Nothing AndAlso _
                                                xe.ChildNodes.Count > 0 AndAlso _
                                                xe.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                            xec = xe.ChildNodes(0)

                                            If Not xec.Value = "" Then
                                                MyParserFilterCondition = New ParserFilterCondition
                                                ' ip stays False unless ParseString succeeds, which
                                                ' keeps half-parsed conditions out of
                                                ' FilterConditions.
                                                ip = MyParserFilterCondition.ParseString(xec.Value)
                                            End If
                                        End If
                                    End If

                                    If Not MyParserFilterCondition Is Nothing AndAlso _
                                            ip Then
                                        MyParserMemberProperty.FilterConditions.Add(MyParserFilterCondition)
                                    End If
                                Next

                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Drops only the failing column entry, while earlier in-place changes to the
                    ' matched instance remain.
                    mName = "" : mUniqueName = "" : Found = Nothing
                    MyParserMemberProperty = Nothing
                End Try

                ' Unmatched or failed entries are left out of the returned collection.
                If Not MyParserMemberProperty Is Nothing Then _
                        Result.Add(MyParserMemberProperty)

            End If
        Next

        Return Result
    End Function

#End Region

#End Region

End Class
