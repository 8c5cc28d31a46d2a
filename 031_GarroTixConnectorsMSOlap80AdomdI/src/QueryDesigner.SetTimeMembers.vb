' Turns the child elements of an XML definition node into time-calculation objects bound to one
' member: parallel-period definitions always, and periods-to-date definitions when the member is a
' plain Member. Each overload walks the children of MyParent, switches on the element name, reads
' the attributes of each nested definition, resolves the level through Cube.LevelFromUniqueName
' and adds an object only when a level object came back. The collections and the default aggregate
' name are passed ByRef, so the caller gets back the collections created here as well as the name
' read from the XML. MyParent must not be Nothing, because its ChildNodes are read with no check
' on MyParent itself.
#Region " Options "

Option Explicit On
Option Strict On

#End Region
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.Xml

Imports System.Windows.Forms

Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.OleDb.AdomdConstants
Imports GarroTix.Connectors.OleDb.AdomdQueryContext
Imports GarroTix.Utility
Imports s_s = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports s_c = GarroTix.Connectors.OleDb.AdomdConstants
Imports s_d = GarroTix.Common.Definitions

#End Region
Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region " Private Sub SetTimeMembers "

    ''' <summary>
    ''' Member overload. It fills MyCPParallelPeriods from "ParallelPeriods" children and
    ''' MyCPPeriodsToDates from "PeriodsToDates" children, and leaves MyDefaultAggregateName
    ''' unchanged unless a ParallelPeriods element carries a usable name. New items are appended to
    ''' whatever the passed collections already hold.
    ''' </summary>
    Private Sub SetTimeMembers( _
                 ByRef MyMember As s_s.Member, _
                 ByRef MyParent As XmlElement, _
                 ByRef MyCPParallelPeriods As s_s.CPParallelPeriods, _
                 ByRef MyCPPeriodsToDates As s_s.CPPeriodsToDates, _
            Optional ByRef MyDefaultAggregateName As String = "")

        'set defaults
        If MyCPParallelPeriods Is Nothing Then
            ' creating the collections before the early returns means the caller always gets
            ' non-Nothing collections back, even when the XML holds no definitions.
            MyCPParallelPeriods = New s_s.CPParallelPeriods
        End If

        If MyCPPeriodsToDates Is Nothing Then
            MyCPPeriodsToDates = New s_s.CPPeriodsToDates
        End If

        ' with no children there is nothing to read, and the collections stay as they were,
        ' possibly just created empty above.
        If MyParent.ChildNodes Is Nothing Then
            Return

        ElseIf MyParent.ChildNodes.Count <= 0 Then
            Return
        End If

        ' the loop variable is typed XmlElement, so the children of MyParent are expected to be
        ' elements only; element names other than the two handled below are ignored.
        For Each _XmlNode1 As System.Xml.XmlElement In MyParent.ChildNodes

            Select Case _XmlNode1.Name

                ' each ParallelPeriods element can set the default aggregate name and add any
                ' number of parallel periods; when several such elements are present, the name
                ' read from the last one wins.
                Case "ParallelPeriods"
                    If _XmlNode1.ChildNodes Is Nothing OrElse _
                       _XmlNode1.ChildNodes.Count <= 0 Then

                        'there are no children node, 
                        'there is no need to further processing, 
                        '(does not qualify for parallel period definition, 
                        'does not touch the collection)
                        Continue For
                    End If

                    'obtain the name of the definition
                    If _XmlNode1.Attributes IsNot Nothing AndAlso _
                       _XmlNode1.Attributes.Count > 0 AndAlso _
                       _XmlNode1.Attributes(0).Name = "name" Then

                        ' the name is taken only when "name" is the first attribute, so an element
                        ' like <ParallelPeriods type="x" name="Total"> leaves
                        ' MyDefaultAggregateName untouched; a blank or whitespace value clears it
                        ' to "".
                        If _XmlNode1.Attributes(0).Value Is Nothing Then
                            MyDefaultAggregateName = ""

                        ElseIf _XmlNode1.Attributes(0).Value.Trim = "" Then
                            MyDefaultAggregateName = ""

                        Else
                            MyDefaultAggregateName = _XmlNode1.Attributes(0).Value
                        End If

                    End If

                    '===============================================================
                    'for every ParallelPeriodDefinitions
                    For Each _XmlNode2 As System.Xml.XmlElement In _XmlNode1.ChildNodes

                        ' definition elements with no attributes cannot name a level and are
                        ' skipped.
                        If _XmlNode2.Attributes.Count > 0 Then
                            Dim _LevelUniqueName As String = ""
                            Dim _ParallelPeriodName As String = ""
                            Dim _Level As s_s.Level = Nothing
                            Dim _Lag As Integer = 0
                            ' these locals are reset for every definition element, so a missing
                            ' attribute falls back to an empty name, lag 0 and the Default option.
                            Dim _CPOption As s_s.CPParallelPeriod.CPOption = s_s.CPParallelPeriod.CPOption.Default

                            'verify each attribute
                            For Each _Attr As XmlAttribute In _XmlNode2.Attributes
                                Select Case _Attr.Name
                                    Case "LevelUniqueName"
                                        If _Attr.Value Is Nothing Then
                                            _LevelUniqueName = ""
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _LevelUniqueName = ""
                                            Else
                                                _LevelUniqueName = _Attr.Value
                                            End If
                                        End If

                                        'check whether we can obtain the level
                                        If _LevelUniqueName <> "" Then
                                            ' the level is looked up right when its attribute is
                                            ' read; a blank LevelUniqueName leaves _Level as
                                            ' Nothing, and the definition is then dropped below.
                                            _Level = Cube.LevelFromUniqueName(_LevelUniqueName)
                                        End If

                                    Case "Lag"
                                        If _Attr.Value Is Nothing Then
                                            _Lag = 0
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _Lag = 0
                                            Else
                                                ' a non-numeric lag such as "abc" keeps the value 0;
                                                ' CInt rounds fractional text, so "1.5" and "2.5"
                                                ' both give 2.
                                                If IsNumeric(_Attr.Value) Then
                                                    _Lag = CInt(_Attr.Value)
                                                End If
                                            End If
                                        End If

                                    Case "type"
                                        If _Attr.Value Is Nothing Then
                                            _CPOption = CType(0, s_s.CPParallelPeriod.CPOption)
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _CPOption = CType(0, s_s.CPParallelPeriod.CPOption)
                                            Else
                                                ' only the exact, trimmed enum name
                                                ' "SharedChainLength" is recognised
                                                ' (case-sensitive); any other non-blank text keeps
                                                ' Default, while blank or missing text sets the enum
                                                ' value zero.
                                                If _Attr.Value.Trim = s_s.CPParallelPeriod.CPOption.SharedChainLength.ToString Then
                                                    _CPOption = s_s.CPParallelPeriod.CPOption.SharedChainLength
                                                End If
                                            End If
                                        End If

                                    Case "name"
                                        If _Attr.Value Is Nothing Then
                                            _ParallelPeriodName = ""
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _ParallelPeriodName = ""
                                            Else
                                                _ParallelPeriodName = _Attr.Value
                                            End If
                                        End If
                                End Select
                            Next

                            ' a definition is added only when its level was resolved; lag, option
                            ' and name alone are not enough.
                            If Not (_Level Is Nothing) Then
                                ' the name is assigned after construction and is "" when the name
                                ' attribute is missing or blank.
                                Dim _CPParallelPeriod As s_s.CPParallelPeriod = New s_s.CPParallelPeriod(MyMember, _Level, _Lag, _CPOption)
                                _CPParallelPeriod.Name = _ParallelPeriodName
                                MyCPParallelPeriods.Add(_CPParallelPeriod)
                            End If
                        End If
                    Next
                    'for every ParallelPeriodDefinitions
                    '===============================================================

                Case "PeriodsToDates"
                    ' PeriodsToDates elements with no children are skipped without touching
                    ' MyCPPeriodsToDates.
                    If _XmlNode1.ChildNodes Is Nothing Then
                        Continue For

                    ElseIf _XmlNode1.ChildNodes.Count <= 0 Then
                        Continue For
                    End If

                    '===============================================================
                    'for every PeriodsToDates definition
                    For Each _XmlNode2 As System.Xml.XmlElement In _XmlNode1.ChildNodes

                        ' for a periods-to-date definition only LevelUniqueName matters; every
                        ' other attribute is ignored.
                        If _XmlNode2.Attributes.Count > 0 Then
                            Dim _LevelUniqueName As String = ""
                            Dim _Level As s_s.Level = Nothing

                            'verify each attribute
                            For Each _Attr As XmlAttribute In _XmlNode2.Attributes

                                ' attribute order does not matter here, because each attribute is
                                ' tested by name and not by position.
                                If _Attr.Name = "LevelUniqueName" Then

                                    If _Attr.Value Is Nothing Then
                                        _LevelUniqueName = ""
                                    Else
                                        If _Attr.Value.Trim = "" Then
                                            _LevelUniqueName = ""
                                        Else
                                            _LevelUniqueName = _Attr.Value
                                        End If
                                    End If

                                    'check whether we can obtain the level
                                    If _LevelUniqueName <> "" Then
                                        _Level = Cube.LevelFromUniqueName(_LevelUniqueName)
                                    End If

                                End If

                            Next

                            ' as with parallel periods, nothing is added when no level was
                            ' obtained, so <PeriodsToDate LevelUniqueName=" "/> contributes
                            ' nothing.
                            If Not (_Level Is Nothing) Then
                                ' a periods-to-date item needs only the member and the level; it
                                ' takes no lag, option or name.
                                Dim _PeriodsToDate As s_s.CPPeriodsToDate = New s_s.CPPeriodsToDate(MyMember, _Level)
                                MyCPPeriodsToDates.Add(_PeriodsToDate)
                            End If

                        End If
                    Next
                    'for every PeriodsToDates definition
                    '===============================================================

            End Select
        Next

    End Sub

    ''' <summary>
    ''' RangeMember overload. It has no periods-to-date collection, so PeriodsToDates elements fall
    ''' through the Select Case and are ignored; otherwise parallel periods are parsed the same way
    ''' as in the Member overload.
    ''' </summary>
    Private Sub SetTimeMembers( _
                 ByRef MyMember As s_s.RangeMember, _
                 ByRef MyParent As XmlElement, _
                 ByRef MyCPParallelPeriods As s_s.CPParallelPeriods, _
       Optional ByRef MyDefaultAggregateName As String = "")

        'set defaults
        If MyCPParallelPeriods Is Nothing Then
            ' as in the Member overload, the collection is created before the early returns, so
            ' the caller never gets Nothing back.
            MyCPParallelPeriods = New s_s.CPParallelPeriods
        End If

        If MyParent.ChildNodes Is Nothing Then
            Return

        ElseIf MyParent.ChildNodes.Count <= 0 Then
            Return
        End If

        ' only "ParallelPeriods" children are handled; all other element names, PeriodsToDates
        ' included, are passed over.
        For Each _XmlNode1 As System.Xml.XmlElement In MyParent.ChildNodes

            Select Case _XmlNode1.Name

                Case "ParallelPeriods"
                    If _XmlNode1.ChildNodes Is Nothing Then
                        ' As in the Member overload, an empty ParallelPeriods element is
                        ' skipped, so sibling elements after it are still read.
                        Continue For
                    ElseIf _XmlNode1.ChildNodes.Count <= 0 Then
                        Continue For
                    End If

                    'obtain the name of the definition
                    If _XmlNode1.Attributes IsNot Nothing AndAlso _
                       _XmlNode1.Attributes.Count > 0 AndAlso _
                       _XmlNode1.Attributes(0).Name = "name" Then

                        ' as above, only a "name" attribute in first position sets the default
                        ' aggregate name, and a blank value clears it to "".
                        If _XmlNode1.Attributes(0).Value Is Nothing Then
                            MyDefaultAggregateName = ""

                        ElseIf _XmlNode1.Attributes(0).Value.Trim = "" Then
                            MyDefaultAggregateName = ""

                        Else
                            MyDefaultAggregateName = _XmlNode1.Attributes(0).Value
                        End If
                    End If

                    '===============================================================
                    'for every ParallelPeriodDefinitions
                    For Each _XmlNode2 As System.Xml.XmlElement In _XmlNode1.ChildNodes

                        ' attribute-less definition elements are skipped, because without
                        ' LevelUniqueName no level can be found.
                        If _XmlNode2.Attributes.Count > 0 Then
                            Dim _LevelUniqueName As String = ""
                            Dim _ParallelPeriodName As String = ""
                            Dim _Level As s_s.Level = Nothing
                            Dim _Lag As Integer = 0
                            Dim _CPOption As s_s.CPParallelPeriod.CPOption = s_s.CPParallelPeriod.CPOption.Default

                            'verify each attribute
                            For Each _Attr As XmlAttribute In _XmlNode2.Attributes
                                Select Case _Attr.Name
                                    Case "LevelUniqueName"
                                        If _Attr.Value Is Nothing Then
                                            _LevelUniqueName = ""
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _LevelUniqueName = ""
                                            Else
                                                _LevelUniqueName = _Attr.Value
                                            End If
                                        End If

                                        'check whether we can obtain the level
                                        If _LevelUniqueName <> "" Then
                                            _Level = Cube.LevelFromUniqueName(_LevelUniqueName)
                                        End If

                                    Case "Lag"
                                        If _Attr.Value Is Nothing Then
                                            _Lag = 0
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _Lag = 0
                                            Else
                                                If IsNumeric(_Attr.Value) Then
                                                    ' the same lag rule applies: numeric text is
                                                    ' converted with CInt, and anything else leaves 0.
                                                    _Lag = CInt(_Attr.Value)
                                                End If
                                            End If
                                        End If

                                    Case "type"
                                        If _Attr.Value Is Nothing Then
                                            _CPOption = CType(0, s_s.CPParallelPeriod.CPOption)
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _CPOption = CType(0, s_s.CPParallelPeriod.CPOption)
                                            Else
                                                ' only the trimmed text "SharedChainLength" switches
                                                ' the option; unrecognised text leaves Default in
                                                ' place.
                                                If _Attr.Value.Trim = s_s.CPParallelPeriod.CPOption.SharedChainLength.ToString Then
                                                    _CPOption = s_s.CPParallelPeriod.CPOption.SharedChainLength
                                                End If
                                            End If
                                        End If

                                    Case "name"
                                        If _Attr.Value Is Nothing Then
                                            _ParallelPeriodName = ""
                                        Else
                                            If _Attr.Value.Trim = "" Then
                                                _ParallelPeriodName = ""
                                            Else
                                                _ParallelPeriodName = _Attr.Value
                                            End If
                                        End If
                                End Select
                            Next

                            ' the range member is passed to the constructor in place of a plain
                            ' member; unresolved levels again mean no entry.
                            If Not (_Level Is Nothing) Then
                                Dim _CPParallelPeriod As s_s.CPParallelPeriod = New s_s.CPParallelPeriod(MyMember, _Level, _Lag, _CPOption)
                                _CPParallelPeriod.Name = _ParallelPeriodName
                                ' entries are appended after any already in the collection, in the
                                ' order the definition elements appear in the XML.
                                MyCPParallelPeriods.Add(_CPParallelPeriod)
                            End If
                        End If
                    Next
                    'for every ParallelPeriodDefinitions
                    '===============================================================

            End Select
        Next

    End Sub

#End Region

End Class
