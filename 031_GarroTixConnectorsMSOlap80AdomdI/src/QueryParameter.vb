' Keeps one MDX query parameter of a parent QueryBase both in fields and in a QueryParameter
' element of the parent's XML query document. InitialiseDocument reads an existing element into
' the fields. The CreateXMLNode variants insert a new element under Parent.MdxParametersNode and
' call DoXmlStuff to fill it from the fields, and SaveDocument writes the whole parent document to
' Parent.ItemFile. Many settings have no field of their own: they live as '|name=value' pairs
' appended to the description string, and GetValueFromDescription and SetNameValueToDescription
' read and write them. Boolean flags such as AutoRun are ORed across LinkedParameters whenever
' that list has entries. Clone builds a new instance under a given parent or the same parent and
' copies the settings across through the public properties.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames

Public Class QueryParameter
    Inherits BaseObject

    ''' <summary>
    ''' Owning query. It supplies the XML document, the parameters node, the save path, the command
    ''' text and the server, database and cube names. Members that reach through it throw if it is
    ''' Nothing; IsExecutable is the one member that checks for that case first.
    ''' </summary>
    Private mvarParent As QueryBase
    Private mvarMdxParameterName As String
    ''' <summary>
    ''' Stored as free text before the first '|', followed by '|name=value' pairs. For example,
    ''' 'Region|linked_to=P2|auto_run=true' reads as the description 'Region', LinkedTo 'P2' and
    ''' AutoRun True.
    ''' </summary>
    Private mvarMdxParameterDescription As String
    Private mvarMdxParameterDefaultValue As String
    Private mvarMdxParameterCurrentValue As String
    Private mvarMdxParameterMemberPropertyLevelName As String
    Private mvarMdxParameterMemberPropertyUniqueName As String
    ''' <summary>
    ''' Zero means unset. The MdxParameterStartPosition getter reports zero as 1, DoXmlStuff writes
    ''' the raw value, and InitialiseDocument treats a negative value as invalid.
    ''' </summary>
    Private mvarMdxParameterStartPosition As Integer

    Private mvarMdxParameterExtendedLevelMember As Boolean
    Private mvarMdxParameterType As QueryParameterTypeEnumeration
    Private mvarMdxParameterItemType As QueryParameterItemTypeEnumeration
    Private mvarMdxParameterSubstitutionMode As QueryParameterSubstitutionModeEnumeration
    Private mvarMdxParameterSubstitutionList As QueryParameterSubstitutionItems
    Private mvarMdxParameterSubstitutionMDX As QueryParameterSubstitutionMDX
    ''' <summary>
    ''' Becomes True in the long constructor only when a non-empty current value differs from the
    ''' default. Otherwise it changes only through MdxParameterIsIncluded.
    ''' </summary>
    Private mvarMdxParameterIsIncluded As Boolean
    Private mvarMdxCommand As String
    Private mvarMdxCurrent As String 'MdxCurrent return the MdxCommand from the parent unless a value is set

    ''' <summary>
    ''' Root QueryParameter element this instance reads from or writes to. The element fields below
    ''' it point at children built by DoXmlStuff, and InitialiseDocument also sets the Properties
    ''' and the two substitution children when it finds them.
    ''' </summary>
    Private mvarMdxQP As XmlElement
    Private mvarMdxQPProperties As XmlElement
    Private mvarMdxQPName As XmlElement
    Private mvarMdxQPDescription As XmlElement
    Private mvarMdxQPDefaultValue As XmlElement
    Private mvarMdxQPStartingPosition As XmlElement
    Private mvarMdxQPType As XmlElement
    Private mvarMdxQPItemType As XmlElement
    Private mvarMdxQPItemSubstitutionMode As XmlElement
    Private mvarMdxQPSubstitutionList As XmlElement
    Private mvarMdxQPSubstitutionMdx As XmlElement
    ''' <summary>
    ''' DoXmlStuff always creates its five Property children in the order Server, Database, Cube,
    ''' Display, Key, and later fills them by index 0 to 4, so that order is fixed.
    ''' </summary>
    Private mvarMdxQPSubstitutionMdxProperties As XmlElement
    Private mvarMdxQPSubstitutionMdxConnectString As XmlElement
    Private mvarMdxQPSubstitutionMdxConnectStringCData As XmlCDataSection
    Private mvarMdxQPSubstitutionMdxCommand As XmlElement
    Private mvarMdxQPSubstitutionMdxCommandCData As XmlCDataSection
    Private mvarLinkedParameters As ArrayList = New ArrayList
    Private mvarWithMembers As ArrayList
    ''' <summary>
    ''' Separates the plain description from its name=value pairs. GetValueFromDescription splits on
    ''' the same '|' character written as a literal, so the two must stay equal.
    ''' </summary>
    Private delimiter As Char = "|"
    Private isAlreadyExecuted As Boolean = False
    Private mvarParameterHierarchy As Server.Heirarchy
    Private mvarParameterLevel As Server.Level
    Private mvarParameterEdited As Boolean = False
    Private mvarReplacementDefaultValue As String = ""
    Private mvarOriginalDefaultValue As String
    Private mvarDefaultCaption As String = ""
    Private mvarCurrentCaption As String = ""
    Private mvarDefDisName As String = ""
    ''' <summary>
    ''' Gives every string field the empty string rather than Nothing, so later comparisons with ''
    ''' and the Split in MdxParameterDescription work without null checks. The enum fields start at
    ''' the same defaults InitialiseDocument falls back to for blank or unknown text.
    ''' </summary>
    Public Sub New(ByVal MyParent As QueryBase)
        MyBase.New()

        mvarMdxParameterName = ""
        mvarMdxParameterDescription = ""
        mvarMdxParameterDefaultValue = ""
        mvarMdxParameterCurrentValue = ""
        mvarMdxParameterMemberPropertyLevelName = ""
        mvarMdxParameterMemberPropertyUniqueName = ""
        mvarMdxParameterStartPosition = 0
        mvarMdxParameterExtendedLevelMember = False
        mvarMdxCommand = ""
        mvarMdxCurrent = ""
        mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterString
        mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression
        mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
        mvarMdxParameterSubstitutionList = New QueryParameterSubstitutionItems
        mvarMdxParameterSubstitutionMDX = New QueryParameterSubstitutionMDX
        ' An empty tooltip makes ShortTooltip build and cache its text on the first read.
        mvarShortTooltip = ""
        mvarParent = MyParent
        mvarMdxParameterIsIncluded = False
    End Sub

    ''' <summary>
    ''' Builds from a stored element. The other constructor sets the defaults first, then
    ''' InitialiseDocument overwrites whatever the element supplies. The field keeps the element
    ''' reference itself, so later DOM changes to that element are visible through
    ''' QueryParameterElement.
    ''' </summary>
    Public Sub New(ByVal MyParent As QueryBase, ByVal MyItemRoot As XmlElement)
        Me.New(MyParent)
        mvarMdxQP = MyItemRoot
        InitialiseDocument()
    End Sub
    ''' <summary>
    ''' An empty or Nothing current value falls back to the default value; a current value that
    ''' differs from the default marks the parameter as included. For example, default
    ''' '[Product].[Bikes]' with current '' leaves current '[Product].[Bikes]' and IsIncluded False,
    ''' while current '[Product].[Cars]' sets IsIncluded True. Nothing passed for the substitution
    ''' list or MDX object is replaced by a new empty instance, so those two properties are never
    ''' Nothing right after construction.
    ''' </summary>
    Public Sub New(ByRef MyParent As QueryBase, ByVal MyMdxParameterName As String, ByVal MyMdxParameterDescription As String, ByVal MyMdxParameterDefaultValue As String, ByVal MyMdxParameterCurrentValue As String, ByVal MyMdxParameterMemberPropertyLevelName As String, ByVal MyMdxParameterMemberPropertyUniqueName As String, ByVal MyMdxParameterStartPosition As Integer, Optional ByVal MyMdxParameterType As QueryParameterTypeEnumeration = QueryParameterTypeEnumeration.MdxParameterString, Optional ByVal MyMdxParameterItemType As QueryParameterItemTypeEnumeration = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression, Optional ByVal MyMdxParameterSubstitutionMode As QueryParameterSubstitutionModeEnumeration = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle, Optional ByVal MyMdxParameterSubstitutionList As QueryParameterSubstitutionItems = Nothing, Optional ByVal MyMdxParameterSubstitutionMDX As QueryParameterSubstitutionMDX = Nothing)
        Me.New(MyParent)
        mvarMdxParameterName = MyMdxParameterName
        mvarMdxParameterDescription = MyMdxParameterDescription
        mvarMdxParameterDefaultValue = MyMdxParameterDefaultValue
        mvarMdxParameterCurrentValue = MyMdxParameterCurrentValue
        If String.IsNullOrEmpty(mvarMdxParameterCurrentValue) Then
            mvarMdxParameterCurrentValue = mvarMdxParameterDefaultValue
        Else
            If mvarMdxParameterCurrentValue <> mvarMdxParameterDefaultValue Then
                mvarMdxParameterIsIncluded = True
            End If
        End If
        mvarMdxParameterMemberPropertyLevelName = MyMdxParameterMemberPropertyLevelName
        mvarMdxParameterMemberPropertyUniqueName = MyMdxParameterMemberPropertyUniqueName
        mvarMdxParameterStartPosition = MyMdxParameterStartPosition
        mvarMdxParameterType = MyMdxParameterType
        mvarMdxParameterItemType = MyMdxParameterItemType
        mvarMdxParameterSubstitutionMode = MyMdxParameterSubstitutionMode
        If MyMdxParameterSubstitutionList Is Nothing Then
            mvarMdxParameterSubstitutionList = New QueryParameterSubstitutionItems
        Else
            mvarMdxParameterSubstitutionList = MyMdxParameterSubstitutionList
        End If
        If MyMdxParameterSubstitutionMDX Is Nothing Then
            mvarMdxParameterSubstitutionMDX = New QueryParameterSubstitutionMDX
        Else
            mvarMdxParameterSubstitutionMDX = MyMdxParameterSubstitutionMDX
        End If
    End Sub

    ''' <summary>
    ''' The setter ignores Nothing. Any other element is stored and parsed at once, and the parse
    ''' adds substitution items to the current list without clearing it first. Assigning an element
    ''' twice therefore lists its items twice.
    ''' </summary>
    Public Property QueryParameterElement() As System.Xml.XmlElement
        Get
            Return mvarMdxQP
        End Get
        Set(ByVal value As System.Xml.XmlElement)
            If value IsNot Nothing Then
                mvarMdxQP = value
                InitialiseDocument()
            End If
        End Set
    End Property
    Public Property IsExecuted() As Boolean
        Get
            Return isAlreadyExecuted
        End Get
        Set(ByVal value As Boolean)
            isAlreadyExecuted = value
        End Set
    End Property
    Public Property ParameterHierarchy() As Server.Heirarchy
        Get
            Return mvarParameterHierarchy
        End Get
        Set(ByVal value As Server.Heirarchy)
            mvarParameterHierarchy = value
        End Set
    End Property
    Public Property ParameterLevel() As Server.Level
        Get
            Return mvarParameterLevel
        End Get
        Set(ByVal value As Server.Level)
            mvarParameterLevel = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as the 'search_function' pair in the description. The getter returns Nothing, not '',
    ''' when the pair is absent.
    ''' </summary>
    Public Property SearchFunction() As String
        Get
            Dim value As String
            value = GetValueFromDescription("search_function")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("search_function", value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as the 'criteria' pair. Only the text up to the next '=' or '|' reads back, so a
    ''' criteria value containing either character is cut short.
    ''' </summary>
    Public Property Criteria() As String
        Get
            Dim value As String
            value = GetValueFromDescription("criteria")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("criteria", value)
        End Set
    End Property
    Public Property Limit() As String
        Get
            Dim value As String
            value = GetValueFromDescription("limit")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("limit", value)
        End Set
    End Property
    ''' <summary>
    ''' When LinkedParameters has entries, the getter ignores this parameter's own 'auto_search'
    ''' pair and returns True if any linked parameter's getter returns True, which may in turn
    ''' recurse into its own links. With no linked parameters it reads the pair. The setter always
    ''' writes only this parameter's own pair, so a value set here is not seen by the getter while
    ''' links exist.
    ''' </summary>
    Public Property AutoSearch() As Boolean
        Get
            If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
                Dim res As Boolean = False
                For Each par As QueryParameter In LinkedParameters
                    If par.AutoSearch = True Then
                        res = True
                        Exit For
                    End If
                Next
                Return res
            Else
                Dim value As String
                Dim res As Boolean = False
                value = GetValueFromDescription("auto_search")
                If String.IsNullOrEmpty(value) Then
                    Return res
                End If
                ' The comparison is case-sensitive, so only the lowercase 'true' written by the
                ' setter yields True. 'True', a missing pair or any other text all give False.
                If value = "true" Then
                    res = True
                End If
                If value = "false" Then
                    res = False
                End If
                Return res
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetNameValueToDescription("auto_search", "true")
            Else
                SetNameValueToDescription("auto_search", "false")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same rule as AutoSearch, using the 'auto_select' pair: links are ORed when
    ''' present, and only the exact text 'true' counts otherwise.
    ''' </summary>
    Public Property AutoSelect() As Boolean
        Get
            If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
                Dim res As Boolean = False
                For Each par As QueryParameter In LinkedParameters
                    If par.AutoSelect = True Then
                        res = True
                        Exit For
                    End If
                Next
                Return res
            Else
                Dim value As String
                Dim res As Boolean = False
                value = GetValueFromDescription("auto_select")
                If String.IsNullOrEmpty(value) Then
                    Return res
                End If
                If value = "true" Then
                    res = True
                End If
                If value = "false" Then
                    res = False
                End If
                Return res
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetNameValueToDescription("auto_select", "true")
            Else
                SetNameValueToDescription("auto_select", "false")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same rule as AutoSearch, using the 'auto_run' pair. For example, with two linked
    ''' parameters where only the second returns True, the getter returns True whatever this
    ''' parameter stores.
    ''' </summary>
    Public Property AutoRun() As Boolean
        Get
            If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
                Dim res As Boolean = False
                For Each par As QueryParameter In LinkedParameters
                    If par.AutoRun = True Then
                        res = True
                        Exit For
                    End If
                Next
                Return res
            Else
                Dim value As String
                Dim res As Boolean = False
                value = GetValueFromDescription("auto_run")
                If String.IsNullOrEmpty(value) Then
                    Return res
                End If
                If value = "true" Then
                    res = True
                End If
                If value = "false" Then
                    res = False
                End If
                Return res
            End If

        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetNameValueToDescription("auto_run", "true")
            Else
                SetNameValueToDescription("auto_run", "false")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same rule as AutoSearch, but the description key is 'RAG_run', not 'RAG'.
    ''' </summary>
    Public Property RAG() As Boolean
        Get
            If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
                Dim res As Boolean = False
                For Each par As QueryParameter In LinkedParameters
                    If par.RAG = True Then
                        res = True
                        Exit For
                    End If
                Next
                Return res
            Else
                Dim value As String
                Dim res As Boolean = False
                value = GetValueFromDescription("RAG_run")
                If String.IsNullOrEmpty(value) Then
                    Return res
                End If
                If value = "true" Then
                    res = True
                End If
                If value = "false" Then
                    res = False
                End If
                Return res
            End If

        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetNameValueToDescription("RAG_run", "true")
            Else
                SetNameValueToDescription("RAG_run", "false")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same rule as AutoSearch, using the 'RAG_controled' key with that exact spelling.
    ''' Renaming the key would stop existing descriptions from being read.
    ''' </summary>
    Public Property RAGcontroled() As Boolean
        Get
            If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
                Dim res As Boolean = False
                For Each par As QueryParameter In LinkedParameters
                    If par.RAGcontroled = True Then
                        res = True
                        Exit For
                    End If
                Next
                Return res
            Else
                Dim value As String
                Dim res As Boolean = False
                value = GetValueFromDescription("RAG_controled")
                If String.IsNullOrEmpty(value) Then
                    Return res
                End If
                If value = "true" Then
                    res = True
                End If
                If value = "false" Then
                    res = False
                End If
                Return res
            End If
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetNameValueToDescription("RAG_controled", "true")
            Else
                SetNameValueToDescription("RAG_controled", "false")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept as the 'allowed_selection' pair. The text is stored as given and returned as Nothing
    ''' when absent.
    ''' </summary>
    Public Property AllowedSelection() As String
        Get
            Dim value As String
            value = GetValueFromDescription("allowed_selection")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("allowed_selection", value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as the 'linked_to' pair. Any non-empty value makes IsHidden return True.
    ''' </summary>
    Public Property LinkedTo() As String
        Get
            Dim value As String
            value = GetValueFromDescription("linked_to")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("linked_to", value)
        End Set
    End Property
    Public Property LinkedType() As String
        Get
            Dim value As String
            value = GetValueFromDescription("linked_type")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("linked_type", value)
        End Set
    End Property
    Public Property ParameterEdited() As Boolean
        Get
            Return mvarParameterEdited
        End Get
        Set(ByVal value As Boolean)
            mvarParameterEdited = value
        End Set
    End Property
    Public ReadOnly Property ReplacementDefaultValue() As String
        Get
            Dim MyReplacementDefaultValue As String = Me.MdxParameterName
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "0", "¤")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "1", "§")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "2", "|")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "3", "ß")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "4", "¦")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "5", "÷")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "6", "€")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "7", "@")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "8", "\")
            MyReplacementDefaultValue = Replace(MyReplacementDefaultValue, "9", "×")

            Return "@CPparamStart$" & MyReplacementDefaultValue & "#CPparamEnd@"
        End Get
    End Property
    Public Property OriginalDefaultValue() As String
        Get
            Return mvarOriginalDefaultValue
        End Get
        Set(ByVal value As String)
            mvarOriginalDefaultValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the first non-empty value of CurrentCaption, DefaultCaption and the 'display_name'
    ''' pair, or '' if all are empty. For example, empty current and default captions with
    ''' display_name 'Region' give 'Region'.
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            If Not String.IsNullOrEmpty(CurrentCaption) Then
                Return CurrentCaption
            ElseIf Not String.IsNullOrEmpty(DefaultCaption) Then
                Return DefaultCaption
            ElseIf Not String.IsNullOrEmpty(DefaultDisplayName) Then
                Return DefaultDisplayName
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property DefaultCaption() As String
        Get
            Return mvarDefaultCaption
        End Get
        Set(ByVal value As String)
            mvarDefaultCaption = value
        End Set
    End Property
    ''' <summary>
    ''' The first time a caption is set while DefaultCaption is empty, DefaultCaption is seeded from
    ''' the 'display_name' pair, or failing that from the new value itself. For example, with no
    ''' display name, setting 'North' makes both captions 'North', and a later 'South' changes only
    ''' the current caption.
    ''' </summary>
    Public Property CurrentCaption() As String
        Get
            Return mvarCurrentCaption
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(DefaultCaption) Then
                If Not String.IsNullOrEmpty(DefaultDisplayName) Then
                    DefaultCaption = DefaultDisplayName
                Else
                    DefaultCaption = value
                End If
            End If
            mvarCurrentCaption = value
        End Set
    End Property
    Public Property DefaultDisplayName() As String
        Get
            Dim value As String
            value = GetValueFromDescription("display_name")
            Return value
        End Get
        Set(ByVal value As String)
            SetNameValueToDescription("display_name", value)
        End Set
    End Property
    ''' <summary>
    ''' True whenever the 'linked_to' pair holds any text, so hiding depends only on the description
    ''' string.
    ''' </summary>
    Public ReadOnly Property IsHidden() As Boolean
        Get
            If String.IsNullOrEmpty(LinkedTo) Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' An empty stored value means the parent's MdxCommand is used instead. Assigning '' or Nothing
    ''' restores that fallback, and the getter then needs a non-Nothing parent.
    ''' </summary>
    Public Property MdxCurrent() As String
        Get
            If String.IsNullOrEmpty(mvarMdxCurrent) Then
                Return Parent.MdxCommand
            Else
                Return mvarMdxCurrent
            End If

        End Get
        Set(ByVal value As String)
            mvarMdxCurrent = value
        End Set
    End Property
    ''' <summary>
    ''' Replaces the list with a new empty one rather than clearing it, so a caller still holding
    ''' the old list keeps its contents.
    ''' </summary>
    Public Sub ResetWithObjets()


        mvarWithMembers = New ArrayList

    End Sub
    ''' <summary>
    ''' Created on first read. The setter stores the value as given, so assigning Nothing is allowed
    ''' and the next read creates a fresh empty list.
    ''' </summary>
    Public Property WithMembers() As ArrayList
        Get
            If mvarWithMembers Is Nothing Then
                mvarWithMembers = New ArrayList
            End If
            Return mvarWithMembers
        End Get
        Set(ByVal value As ArrayList)
            If mvarWithMembers Is Nothing Then
                mvarWithMembers = New ArrayList
            End If
            mvarWithMembers = value
        End Set
    End Property
    Public Property LinkedParameters() As ArrayList
        Get
            Return mvarLinkedParameters
        End Get
        Set(ByVal value As ArrayList)
            mvarLinkedParameters = value
        End Set
    End Property
    Public Property MdxParameterName() As String
        Get
            Return mvarMdxParameterName
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterName = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns only the text before the first '|', hiding the name=value pairs, while
    ''' the setter replaces the whole stored string, pairs included. For example, stored
    ''' 'Region|limit=10' reads as 'Region', and setting 'Area' drops the limit pair. Clone relies
    ''' on this by setting the description first and re-adding pairs through the other properties
    ''' afterwards.
    ''' </summary>
    Public Property MdxParameterDescription() As String
        Get
            Dim sparams() As String
            sparams = mvarMdxParameterDescription.Split(delimiter)
            Return sparams(0)
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterDescription = Value
        End Set
    End Property

    Public Property MdxParameterDefaultValue() As String
        Get
            Return mvarMdxParameterDefaultValue
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterDefaultValue = Value
        End Set
    End Property

    Public Property MdxParameterCurrentValue() As String
        Get
            Return mvarMdxParameterCurrentValue
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterCurrentValue = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter turns the five XML entity texts back into characters and writes the result back
    ''' into the field. Because of that write-back, each read can decode one more layer:
    ''' '&amp;amp;lt;' reads as '&amp;lt;' the first time and as '&lt;' the next time.
    ''' </summary>
    Public Property MdxParameterMemberPropertyLevelName() As String
        Get
            If mvarMdxParameterMemberPropertyLevelName <> "" Then
                mvarMdxParameterMemberPropertyLevelName = Replace(mvarMdxParameterMemberPropertyLevelName, "&lt;", "<")
                mvarMdxParameterMemberPropertyLevelName = Replace(mvarMdxParameterMemberPropertyLevelName, "&gt;", ">")
                mvarMdxParameterMemberPropertyLevelName = Replace(mvarMdxParameterMemberPropertyLevelName, "&amp;", "&")
                mvarMdxParameterMemberPropertyLevelName = Replace(mvarMdxParameterMemberPropertyLevelName, "&apos;", "'")
                mvarMdxParameterMemberPropertyLevelName = Replace(mvarMdxParameterMemberPropertyLevelName, "&quot;", Chr(34))
            End If
            Return mvarMdxParameterMemberPropertyLevelName
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterMemberPropertyLevelName = Value
        End Set
    End Property

    ''' <summary>
    ''' Decodes entities and writes back exactly as MdxParameterMemberPropertyLevelName does, with
    ''' the same one-layer-per-read effect.
    ''' </summary>
    Public Property MdxParameterMemberPropertyUniqueName() As String
        Get
            If mvarMdxParameterMemberPropertyUniqueName <> "" Then
                mvarMdxParameterMemberPropertyUniqueName = Replace(mvarMdxParameterMemberPropertyUniqueName, "&lt;", "<")
                mvarMdxParameterMemberPropertyUniqueName = Replace(mvarMdxParameterMemberPropertyUniqueName, "&gt;", ">")
                mvarMdxParameterMemberPropertyUniqueName = Replace(mvarMdxParameterMemberPropertyUniqueName, "&amp;", "&")
                mvarMdxParameterMemberPropertyUniqueName = Replace(mvarMdxParameterMemberPropertyUniqueName, "&apos;", "'")
                mvarMdxParameterMemberPropertyUniqueName = Replace(mvarMdxParameterMemberPropertyUniqueName, "&quot;", Chr(34))
            End If
            Return mvarMdxParameterMemberPropertyUniqueName
        End Get
        Set(ByVal Value As String)
            mvarMdxParameterMemberPropertyUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports an unset position of 0 as 1; any other value, including a negative one, is returned
    ''' unchanged.
    ''' </summary>
    Public Property MdxParameterStartPosition() As Integer
        Get
            If mvarMdxParameterStartPosition = 0 Then
                Return 1
            Else
                Return mvarMdxParameterStartPosition
            End If
        End Get
        Set(ByVal Value As Integer)
            mvarMdxParameterStartPosition = Value
        End Set
    End Property

    Public Property MdxParameterAllowExtendedLevelMember() As Boolean
        Get
            Return mvarMdxParameterExtendedLevelMember
        End Get
        Set(ByVal Value As Boolean)
            mvarMdxParameterExtendedLevelMember = Value
        End Set
    End Property

    Public Property MdxParameterType() As QueryParameterTypeEnumeration
        Get
            Return mvarMdxParameterType
        End Get
        Set(ByVal Value As QueryParameterTypeEnumeration)
            mvarMdxParameterType = Value
        End Set
    End Property

    Public Property MdxParameterItemType() As QueryParameterItemTypeEnumeration
        Get
            Return mvarMdxParameterItemType
        End Get
        Set(ByVal Value As QueryParameterItemTypeEnumeration)
            mvarMdxParameterItemType = Value
        End Set
    End Property

    Public Property MdxParameterSubstitutionMode() As QueryParameterSubstitutionModeEnumeration
        Get
            Return mvarMdxParameterSubstitutionMode
        End Get
        Set(ByVal Value As QueryParameterSubstitutionModeEnumeration)
            mvarMdxParameterSubstitutionMode = Value
        End Set
    End Property

    Public Property MdxParameterSubstitutionList() As QueryParameterSubstitutionItems
        Get
            Return mvarMdxParameterSubstitutionList
        End Get
        Set(ByVal Value As QueryParameterSubstitutionItems)
            mvarMdxParameterSubstitutionList = Value
        End Set
    End Property

    Public Property QueryParameterSubstitutionMDX() As QueryParameterSubstitutionMDX
        Get
            Return mvarMdxParameterSubstitutionMDX
        End Get
        Set(ByVal Value As QueryParameterSubstitutionMDX)
            mvarMdxParameterSubstitutionMDX = Value
        End Set
    End Property

    Public ReadOnly Property Parent() As QueryBase
        Get
            Return mvarParent
        End Get
    End Property
    ''' <summary>
    ''' Reached through Solution, which goes through mvarParent. Both this and Project therefore
    ''' need a parent whose Solution is set.
    ''' </summary>
    Public ReadOnly Property Client() As Client
        Get
            Return Me.Solution.Client
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            Return Me.Solution.Project

        End Get
    End Property
    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarParent.Solution
        End Get
    End Property
    ''' <summary>
    ''' Built once and cached in mvarShortTooltip. Later changes to the name, default or
    ''' substitution mode are not shown until that field is emptied again. The Advanced mode has no
    ''' case here, so its tooltip ends after the default line and its line break.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            If mvarShortTooltip = "" Then
                mvarShortTooltip = mvarShortTooltip & "Name    :  " & mvarMdxParameterName & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Default  : " & mvarMdxParameterDefaultValue & vbCrLf
                Select Case MdxParameterSubstitutionMode
                    Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                        mvarShortTooltip = mvarShortTooltip & "Type      : Single"
                    Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteAll
                        mvarShortTooltip = mvarShortTooltip & "Type      : All"
                    Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromList
                        mvarShortTooltip = mvarShortTooltip & "Type      : List"
                    Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromMDX
                        mvarShortTooltip = mvarShortTooltip & "Type      : MDX"
                End Select
            End If
            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            Return ""
        End Get
    End Property

    Public Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
        Set(ByVal Value As String)
            mvarMdxCommand = Value
        End Set
    End Property

    Public Property MdxParameterIsIncluded() As Boolean
        Get
            Return mvarMdxParameterIsIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarMdxParameterIsIncluded = Value
        End Set
    End Property

    ''' <summary>
    ''' Executable only when the parent exists and its server, database and cube names are all
    ''' non-Nothing and non-blank after trimming. The Nothing checks come first so that Trim is
    ''' never called on Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property IsExecutable() As Boolean
        Get
            If Parent Is Nothing Then Return False
            If Parent.ServerName Is Nothing Then Return False
            If Parent.DatabaseName Is Nothing Then Return False
            If Parent.CubeName Is Nothing Then Return False
            If Not Parent.ServerName.Trim.Length > 0 Then Return False
            If Not Parent.DatabaseName.Trim.Length > 0 Then Return False
            If Not Parent.CubeName.Trim.Length > 0 Then Return False

            Return True
        End Get
    End Property

    ''' <summary>
    ''' Looks up one key in the description by splitting it on '|' and skipping the first segment,
    ''' which is the plain text. Each later segment is split on '=' and compared case-sensitively
    ''' with name, and the first match wins. For example, 'Region|limit=10|auto_run=true' with name
    ''' 'limit' returns '10'.
    ''' </summary>
    Private Function GetValueFromDescription(ByVal name As String) As String
        Dim descriptionArray() As String = Split(Me.mvarMdxParameterDescription, "|")
        Dim count As Integer = 0
        For Each row As String In descriptionArray
            If count > 0 Then
                Dim colonArray() As String = row.Split("=")
                ' Only the text between the first and second '=' is returned, so 'criteria=a=b'
                ' reads as 'a'.
                If colonArray(0) = name Then
                    Return colonArray(1)
                End If
            End If
            count += 1
        Next
        ' Returns Nothing, not '', to signal an absent pair. SetNameValueToDescription relies on
        ' that difference to choose between appending and replacing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds or updates one pair. If the key is absent, '|name=val' is appended; if it is present,
    ''' the old '|name=old' text is replaced. For example, 'Region' with auto_run set to 'true'
    ''' becomes 'Region|auto_run=true', and 'Region|limit=10' with limit set to '20' becomes
    ''' 'Region|limit=20'. Passing Nothing writes 'name=' with an empty value, after which the
    ''' getter returns '' instead of Nothing.
    ''' </summary>
    Private Sub SetNameValueToDescription(ByVal name As String, ByVal val As String)
        Dim oldVal As String = GetValueFromDescription(name)
        If oldVal Is Nothing Then
            Dim newNameValString As String = Me.delimiter & name & "=" & val
            Me.mvarMdxParameterDescription += newNameValString
        Else
            Dim oldNameValString As String = Me.delimiter & name & "=" & GetValueFromDescription(name)
            Dim newNameValString As String = Me.delimiter & name & "=" & val
            ' String.Replace swaps every occurrence of the exact old '|name=value' text, and the
            ' match includes the leading '|'. The plain first segment, which has no leading '|',
            ' is therefore never changed.
            Me.mvarMdxParameterDescription = Me.mvarMdxParameterDescription.Replace(oldNameValString, newNameValString)
        End If
    End Sub

    ''' <summary>
    ''' Parses mvarMdxQP into the fields, marking the instance valid only after a Properties child
    ''' yields a non-empty name, a non-empty default value and a non-negative start position. It
    ''' returns early and leaves mvarIsValidDocument False when the element is Nothing, not named
    ''' QueryParameter, or has no children. Exceptions are swallowed, so a failure before the
    ''' validity checks leaves the fields partly filled and the document invalid.
    ''' </summary>
    Private Sub InitialiseDocument()

        Dim mvarXMLNode As XmlElement
        Dim mvarQPNode As XmlElement
        Dim mvarQPSubstitutionNode As XmlElement
        Dim mvarQPAttribute As XmlAttribute
        Dim mvarQPSubstitutionItem As QueryParameterSubstitutionItem
        Dim mvarQPItemNode As XmlElement
        Try
            mvarIsValidDocument = False
            If mvarMdxQP Is Nothing Then Exit Sub
            If mvarMdxQP.Name <> "QueryParameter" Then Exit Sub
            If mvarMdxQP.ChildNodes.Count <= 0 Then Exit Sub
            ' Children are handled in document order. DoXmlStuff writes both substitution children
            ' before Properties, so in saved files all three have been read by the time the
            ' validity checks run.
            For Each mvarXMLNode In mvarMdxQP.ChildNodes
                Select Case mvarXMLNode.Name
                    Case "QueryParameterSubstitutionLists"
                        mvarMdxQPSubstitutionList = mvarXMLNode
                        ' The local Catch means a malformed list is skipped without stopping the
                        ' loop, so the later Properties child is still read.
                        Try
                            If mvarMdxQPSubstitutionList.ChildNodes.Count > 0 Then
                                For Each mvarQPSubstitutionNode In mvarMdxQPSubstitutionList.ChildNodes

                                    If mvarQPSubstitutionNode.Name = "QueryParameterSubstitutionList" Then
                                        If mvarQPSubstitutionNode.Attributes.Count > 0 Then
                                            ' Each QueryParameterSubstitutionList element with at
                                            ' least one attribute becomes one item built from its
                                            ' Display and Key attributes. Other attribute names
                                            ' are ignored, and an element lacking either one
                                            ' leaves that item field at its initial value.
                                            mvarQPSubstitutionItem = New QueryParameterSubstitutionItem
                                            For Each mvarQPAttribute In mvarQPSubstitutionNode.Attributes
                                                Select Case mvarQPAttribute.Name
                                                    Case "Display"
                                                        mvarQPSubstitutionItem.MdxSubstitutionDisplayName = mvarQPAttribute.Value

                                                    Case "Key"
                                                        mvarQPSubstitutionItem.MdxSubstitutionKeyName = mvarQPAttribute.Value

                                                End Select
                                            Next
                                            MdxParameterSubstitutionList.Add(mvarQPSubstitutionItem)

                                        End If
                                    End If
                                Next
                            End If
                        Catch ex As Exception


                        End Try
                    Case "QueryParameterSubstitutionMdxCommand"
                        mvarMdxQPSubstitutionMdx = mvarXMLNode
                        ' Failures in the MDX block are caught here so that a bad block does not
                        ' prevent the Properties child from being parsed.
                        Try
                            If mvarMdxQPSubstitutionMdx.ChildNodes.Count > 0 Then
                                For Each mvarQPItemNode In mvarMdxQPSubstitutionMdx.ChildNodes
                                    Select Case mvarQPItemNode.Name

                                        Case "Properties"
                                            mvarQPNode = mvarQPItemNode
                                            If mvarQPNode.ChildNodes.Count > 0 Then
                                                For Each mvarQPSubstitutionNode In mvarQPNode.ChildNodes
                                                    ' Each Property is read by position: attribute 0 is
                                                    ' the setting name and attribute 1 its value,
                                                    ' matching the name-then-value order DoXmlStuff
                                                    ' writes. Elements with fewer than two attributes
                                                    ' are skipped.
                                                    If mvarQPSubstitutionNode.Attributes IsNot Nothing Then
                                                        If mvarQPSubstitutionNode.Attributes.Count >= 2 Then
                                                            Select Case mvarQPSubstitutionNode.Attributes(0).Value
                                                                Case "Server"
                                                                    ' A missing or blank server falls back to the parent
                                                                    ' query's server name. The empty placeholders that
                                                                    ' DoXmlStuff writes for modes other than FromMDX
                                                                    ' therefore load as the parent's connection.
                                                                    ' Database and Cube below follow the same rule.
                                                                    If mvarQPSubstitutionNode.Attributes(1).Value Is Nothing Then
                                                                        QueryParameterSubstitutionMDX.MdxSubstitutionServerName = Parent.ServerName
                                                                    Else
                                                                        If mvarQPSubstitutionNode.Attributes(1).Value.Trim = "" Then
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionServerName = Parent.ServerName
                                                                        Else
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionServerName = mvarQPSubstitutionNode.Attributes(1).Value
                                                                        End If
                                                                    End If
                                                                Case "Database"
                                                                    If mvarQPSubstitutionNode.Attributes(1).Value Is Nothing Then
                                                                        QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = Parent.DatabaseName
                                                                    Else
                                                                        If mvarQPSubstitutionNode.Attributes(1).Value.Trim = "" Then
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = Parent.DatabaseName
                                                                        Else
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = mvarQPSubstitutionNode.Attributes(1).Value
                                                                        End If
                                                                    End If
                                                                Case "Cube"
                                                                    If mvarQPSubstitutionNode.Attributes(1).Value Is Nothing Then
                                                                        QueryParameterSubstitutionMDX.MdxSubstitutionCubeName = Parent.CubeName
                                                                    Else
                                                                        If mvarQPSubstitutionNode.Attributes(1).Value.Trim = "" Then
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionCubeName = Parent.CubeName
                                                                        Else
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionCubeName = mvarQPSubstitutionNode.Attributes(1).Value
                                                                        End If
                                                                    End If
                                                                ' A blank value, or any text that does not exactly
                                                                ' match one of the listed
                                                                ' QueryParameterSubstitutionMDXRuleEnumeration
                                                                ' member names, falls back to the dimension caption
                                                                ' rule. The Key case below maps the same texts in
                                                                ' the same way.
                                                                Case "Display"
                                                                    If mvarQPSubstitutionNode.Attributes(1).Value Is Nothing Then
                                                                        QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                    Else
                                                                        If mvarQPSubstitutionNode.Attributes(1).Value.Trim = "" Then
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                        Else
                                                                            Select Case mvarQPSubstitutionNode.Attributes(1).Value
                                                                                Case "MdxParameterSubstitutionMDXRuleDimensionUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleDimensionCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleHierarchyUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleHierarchyUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleHierarchyCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleHierarchyCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleLevelUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleLevelUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleLevelCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleLevelCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMeasureUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMeasureUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMeasureCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMeasureCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberPropertyValue"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberPropertyValue
                                                                                Case "MdxParameterSubstitutionMDXRuleCellValue"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleCellValue
                                                                                Case Else
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                            End Select
                                                                        End If
                                                                    End If
                                                                Case "Key"
                                                                    If mvarQPSubstitutionNode.Attributes(1).Value Is Nothing Then
                                                                        QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                    Else
                                                                        If mvarQPSubstitutionNode.Attributes(1).Value.Trim = "" Then
                                                                            QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                        Else
                                                                            Select Case mvarQPSubstitutionNode.Attributes(1).Value
                                                                                Case "MdxParameterSubstitutionMDXRuleDimensionUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleDimensionCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleHierarchyUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleHierarchyUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleHierarchyCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleHierarchyCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleLevelUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleLevelUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleLevelCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleLevelCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMeasureUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMeasureUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMeasureCaption"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMeasureCaption
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberPropertyUniqueName
                                                                                Case "MdxParameterSubstitutionMDXRuleMemberPropertyValue"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleMemberPropertyValue
                                                                                Case "MdxParameterSubstitutionMDXRuleCellValue"
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleCellValue
                                                                                Case Else
                                                                                    QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionCaption
                                                                            End Select
                                                                        End If
                                                                    End If
                                                            End Select
                                                        End If
                                                    End If
                                                Next
                                            End If

                                        ' The first child is taken as a CDATA section. If it is
                                        ' missing or of another node type, the cast throws and the
                                        ' local Catch skips the rest of this MDX block.
                                        Case "ConnectionString"
                                            QueryParameterSubstitutionMDX.MdxSubstitutionConnectString = CType(mvarQPItemNode.ChildNodes(0), Xml.XmlCDataSection).Value
                                        Case "MdxCommand"
                                            QueryParameterSubstitutionMDX.MdxSubstitutionMDX = CType(mvarQPItemNode.ChildNodes(0), Xml.XmlCDataSection).Value

                                    End Select

                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    ' Unlike the substitution blocks, this branch has no local Try. An empty
                    ' Properties element, or a Property with no attributes, leaves the whole
                    ' method through Exit Sub, so the validity checks are skipped and the document
                    ' stays invalid.
                    Case "Properties"
                        mvarMdxQPProperties = mvarXMLNode
                        If mvarMdxQPProperties.ChildNodes Is Nothing Then Exit Sub
                        If mvarMdxQPProperties.ChildNodes.Count <= 0 Then Exit Sub
                        For Each mvarQPNode In mvarMdxQPProperties.ChildNodes
                            If mvarQPNode.Attributes.Count <= 0 Then Exit Sub
                            Select Case mvarQPNode.Attributes(0).Value
                                Case "Name"
                                    ' A Nothing or whitespace-only value becomes '', and non-blank
                                    ' values are kept untrimmed. A Property with only one
                                    ' attribute makes Attributes(1) Nothing, and the resulting
                                    ' exception ends parsing through the outer Catch. The same
                                    ' pattern holds for every setting below.
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterName = ""
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterName = ""
                                        Else
                                            mvarMdxParameterName = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If
                                Case "Description"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterDescription = ""
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterDescription = ""
                                        Else
                                            mvarMdxParameterDescription = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If
                                Case "DefaultValue"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterDefaultValue = ""
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterDefaultValue = ""
                                        Else
                                            mvarMdxParameterDefaultValue = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If

                                    ' Rewrites a case-insensitive '.AllMembers' ending in exactly
                                    ' that casing. For example, '[Geo].[City].allmembers' becomes
                                    ' '[Geo].[City].AllMembers'.
                                    If UCase(Right(mvarMdxParameterDefaultValue, Len(".AllMembers"))) = UCase(".AllMembers") Then
                                        mvarMdxParameterDefaultValue = Mid(mvarMdxParameterDefaultValue, 1, Len(mvarMdxParameterDefaultValue) - Len(".AllMembers"))
                                        mvarMdxParameterDefaultValue = mvarMdxParameterDefaultValue & ".AllMembers"
                                    End If

                                    ' Rewrites a '.children' ending in any casing to upper case.
                                    ' For example, '[Geo].[Europe].Children' becomes
                                    ' '[Geo].[Europe].CHILDREN'.
                                    If UCase(Right(mvarMdxParameterDefaultValue, Len(".CHILDREN"))) = ".CHILDREN" Then
                                        mvarMdxParameterDefaultValue = Mid(mvarMdxParameterDefaultValue, 1, Len(mvarMdxParameterDefaultValue) - Len(".CHILDREN"))
                                        mvarMdxParameterDefaultValue = mvarMdxParameterDefaultValue & ".CHILDREN"
                                    End If

                                    ' Loading always resets the current value to the normalised
                                    ' default, so any earlier current selection on this instance
                                    ' is lost.
                                    mvarMdxParameterCurrentValue = mvarMdxParameterDefaultValue
                                Case "StartingPosition"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterStartPosition = 0
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterStartPosition = 0
                                        Else
                                            ' The attribute text is converted implicitly to
                                            ' Integer. Non-numeric text throws, and the outer
                                            ' Catch leaves the document invalid because this runs
                                            ' before the validity checks.
                                            mvarMdxParameterStartPosition = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If

                                Case "Type"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterString
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterString
                                        Else
                                            ' Matches the member names of
                                            ' QueryParameterTypeEnumeration exactly, which is the
                                            ' text DoXmlStuff writes through DeclaredName. Unknown
                                            ' text becomes MdxParameterString.
                                            Select Case mvarQPNode.Attributes(1).Value
                                                Case "MdxParameterString"
                                                    mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterString
                                                Case "MdxParameterLong"
                                                    mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterLong
                                                Case "MdxParameterDouble"
                                                    mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterDouble
                                                Case "MdxParameterLogicalOperator"
                                                    mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterLogicalOperator
                                                Case Else
                                                    mvarMdxParameterType = QueryParameterTypeEnumeration.MdxParameterString
                                            End Select
                                        End If
                                    End If

                                Case "ItemType"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression
                                        Else
                                            ' Matches the item type names exactly. Unknown or
                                            ' blank text becomes MdxParameterItemStringExpression,
                                            ' the same default the constructor uses.
                                            Select Case mvarQPNode.Attributes(1).Value
                                                Case "MdxParameterItemStringExpression"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression
                                                Case "MdxParameterItemServerName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemServerName
                                                Case "MdxParameterItemDatabaseName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemDatabaseName
                                                Case "MdxParameterItemCubeName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemCubeName
                                                Case "MdxParameterItemDimensionUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemDimensionUniqueName
                                                Case "MdxParameterItemHierarchyUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemHierarchyUniqueName
                                                Case "MdxParameterItemLevelUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemLevelUniqueName
                                                Case "MdxParameterItemMemberUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemMemberUniqueName
                                                Case "MdxParameterItemChildMemberUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemChildMemberUniqueName
                                                Case "MdxParameterItemMeasureUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemMeasureUniqueName
                                                Case "MdxParameterItemMemberPropertyUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemMemberPropertyUniqueName
                                                Case "MdxParameterItemMemberPropertyValue"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemMemberPropertyValue
                                                Case "MdxParameterItemServerSetUniqueName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemServerSetUniqueName
                                                Case "MdxParameterItemFunctionName"
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemFunctionName
                                                Case Else
                                                    mvarMdxParameterItemType = QueryParameterItemTypeEnumeration.MdxParameterItemStringExpression
                                            End Select
                                        End If
                                    End If

                                Case "ItemSubstitutionMode"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                                        Else
                                            ' Advanced is accepted here even though DoXmlStuff
                                            ' writes no extra data for it. Unknown text becomes
                                            ' Single.
                                            Select Case mvarQPNode.Attributes(1).Value
                                                Case "MdxParameterSubstituteSingle"
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                                                Case "MdxParameterSubstituteAll"
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteAll
                                                Case "MdxParameterSubstituteFromList"
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromList
                                                Case "MdxParameterSubstituteFromMDX"
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromMDX
                                                Case "MdxParameterSubstituteAdvanced"
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteAdvanced
                                                Case Else
                                                    mvarMdxParameterSubstitutionMode = QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle

                                            End Select
                                        End If
                                    End If

                                Case "AllowExtendedLevelMember"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterExtendedLevelMember = False
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterExtendedLevelMember = False
                                        Else
                                            ' Matches 'TRUE' without regard to case, so the
                                            ' 'True'/'False' text that DoXmlStuff writes through
                                            ' Boolean.ToString reads back correctly. Any other
                                            ' text gives False.
                                            If mvarQPNode.Attributes(1).Value.ToUpper = "True".ToUpper Then
                                                mvarMdxParameterExtendedLevelMember = True
                                            Else
                                                mvarMdxParameterExtendedLevelMember = False
                                            End If
                                        End If
                                    End If

                                Case "MemberPropertyLevelName"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterMemberPropertyLevelName = ""
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterMemberPropertyLevelName = ""
                                        Else
                                            ' Stored exactly as read. Entity text is decoded only
                                            ' when the MdxParameterMemberPropertyLevelName getter
                                            ' runs.
                                            mvarMdxParameterMemberPropertyLevelName = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If

                                Case "MemberPropertyUniqueName"
                                    If mvarQPNode.Attributes(1).Value Is Nothing Then
                                        mvarMdxParameterMemberPropertyUniqueName = ""
                                    Else
                                        If mvarQPNode.Attributes(1).Value.Trim = "" Then
                                            mvarMdxParameterMemberPropertyUniqueName = ""
                                        Else
                                            mvarMdxParameterMemberPropertyUniqueName = mvarQPNode.Attributes(1).Value
                                        End If
                                    End If

                            End Select
                        Next
                        ' Validity needs a name, a default value and a start position of at least
                        ' 0. For example, a parameter saved with an empty default loads its other
                        ' fields but stays invalid.
                        If mvarMdxParameterName = "" Then Exit Sub
                        If mvarMdxParameterDefaultValue = "" Then Exit Sub
                        If mvarMdxParameterStartPosition < 0 Then Exit Sub
                        mvarIsValidDocument = True

                End Select
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty QueryParameter element in the parent document, places it among the children
    ''' of Parent.MdxParametersNode, and fills it through DoXmlStuff. moveDown is overwritten with
    ''' False, so the element goes directly before the child at position index, or at the end when
    ''' index matches no child. For example, with children A, B, C and index 1 the result is A, new,
    ''' B, C; with index 5 it is A, B, C, new.
    ''' </summary>
    Public Function CreateXMLNodeEdit(ByVal index As Integer, Optional ByVal moveDown As Boolean = True) As Boolean
        ' The field is replaced and the element is inserted before DoXmlStuff checks its
        ' preconditions. When DoXmlStuff returns False, the empty element stays in the document
        ' and this instance points at it.
        mvarMdxQP = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameter")
        Dim i As Integer = 0
        Dim selectedElement As XmlElement = Nothing
        ' The loop casts every child to XmlElement, so index counts only the element children this
        ' node holds.
        For Each child As XmlElement In Parent.MdxParametersNode.ChildNodes
            If i = index Then
                selectedElement = child
                Exit For
            End If
            i = i + 1
        Next
        moveDown = False
        If Not selectedElement Is Nothing Then
            If moveDown Then
                Parent.MdxParametersNode.InsertAfter(mvarMdxQP, selectedElement)
            Else
                Parent.MdxParametersNode.InsertBefore(mvarMdxQP, selectedElement)
            End If
        Else
            Parent.MdxParametersNode.AppendChild(mvarMdxQP)
        End If
        Return DoXmlStuff(mvarMdxQP)
    End Function


    ''' <summary>
    ''' With moveDown True, the new element goes right after the child at index. With moveDown
    ''' False, index is reduced by one and the element goes before that child. For example, with
    ''' children A, B, C: index 1 and True gives A, B, new, C; index 1 and False targets A and gives
    ''' new, A, B, C. An index that matches no child, including 0 with False, appends the element at
    ''' the end.
    ''' </summary>
    Public Function CreateXMLNode(ByVal index As Integer, Optional ByVal moveDown As Boolean = True) As Boolean
        mvarMdxQP = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameter")
        Dim i As Integer = 0
        Dim selectedElement As XmlElement = Nothing
        If Not moveDown Then
            index = index - 1
        End If
        For Each child As XmlElement In Parent.MdxParametersNode.ChildNodes
            If i = index Then
                selectedElement = child
                Exit For
            End If
            i = i + 1
        Next
        If Not selectedElement Is Nothing Then
            If moveDown Then
                Parent.MdxParametersNode.InsertAfter(mvarMdxQP, selectedElement)
            Else
                Parent.MdxParametersNode.InsertBefore(mvarMdxQP, selectedElement)
            End If
        Else
            Parent.MdxParametersNode.AppendChild(mvarMdxQP)
        End If
        Return DoXmlStuff(mvarMdxQP)
    End Function

    ''' <summary>
    ''' Places the element exactly as CreateXMLNodeEdit does: before the child at index, or at the
    ''' end when no child has that position.
    ''' </summary>
    Public Function CreateXMLNodeOnEdit(ByVal index As Integer, Optional ByVal moveDown As Boolean = True) As Boolean
        mvarMdxQP = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameter")
        Dim i As Integer = 0
        Dim selectedElement As XmlElement = Nothing
        For Each child As XmlElement In Parent.MdxParametersNode.ChildNodes
            If i = index Then
                selectedElement = child
                Exit For
            End If
            i = i + 1
        Next
        moveDown = False
        If Not selectedElement Is Nothing Then
            If moveDown Then
                Parent.MdxParametersNode.InsertAfter(mvarMdxQP, selectedElement)
            Else
                Parent.MdxParametersNode.InsertBefore(mvarMdxQP, selectedElement)
            End If
        Else
            Parent.MdxParametersNode.AppendChild(mvarMdxQP)
        End If
        Return DoXmlStuff(mvarMdxQP)
    End Function

    ''' <summary>
    ''' Appends a new element after all existing parameters and fills it. Like the other variants,
    ''' the element stays in the document even when filling fails.
    ''' </summary>
    Public Function CreateXMLNode() As Boolean
        mvarMdxQP = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameter")
        Parent.MdxParametersNode.AppendChild(mvarMdxQP)
        Return DoXmlStuff(mvarMdxQP)
    End Function

    ''' <summary>
    ''' Fills the given element, whose parameter shadows the field of the same name, with the layout
    ''' InitialiseDocument reads: QueryParameterSubstitutionLists,
    ''' QueryParameterSubstitutionMdxCommand and Properties, in that order. It returns False without
    ''' writing when the parent has no document or parameters node or the name is empty, and returns
    ''' False on any exception; both leave mvarIsValidDocument False. It only appends, so running it
    ''' twice on one element duplicates the children.
    ''' </summary>
    Public Function DoXmlStuff(mvarMdxQP As XmlElement) As Boolean

        Try
            Dim mvarQPSubstitutionNode As XmlElement
            Dim mvarQPSubstitutionItem As QueryParameterSubstitutionItem
            mvarIsValidDocument = False
            If Parent.QueryDocument Is Nothing Then Exit Function
            If Parent.MdxParametersNode Is Nothing Then Exit Function
            If mvarMdxParameterName = "" Then Exit Function

            mvarMdxQPSubstitutionList = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameterSubstitutionLists")
            mvarMdxQP.AppendChild(mvarMdxQPSubstitutionList)
            mvarMdxQPSubstitutionMdx = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameterSubstitutionMdxCommand")
            mvarMdxQP.AppendChild(mvarMdxQPSubstitutionMdx)

            mvarMdxQPProperties = CType(Parent.QueryDocument, XmlDocument).CreateElement("Properties")
            mvarMdxQP.AppendChild(mvarMdxQPProperties)

            ' Each setting is a Property element whose 'name' attribute comes before its 'value'
            ' attribute. InitialiseDocument reads the attributes by position, so this order must
            ' be kept.
            mvarMdxQPName = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPName.SetAttribute("name", "Name")
            mvarMdxQPName.SetAttribute("value", mvarMdxParameterName)
            mvarMdxQPProperties.AppendChild(mvarMdxQPName)

            mvarMdxQPDescription = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPDescription.SetAttribute("name", "Description")
            ' Writes the full stored description with its name=value pairs, not the trimmed text
            ' the MdxParameterDescription getter returns. This is what lets the pairs survive a
            ' save and reload.
            mvarMdxQPDescription.SetAttribute("value", mvarMdxParameterDescription)
            mvarMdxQPProperties.AppendChild(mvarMdxQPDescription)

            mvarMdxQPDefaultValue = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPDefaultValue.SetAttribute("name", "DefaultValue")
            mvarMdxQPDefaultValue.SetAttribute("value", mvarMdxParameterDefaultValue)
            mvarMdxQPProperties.AppendChild(mvarMdxQPDefaultValue)

            mvarMdxQPStartingPosition = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPStartingPosition.SetAttribute("name", "StartingPosition")
            ' Writes the raw field, so an unset position is saved as 0 and loads back as 0. The
            ' getter's substitution of 1 is not applied here.
            mvarMdxQPStartingPosition.SetAttribute("value", CStr(mvarMdxParameterStartPosition))
            mvarMdxQPProperties.AppendChild(mvarMdxQPStartingPosition)

            mvarMdxQPType = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPType.SetAttribute("name", "Type")
            ' InitialiseDocument reads this attribute back by matching the enumeration member
            ' names listed there. Text it does not recognise falls back to MdxParameterString.
            mvarMdxQPType.SetAttribute("value", DeclaredName(mvarMdxParameterType))
            mvarMdxQPProperties.AppendChild(mvarMdxQPType)

            mvarMdxQPItemType = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPItemType.SetAttribute("name", "ItemType")
            mvarMdxQPItemType.SetAttribute("value", DeclaredName(mvarMdxParameterItemType))
            mvarMdxQPProperties.AppendChild(mvarMdxQPItemType)

            ' The same field variable is reused for four different Property elements. After this
            ' block it refers only to the ItemSubstitutionMode element.
            mvarMdxQPItemSubstitutionMode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPItemSubstitutionMode.SetAttribute("name", "AllowExtendedLevelMember")
            mvarMdxQPItemSubstitutionMode.SetAttribute("value", mvarMdxParameterExtendedLevelMember.ToString)
            mvarMdxQPProperties.AppendChild(mvarMdxQPItemSubstitutionMode)

            mvarMdxQPItemSubstitutionMode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPItemSubstitutionMode.SetAttribute("name", "MemberPropertyLevelName")
            mvarMdxQPItemSubstitutionMode.SetAttribute("value", mvarMdxParameterMemberPropertyLevelName)
            mvarMdxQPProperties.AppendChild(mvarMdxQPItemSubstitutionMode)

            mvarMdxQPItemSubstitutionMode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPItemSubstitutionMode.SetAttribute("name", "MemberPropertyUniqueName")
            mvarMdxQPItemSubstitutionMode.SetAttribute("value", mvarMdxParameterMemberPropertyUniqueName)
            mvarMdxQPProperties.AppendChild(mvarMdxQPItemSubstitutionMode)

            mvarMdxQPItemSubstitutionMode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarMdxQPItemSubstitutionMode.SetAttribute("name", "ItemSubstitutionMode")
            mvarMdxQPItemSubstitutionMode.SetAttribute("value", DeclaredName(mvarMdxParameterSubstitutionMode))
            mvarMdxQPProperties.AppendChild(mvarMdxQPItemSubstitutionMode)

            mvarMdxQPSubstitutionMdxProperties = CType(Parent.QueryDocument, XmlDocument).CreateElement("Properties")
            mvarMdxQPSubstitutionMdx.AppendChild(mvarMdxQPSubstitutionMdxProperties)

            ' Placeholders with empty values are always written so that the five Property elements
            ' exist at fixed positions 0 to 4. For modes other than FromMDX they stay empty, and
            ' InitialiseDocument later replaces the blank Server, Database and Cube with the
            ' parent's names.
            mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarQPSubstitutionNode.SetAttribute("name", "Server")
            mvarQPSubstitutionNode.SetAttribute("value", "")
            mvarMdxQPSubstitutionMdxProperties.AppendChild(mvarQPSubstitutionNode)

            mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarQPSubstitutionNode.SetAttribute("name", "Database")
            mvarQPSubstitutionNode.SetAttribute("value", "")
            mvarMdxQPSubstitutionMdxProperties.AppendChild(mvarQPSubstitutionNode)

            mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarQPSubstitutionNode.SetAttribute("name", "Cube")
            mvarQPSubstitutionNode.SetAttribute("value", "")
            mvarMdxQPSubstitutionMdxProperties.AppendChild(mvarQPSubstitutionNode)

            mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarQPSubstitutionNode.SetAttribute("name", "Display")
            mvarQPSubstitutionNode.SetAttribute("value", "")
            mvarMdxQPSubstitutionMdxProperties.AppendChild(mvarQPSubstitutionNode)

            mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("Property")
            mvarQPSubstitutionNode.SetAttribute("name", "Key")
            mvarQPSubstitutionNode.SetAttribute("value", "")
            mvarMdxQPSubstitutionMdxProperties.AppendChild(mvarQPSubstitutionNode)

            mvarMdxQPSubstitutionMdxConnectString = CType(Parent.QueryDocument, XmlDocument).CreateElement("ConnectionString")
            mvarMdxQPSubstitutionMdx.AppendChild(mvarMdxQPSubstitutionMdxConnectString)
            ' Empty CDATA sections are created ahead of time so that the FromMDX branch can set
            ' their values in place. InitialiseDocument expects each of these elements to have a
            ' CDATA section as its first child.
            mvarMdxQPSubstitutionMdxConnectStringCData = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection("")
            mvarMdxQPSubstitutionMdxConnectString.AppendChild(mvarMdxQPSubstitutionMdxConnectStringCData)

            mvarMdxQPSubstitutionMdxCommand = CType(Parent.QueryDocument, XmlDocument).CreateElement("MdxCommand")
            mvarMdxQPSubstitutionMdx.AppendChild(mvarMdxQPSubstitutionMdxCommand)
            mvarMdxQPSubstitutionMdxCommandCData = CType(Parent.QueryDocument, XmlDocument).CreateCDataSection("")
            mvarMdxQPSubstitutionMdxCommand.AppendChild(mvarMdxQPSubstitutionMdxCommandCData)
            ' Only the list and MDX modes write data. Single, All and Advanced leave the MDX
            ' placeholders empty and the substitution list element without children.
            Select Case MdxParameterSubstitutionMode
                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteSingle
                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteAll
                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromList
                    ' Writes one QueryParameterSubstitutionList element per item, with Display and
                    ' Key attributes that InitialiseDocument reads back into a new item each.
                    ' Items are written only in FromList mode, so a list kept in another mode is
                    ' not saved.
                    If Not mvarMdxParameterSubstitutionList Is Nothing Then
                        If mvarMdxParameterSubstitutionList.Count > 0 Then
                            For Each mvarQPSubstitutionItem In mvarMdxParameterSubstitutionList
                                mvarQPSubstitutionNode = CType(Parent.QueryDocument, XmlDocument).CreateElement("QueryParameterSubstitutionList")
                                mvarQPSubstitutionNode.SetAttribute("Display", mvarQPSubstitutionItem.MdxSubstitutionDisplayName)
                                mvarQPSubstitutionNode.SetAttribute("Key", mvarQPSubstitutionItem.MdxSubstitutionKeyName)
                                mvarMdxQPSubstitutionList.AppendChild(mvarQPSubstitutionNode)
                            Next
                        End If
                    End If
                Case QueryParameterSubstitutionModeEnumeration.MdxParameterSubstituteFromMDX
                    If Not mvarMdxParameterSubstitutionMDX Is Nothing Then
                        ' ChildNodes positions 0 to 4 are the Server, Database, Cube, Display and
                        ' Key elements created above, in that order. Adding or reordering
                        ' placeholders would shift these indexes.
                        mvarMdxQPSubstitutionMdxProperties.ChildNodes(0).Attributes("value").Value = mvarMdxParameterSubstitutionMDX.MdxSubstitutionServerName
                        mvarMdxQPSubstitutionMdxProperties.ChildNodes(1).Attributes("value").Value = mvarMdxParameterSubstitutionMDX.MdxSubstitutionDatabaseName
                        mvarMdxQPSubstitutionMdxProperties.ChildNodes(2).Attributes("value").Value = mvarMdxParameterSubstitutionMDX.MdxSubstitutionCubeName
                        mvarMdxQPSubstitutionMdxProperties.ChildNodes(3).Attributes("value").Value = DeclaredName(mvarMdxParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName)
                        mvarMdxQPSubstitutionMdxProperties.ChildNodes(4).Attributes("value").Value = DeclaredName(mvarMdxParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName)
                        mvarMdxQPSubstitutionMdxConnectStringCData.Value = mvarMdxParameterSubstitutionMDX.MdxSubstitutionConnectString
                        mvarMdxQPSubstitutionMdxCommandCData.Value = mvarMdxParameterSubstitutionMDX.MdxSubstitutionMDX
                    End If

            End Select
            mvarIsValidDocument = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the entire parent document, not just this parameter, to Parent.ItemFile. Any
    ''' exception, such as a missing parent or a failed write, returns False.
    ''' </summary>
    Public Function SaveDocument() As Boolean
        Try
            Parent.QueryDocument.Save(Parent.ItemFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a new parameter under MyParent, or under this parameter's parent when MyParent is
    ''' Nothing, and copies the settings through the public properties. The order of the assignments
    ''' matters because several setters have side effects on the description string and on the
    ''' captions.
    ''' </summary>
    Public Function Clone(ByVal MyParent As QueryBase) As QueryParameter
        Dim lParam As QueryParameter
        Dim lParamTemp As QueryParameter
        If MyParent Is Nothing Then
            lParam = New QueryParameter(mvarParent)
        Else
            lParam = New QueryParameter(MyParent)
        End If

        lParam.MdxParameterName = MdxParameterName
        ' Must come first: it sets the clone's description to the plain text only, and the pair
        ' setters below then append their pairs to it.
        lParam.MdxParameterDescription = MdxParameterDescription
        If LinkedParameters IsNot Nothing AndAlso LinkedParameters.Count > 0 Then
            For Each par As QueryParameter In LinkedParameters
                lParamTemp = par
                ' Each linked parameter is cloned under its own parent, not the new one, and the
                ' recursion follows that parameter's own LinkedParameters in turn.
                lParamTemp = lParamTemp.Clone(par.Parent)
                If lParamTemp IsNot Nothing Then
                    lParam.LinkedParameters.Add(lParamTemp)
                End If
            Next
        End If
        ' Each of these setters adds a pair to the clone's description. A pair absent here is
        ' written to the clone with an empty value, so the clone's getter returns '' instead of
        ' Nothing.
        lParam.LinkedTo = LinkedTo
        lParam.LinkedType = LinkedType
        lParam.DefaultDisplayName = DefaultDisplayName
        lParam.AllowedSelection = AllowedSelection
        ' CurrentCaption is set before DefaultCaption, so the caption seeded by the CurrentCaption
        ' setter is then overwritten by this parameter's DefaultCaption, even when that is ''.
        lParam.CurrentCaption = CurrentCaption
        lParam.DefaultCaption = DefaultCaption
        ' Copies the effective value, so True from any linked parameter is stored as the clone's
        ' own 'auto_search' pair. The auto_select, auto_run, RAG_run and RAG_controled pairs are
        ' not set by this method.
        lParam.AutoSearch = AutoSearch
        lParam.SearchFunction = SearchFunction
        lParam.Limit = Limit
        lParam.Criteria = Criteria
        lParam.MdxParameterDefaultValue = MdxParameterDefaultValue
        lParam.MdxParameterCurrentValue = MdxParameterCurrentValue
        lParam.MdxParameterMemberPropertyLevelName = MdxParameterMemberPropertyLevelName
        lParam.MdxParameterMemberPropertyUniqueName = MdxParameterMemberPropertyUniqueName
        ' Passes the getter's value, so an unset position of 0 arrives in the clone as 1.
        lParam.MdxParameterStartPosition = MdxParameterStartPosition
        lParam.MdxParameterType = MdxParameterType
        lParam.MdxParameterItemType = MdxParameterItemType
        lParam.MdxParameterSubstitutionMode = MdxParameterSubstitutionMode
        ' The list and MDX settings are passed through their own Clone methods rather than
        ' assigned directly.
        lParam.MdxParameterSubstitutionList = MdxParameterSubstitutionList.Clone
        lParam.QueryParameterSubstitutionMDX = QueryParameterSubstitutionMDX.Clone

        lParam.MdxParameterAllowExtendedLevelMember = MdxParameterAllowExtendedLevelMember

        Return lParam
    End Function

    ''' <summary>
    ''' Copies the same settings as the other Clone, except that the name becomes MyName and
    ''' LinkedParameters are not copied. The clone starts with an empty link list, so its Auto* and
    ''' RAG getters read only its own pairs.
    ''' </summary>
    Public Function Clone(ByVal MyParent As QueryBase, ByVal MyName As String) As QueryParameter

        Dim lParam As QueryParameter
        If MyParent Is Nothing Then
            lParam = New QueryParameter(mvarParent)
        Else
            lParam = New QueryParameter(MyParent)
        End If

        lParam.MdxParameterName = MyName
        lParam.MdxParameterDescription = MdxParameterDescription
        lParam.LinkedTo = LinkedTo
        lParam.LinkedType = LinkedType
        lParam.DefaultDisplayName = DefaultDisplayName
        lParam.AllowedSelection = AllowedSelection
        lParam.CurrentCaption = CurrentCaption
        lParam.DefaultCaption = DefaultCaption
        lParam.AutoSearch = AutoSearch
        lParam.SearchFunction = SearchFunction
        lParam.Limit = Limit
        lParam.Criteria = Criteria
        lParam.MdxParameterDefaultValue = MdxParameterDefaultValue
        lParam.MdxParameterCurrentValue = MdxParameterCurrentValue
        lParam.MdxParameterMemberPropertyLevelName = MdxParameterMemberPropertyLevelName
        lParam.MdxParameterMemberPropertyUniqueName = MdxParameterMemberPropertyUniqueName
        lParam.MdxParameterStartPosition = MdxParameterStartPosition
        lParam.MdxParameterType = MdxParameterType
        lParam.MdxParameterItemType = MdxParameterItemType
        lParam.MdxParameterSubstitutionMode = MdxParameterSubstitutionMode
        lParam.MdxParameterSubstitutionList = MdxParameterSubstitutionList.Clone
        lParam.QueryParameterSubstitutionMDX = QueryParameterSubstitutionMDX.Clone

        lParam.MdxParameterAllowExtendedLevelMember = MdxParameterAllowExtendedLevelMember

        Return lParam
    End Function


End Class
