' Reads and writes a query history item's display settings, which live as elements inside its
' parent query's XML document: measure styles, axis-member exceptions, the grid display mode and
' free-text comments. The read side walks the QueryAxisMember children of a settings element. It
' pulls CDATA text from known child elements into QueryMeasureStyle or QueryException objects and
' keeps only the ones that pass validation in cached collections. The write side edits the same
' nodes and then, in most cases, saves the whole parent document to the parent's item file.
' PrepareMeasureStyles joins the two: it triggers a parse, then copies saved styles onto live
' measures by unique name.
Imports System.Drawing.Image
Imports GarroTix.Orion

Imports System.Xml
Imports System.Math
Imports GarroTix.Utility.MyStrings
Imports System.Xml.XPath
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Common.Object
Imports Microsoft.AnalysisServices
Imports GarroTix.MiniGraph

Partial Public Class QueryHistory
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements Server.ILocalization


#Region "Variables"
    ' element parent

#End Region

#Region "Properties"

#Region "Exceptions"


    ''' <summary>
    ''' Parses the exceptions element again on every read and appends each valid exception to
    ''' mvarQueryExceptions. The result is True whenever that collection holds anything afterwards,
    ''' which includes entries added by earlier reads.
    ''' </summary>
    Public ReadOnly Property IsExceptionDefined() As Boolean Implements IQueryTableStyle.IsExceptionDefined
        Get
            ' The element must exist, be named QueryExceptionsStyles and have children; otherwise
            ' the answer is False and the collection is not touched.
            If mvarItemQueryExceptionsStyle Is Nothing Then Return False
            If mvarItemQueryExceptionsStyle.Name.Equals("QueryExceptionsStyles") = False Then Return False
            If mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then Return False
            If mvarItemQueryExceptionsStyle.ChildNodes.Count = 0 Then Return False

            'load exceptions
            If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then
                dim myQEnum As IEnumerator = mvarItemQueryExceptionsStyle.ChildNodes.GetEnumerator()
                Dim myEle As XmlElement
                While myQEnum.MoveNext
                    ' Each child is cast to XmlElement, so the code expects the exceptions element
                    ' and each QueryAxisMember to contain only element nodes.
                    myEle = CType(myQEnum.Current, XmlElement)
                    ' Only QueryAxisMember children that have at least one child become
                    ' exceptions; children with any other name are skipped.
                    If myEle.Name.Equals("QueryAxisMember") Then
                        If myEle.ChildNodes.Count > 0 Then
                            Dim myException As New QueryException
                            dim myNumEnum As IEnumerator = myEle.ChildNodes.GetEnumerator
                            Dim myChildEle As XmlElement
                            While myNumEnum.MoveNext
                                myChildEle = CType(myNumEnum.Current, XmlElement)
                                Select Case myChildEle.Name
                                    ' Each field is read only from a CDATA first child. A missing
                                    ' or empty element sets an empty string, while a first child
                                    ' of another node type leaves the property at whatever
                                    ' QueryException starts with.
                                    Case "MemberUniqueName"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.ItemUniqueName = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.ItemUniqueName = ""
                                            Else
                                                ' Types are compared by their full-name strings,
                                                ' which has the same effect as an exact type check.
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionUniqueNameMaxValue As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myException.ItemUniqueName = mySectionUniqueNameMaxValue.Value
                                                End If
                                            End If
                                        End If
                                    Case "MemberCaption"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.ItemName = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.ItemName = ""
                                            Else
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionMaxName As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myException.ItemName = mySectionMaxName.Value
                                                End If
                                            End If
                                        End If
                                    Case "QueryExceptionMaxStyle"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.MaxStyle = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.MaxStyle = ""
                                            Else
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionMaxStyle As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myException.MaxStyle = mySectionMaxStyle.Value
                                                End If
                                            End If
                                        End If
                                    Case "QueryExceptionMinStyle"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.MinStyle = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.MinStyle = ""
                                            Else
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionMinStyle As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myException.MinStyle = mySectionMinStyle.Value
                                                End If
                                            End If
                                        End If
                                    ' Worked example: a CDATA of "12.5" sets MaxValue to 12.5,
                                    ' while "n/a" or an empty element sets IsMaxValueNull instead,
                                    ' so an exception can leave either bound open.
                                    Case "QueryExceptionMaxValue"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.IsMaxValueNull = True
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.IsMaxValueNull = True
                                            Else
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionMaxStyle As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    If IsNumeric(mySectionMaxStyle.Value) Then
                                                        myException.MaxValue = XmlConvert.ToDouble(mySectionMaxStyle.Value)
                                                    Else
                                                        myException.IsMaxValueNull = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case "QueryExceptionMinValue"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myException.IsMinValueNull = True
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myException.IsMinValueNull = True
                                            Else
                                                If myChildEle.ChildNodes(0).GetType.FullName = GetType(XmlCDataSection).FullName Then
                                                    Dim mySectionMinStyle As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    If IsNumeric(mySectionMinStyle.Value) Then
                                                        myException.MinValue = XmlConvert.ToDouble(mySectionMinStyle.Value)
                                                    Else
                                                        myException.IsMinValueNull = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            End While
                            ' Only exceptions that QueryException.IsValidDocument accepts are
                            ' kept; the rest are dropped silently.
                            If myException.IsValidDocument = True Then
                                mvarQueryExceptions.Add(myException)
                            End If
                        End If
                    End If
                End While
            End If

            Return mvarQueryExceptions.Count > 0

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Always returns an empty string, and SetParametersMdx discards its argument, so parameter MDX
    ''' is never stored by this class.
    ''' </summary>
    Public Function GetParameterMdx() As String Implements IQueryTableStyle.GetParameterMdx
        Return ""
    End Function

    Public Sub SetParametersMdx(ByVal MyMdx As String) Implements IQueryTableStyle.SetParametersMdx
    End Sub

    ''' <summary>
    ''' Get the display mode of the cube (grid)
    ''' </summary>
    Public Property QueryDisplayMode() As QueryContext.DisplayModeEnum Implements IQueryDisplayMode.QueryDisplayMode
        Get
            ' Any missing, misnamed or blank first attribute falls back to Mixed. Only the first
            ' attribute is examined, and it must be named "value".
            If mvarItemTableDisplayMode Is Nothing Then Return QueryContext.DisplayModeEnum.Mixed
            If mvarItemTableDisplayMode.Attributes.Count <= 0 Then Return QueryContext.DisplayModeEnum.Mixed
            If mvarItemTableDisplayMode.Attributes.Item(0).Name = "value" = False Then Return QueryContext.DisplayModeEnum.Mixed
            If mvarItemTableDisplayMode.Attributes(0).Value Is Nothing Then Return QueryContext.DisplayModeEnum.Mixed
            If mvarItemTableDisplayMode.Attributes(0).Value.Trim = "" Then Return QueryContext.DisplayModeEnum.Mixed
            Dim myStr As String = mvarItemTableDisplayMode.Attributes(0).Value
            ' None and MemberIdMemberCaption are matched through their written names, while Mixed
            ' and Automatic are matched by enum name. An unrecognised text, and "Automatic"
            ' itself, both yield Mixed.
            If myStr = QueryContext.DisplayModeNames.WrittenName(QueryContext.DisplayModeEnum.None) Then Return QueryContext.DisplayModeEnum.None
            If myStr = QueryContext.DisplayModeEnum.Mixed.ToString Then Return QueryContext.DisplayModeEnum.Mixed
            If myStr = QueryContext.DisplayModeNames.WrittenName(QueryContext.DisplayModeEnum.MemberIdMemberCaption) Then Return QueryContext.DisplayModeEnum.MemberIdMemberCaption
            If myStr = QueryContext.DisplayModeEnum.Automatic.ToString Then Return QueryContext.DisplayModeEnum.Mixed
            Return QueryContext.DisplayModeEnum.Mixed
        End Get
        Set(ByVal Value As QueryContext.DisplayModeEnum)
            ' SetAttribute adds or overwrites "value" with the written name, and the whole parent
            ' document is then saved to disk. The element must already exist for this to work.
            mvarItemTableDisplayMode.SetAttribute("value", QueryContext.DisplayModeNames.WrittenName(Value))
            Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
        End Set
    End Property


#Region "Measure Styles"

#Region "Query Comments"
    ''' <summary>
    ''' Get/Set the item comments
    ''' </summary>
    Public Overrides Property ItemComments() As String
        Get
            ' Returns the trimmed text of a CDATA first child. A missing element, no children, or
            ' a first child of another type all give an empty string.
            Dim myComments As String = ""
            If mvarItemComments Is Nothing Then Return myComments
            If mvarItemComments.ChildNodes Is Nothing Then Return myComments
            If mvarItemComments.ChildNodes.Count <= 0 Then Return myComments
            If mvarItemComments.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                Dim mySection As XmlCDataSection = CType(mvarItemComments.ChildNodes.Item(0), XmlCDataSection)
                myComments = mySection.Value
            End If
            Return myComments.Trim
        End Get
        Set(ByVal Value As String)
            ' Three cases are handled: create the element with its text, add text to an empty
            ' element, or overwrite an existing CDATA. When the first child is some other node
            ' type, nothing changes and nothing is saved.
            Dim mySection As XmlCDataSection
            If mvarItemComments Is Nothing Then
                ' The element is created under the given name and appended to the item's root
                ' element, so the next read finds it through mvarItemComments.
                mvarItemComments = Me.Parent.QueryDocument.CreateElement("QueryAverageBottomStyle")
                mvarItemRoot.AppendChild(mvarItemComments)
                mySection = Me.Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(mySection)
                Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
                Exit Property
            End If
            If mvarItemComments.ChildNodes Is Nothing Or mvarItemComments.ChildNodes.Count <= 0 Then
                mySection = Me.Parent.QueryDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(mySection)
                Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
                Exit Property
            End If
            If mvarItemComments.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                mySection = CType(mvarItemComments.ChildNodes.Item(0), XmlCDataSection)
                mySection.Value = Value
                Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
            End If
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Created lazily on first access. IsMeasureStyleDefined, AddMeasureStyles and
    ''' RemoveMeasureStyle work on the same backing field.
    ''' </summary>
    Public ReadOnly Property QueryMeasureStyles As QueryMeasureStyles Implements IQueryTableStyle.QueryMeasureStyles
        Get
            If mvarQueryMeasureStyles Is Nothing Then
                mvarQueryMeasureStyles = New QueryMeasureStyles
            End If
            Return mvarQueryMeasureStyles
        End Get
    End Property

    ''' <summary>
    ''' Re-parses the measures element on each read. Because QueryMeasureStyles.Add ignores unique
    ''' names it already holds, repeated reads do not duplicate entries.
    ''' </summary>
    Public ReadOnly Property IsMeasureStyleDefined() As Boolean Implements IQueryTableStyle.IsMeasureStyleDefined
        Get
            ' The element must exist, be named QueryMeasuresStyles and have children; otherwise
            ' the answer is False.
            If mvarItemQueryMeasuresStyle Is Nothing Then Return False
            If mvarItemQueryMeasuresStyle.Name.Equals("QueryMeasuresStyles") = False Then Return False
            If mvarItemQueryMeasuresStyle.ChildNodes Is Nothing Then Return False
            If mvarItemQueryMeasuresStyle.ChildNodes.Count = 0 Then Return False

            'load measures definition
            If mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                Dim myQEnum As IEnumerator = mvarItemQueryMeasuresStyle.ChildNodes.GetEnumerator()
                Dim myEle As XmlElement
                While myQEnum.MoveNext
                    myEle = CType(myQEnum.Current, XmlElement)
                    ' Only QueryAxisMember children that have children of their own are turned
                    ' into styles. These are the same element names that AddMeasureStyles writes.
                    If myEle.Name.Equals("QueryAxisMember") Then
                        If myEle.ChildNodes.Count > 0 Then
                            Dim myMeasureStyle As New QueryMeasureStyle
                            Dim myNumEnum As IEnumerator = myEle.ChildNodes.GetEnumerator
                            Dim myChildEle As XmlElement
                            While myNumEnum.MoveNext
                                myChildEle = CType(myNumEnum.Current, XmlElement)
                                Select Case myChildEle.Name
                                    Case "MemberUniqueName"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myMeasureStyle.UniqueName = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myMeasureStyle.UniqueName = ""
                                            Else
                                                ' Values are taken only from a CDATA first child,
                                                ' which matches how AddMeasureStyles stores them; an
                                                ' empty element resets the value to an empty string.
                                                If myChildEle.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim mySectionOriginalName As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myMeasureStyle.UniqueName = mySectionOriginalName.Value
                                                End If
                                            End If
                                        End If
                                    Case "MemberCaption"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myMeasureStyle.Caption = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myMeasureStyle.Caption = ""
                                            Else
                                                If myChildEle.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim mySectionCaption As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myMeasureStyle.Caption = mySectionCaption.Value
                                                End If
                                            End If
                                        End If
                                    Case "DataStyle"
                                        If myChildEle.ChildNodes Is Nothing Then
                                            myMeasureStyle.Style = ""
                                        Else
                                            If myChildEle.ChildNodes.Count <= 0 Then
                                                myMeasureStyle.Style = ""
                                            Else
                                                If myChildEle.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim mySectionStyle As XmlCDataSection = CType(myChildEle.ChildNodes(0), XmlCDataSection)
                                                    myMeasureStyle.Style = mySectionStyle.Value
                                                End If
                                            End If
                                        End If
                                End Select
                            End While
                            ' This parse never sets Display, so IsValid keeps a style only when
                            ' its caption, unique name and style text are all non-empty. A measure
                            ' saved with an empty caption is therefore dropped on reading.
                            If myMeasureStyle.IsValid = True Then
                                mvarQueryMeasureStyles.Add(myMeasureStyle)
                            End If
                        End If
                    End If
                End While
            End If

            Return mvarQueryMeasureStyles.Count > 0


        End Get
    End Property

    ''' <summary>
    ''' Add or replace Measures styles definitions in the document
    ''' </summary>
    ''' <param name="MyMembers">measures to be replaced in document</param>
    Public Sub AddMeasureStyles(ByRef MyMembers As QueryContext.QueryMeasures) Implements IQueryTableStyle.AddMeasureStyles
        ' Replaces the whole measures element rather than merging. The cached collection is
        ' cleared as well, so the next IsMeasureStyleDefined rebuilds it from the new XML.
        Try

            ' These exits leave the Sub before the save at its end, so nothing is written when the
            ' document or the element is missing or misnamed.
            If Me.Parent.QueryDocument Is Nothing Then Exit Sub
            If mvarItemQueryMeasuresStyle Is Nothing Then Exit Sub
            If mvarItemQueryMeasuresStyle.Name.Equals("QueryMeasuresStyles") = False Then Exit Sub

            If mvarQueryMeasureStyles Is Nothing = False AndAlso mvarQueryMeasureStyles.Count > 0 Then
                mvarQueryMeasureStyles.Clear()
            End If

            ' XmlElement.RemoveAll drops the element's attributes as well as its children.
            If mvarItemQueryMeasuresStyle.ChildNodes Is Nothing = False AndAlso mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                mvarItemQueryMeasuresStyle.RemoveAll()
            End If

            ' Exit Try jumps to the save after the block, so passing Nothing or an empty list
            ' persists an emptied element and clears every saved style.
            If MyMembers Is Nothing Then Exit Try
            If MyMembers.Count <= 0 Then Exit Try

            'add measure styles in Xml document
            Dim myMES As IEnumerator = MyMembers.GetEnumerator
            Dim myMember As QueryContext.QueryMeasure
            Dim myQueryAxisMember As XmlElement
            Dim myQueryAxisMemberCaption As XmlElement
            Dim myCDataSection As XmlCDataSection
            While myMES.MoveNext
                myMember = CType(myMES.Current, QueryContext.QueryMeasure)
                ' Members are written in enumeration order, and only those whose Style is
                ' non-empty are included.
                If myMember.Style <> "" Then ' add the member only if it has a style 
                    myQueryAxisMember = Me.Parent.QueryDocument.CreateElement("QueryAxisMember")

                    ' Each member becomes a QueryAxisMember holding MemberUniqueName (the measure
                    ' name), MemberCaption and DataStyle, each wrapped in CDATA.
                    myQueryAxisMemberCaption = Me.Parent.QueryDocument.CreateElement("MemberUniqueName")
                    myCDataSection = Me.Parent.QueryDocument.CreateCDataSection(myMember.MeasureName)
                    myQueryAxisMemberCaption.AppendChild(myCDataSection)
                    myQueryAxisMember.AppendChild(myQueryAxisMemberCaption)

                    myQueryAxisMemberCaption = Me.Parent.QueryDocument.CreateElement("MemberCaption")
                    myCDataSection = Me.Parent.QueryDocument.CreateCDataSection(myMember.MeasureCaption)
                    myQueryAxisMemberCaption.AppendChild(myCDataSection)
                    myQueryAxisMember.AppendChild(myQueryAxisMemberCaption)

                    myQueryAxisMemberCaption = Me.Parent.QueryDocument.CreateElement("DataStyle")
                    myCDataSection = Me.Parent.QueryDocument.CreateCDataSection(myMember.Style)
                    myQueryAxisMemberCaption.AppendChild(myCDataSection)
                    myQueryAxisMember.AppendChild(myQueryAxisMemberCaption)

                    mvarItemQueryMeasuresStyle.AppendChild(myQueryAxisMember)

                End If
            End While

        Catch ex As Exception

        End Try
        ' This save runs even after a swallowed exception, so a partly rebuilt element, holding
        ' whatever was appended before the failure, is written to disk.
        Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
    End Sub

    ''' <summary>
    ''' Empties both the XML element and the cache. Passing False skips the disk write, but the
    ''' in-memory document is still changed, so callers can batch several edits before saving once.
    ''' </summary>
    Public Sub RemoveMeasureStyle(Optional ByVal mySave As Boolean = True) Implements IQueryTableStyle.RemoveMeasureStyle
        If mvarItemQueryMeasuresStyle Is Nothing Then Exit Sub

        If mvarItemQueryMeasuresStyle.ChildNodes Is Nothing = False AndAlso mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
            mvarItemQueryMeasuresStyle.RemoveAll()
        End If

        If mvarQueryMeasureStyles Is Nothing = False AndAlso mvarQueryMeasureStyles.Count > 0 Then
            mvarQueryMeasureStyles.Clear()
        End If

        If mySave = True Then
            Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
        End If


    End Sub

    ''' <summary>
    ''' Check if measures are defined then style them
    ''' </summary>
    Public Sub PrepareMeasureStyles(ByRef MyMembers As QueryContext.QueryMeasures) Implements IQueryTableStyle.PrepareMeasureStyles
        ' Any exception is swallowed. Members styled before the failure keep their new style, and
        ' the rest keep their own.
        Try

            If MyMembers Is Nothing Then Exit Try
            If MyMembers.Count <= 0 Then Exit Try

            'check measure styles
            If Me.IsMeasureStyleDefined = False Then Exit Try

            ' By this point IsMeasureStyleDefined has parsed the document into the cache, so the
            ' lookups below see the current saved styles.
            Dim myMES As IEnumerator = MyMembers.GetEnumerator
            Dim myMember As QueryContext.QueryMeasure

            While myMES.MoveNext
                myMember = CType(myMES.Current, QueryContext.QueryMeasure)
                ' The lookup is case-insensitive on the unique name, so a measure named
                ' "[Measures].[Sales]" picks up a style saved under "[MEASURES].[SALES]". Only
                ' Style is copied; Display is not. Members with no match keep their current style.
                If Me.QueryMeasureStyles.Item(myMember.MeasureName) Is Nothing = False Then
                    myMember.Style = Me.QueryMeasureStyles.Item(myMember.MeasureName).Style
                End If
            End While


        Catch ex As Exception
            'nothing to do, the measures keep their original style
        End Try
    End Sub

#End Region

    Public Overridable Property QueryDocument As Garrotix.Orion.Core.CubePlayerXmlDocument Implements IQueryTableStyle.QueryDocument
        Get
            ' A history item is kept, and saves itself, in its parent query's document; an
            ' assignment is ignored.
            Return Parent.QueryDocument
        End Get
        Set(ByVal value As Garrotix.Orion.Core.CubePlayerXmlDocument)

        End Set
    End Property


#Region "Measure Display configuration"
    ''' <summary>
    ''' Does nothing; measure display settings are not applied by this class.
    ''' </summary>
    Public Sub SetMeasureDisplayType(ByRef m As QueryContext.QueryMeasure) Implements IQueryTableStyle.SetMeasureDisplayType
    End Sub
#End Region

#Region "Slider"
    ' A history item keeps no extended settings of its own: they are its query's, kept in the
    ' query's document as the item itself is.
    Public Sub SetValue(ByVal key As String, ByVal value As Object) Implements IQueryTableStyle.SetValue
        Parent.SetValue(key, value)
    End Sub

    ''' <summary>
    ''' Returns whatever the parent returns for this key, typed as T, so the item and its query
    ''' always agree on the value.
    ''' </summary>
    Public Function GetValue(Of T)(ByVal key As String) As T Implements IQueryTableStyle.GetValue
        Return Parent.GetValue(Of T)(key)
    End Function

    Public Sub RemoveValue(ByVal key As String) Implements IQueryTableStyle.RemoveValue
        Parent.RemoveValue(key)
    End Sub
#End Region


#End Region

End Class

''' <summary>
''' Holds one measure's saved style as read from, or destined for, the measures element. Its string
''' fields start as empty strings rather than Nothing.
''' </summary>
Public Class QueryMeasureStyle

    Private mvarCaption As String = ""
    Private mvarUniqueName As String = ""
    Private mvarStyle As String = ""
    ''' <summary>
    ''' An optional mini-graph configuration. Within this class it only affects IsValid, where it
    ''' can stand in for an empty style text.
    ''' </summary>
    Private varDisplayConfiguration As IMiniGraphConfiguration

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property


    Public Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property

    Public Property Style() As String
        Get
            Return mvarStyle
        End Get
        Set(ByVal Value As String)
            mvarStyle = Value
        End Set
    End Property

    Public Property Display() As IMiniGraphConfiguration
        Get
            Return varDisplayConfiguration
        End Get
        Set(value As IMiniGraphConfiguration)
            varDisplayConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' Worked example: caption "Sales", unique name "[Measures].[Sales]" and an empty style are
    ''' valid only when Display is set; an empty caption or unique name is never valid.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            If mvarCaption = "" Then Return False
            If mvarUniqueName = "" Then Return False
            If mvarStyle = "" AndAlso varDisplayConfiguration Is Nothing Then Return False
            Return True
        End Get
    End Property

End Class

''' <summary>
''' A list of QueryMeasureStyle objects kept unique by UniqueName, ignoring case, as long as items
''' are added through Add.
''' </summary>
Public Class QueryMeasureStyles
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Appends at the end and returns the new index. When the name is already held, nothing is
    ''' added and the List.IndexOf result for the object passed in is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryMeasureStyle) As Integer

        If Me.CheckingExistingItem(MyCategory) = False Then
            Me.Insert(List.Count, MyCategory)
            Return Me.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If

    End Function

    ''' <summary>
    ''' Does no duplicate check of its own; only Add guards uniqueness before calling it.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryMeasureStyle)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryMeasureStyle
        Get
            Return CType(List.Item(Index), QueryMeasureStyle)
        End Get
    End Property

    ''' <summary>
    ''' Compares upper-cased unique names and returns the first match, or Nothing when the list is
    ''' empty or nothing matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryMeasureStyle
        Get
            If Count <= 0 Then Return Nothing
            For myInd As Integer = 0 To Count - 1
                Dim myCont As QueryMeasureStyle = Me.Item(myInd)
                If myCont.UniqueName.ToUpper.Equals(Mykey.ToUpper) = True Then
                    Return myCont
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Removes by object identity through List.Remove, not by unique name.
    ''' </summary>
    Public Sub Remove(ByVal Category As QueryMeasureStyle)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryMeasureStyle) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryMeasureStyle) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Check to be sure to don't put twice the item  in the list
    ''' </summary>
    ''' <param name="MyCategory">item to look for</param>
    ''' <returns>True if the item is already listed</returns>
    Private Function CheckingExistingItem(ByVal MyCategory As QueryMeasureStyle) As Boolean
        ' Worked example: "[Measures].[Sales]" and "[MEASURES].[SALES]" are treated as the same
        ' item, so the second one is not added.
        If Count <= 0 Then Return False
        For myInd As Integer = 0 To Count - 1
            Dim myCont As QueryMeasureStyle = Me.Item(myInd)
            If myCont.UniqueName.ToUpper.Equals(MyCategory.UniqueName.ToUpper) = True Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
