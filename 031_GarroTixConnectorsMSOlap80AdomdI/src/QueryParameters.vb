' Models the parameters of a query and how their values are substituted into MDX: an ordered
' QueryParameters collection owned by a QueryBase, plus substitution entries (display/key string
' pairs), their keyed collection, and an MDX substitution definition that pairs a query text and
' its connection, server, database and cube names with a rule. QueryParameters treats
' MdxParameterName as its identity: Add skips a name that is already present, and IndexOf and the
' string indexer look items up by that name. QueryParameterSubstitutionItems does the same with
' MdxSubstitutionKeyName. The Clone methods give copies that do not share item or rule objects
' with the source.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Data.LowLevel.SQLInfo
Imports System.Collections
Imports System.Data.OleDb


#Region " QUERY PARAMETER MDX SUBSTITUTION ITEM CLASS "
''' <summary>
''' Pairs two substitution-rule values, one for the display side and one for the key side of a
''' substituted parameter.
''' </summary>
Public Class QueryParameterMdxSubstitutionItem
    ''' <summary>
    ''' Both fields start as MdxParameterSubstitutionMDXRuleDimensionUniqueName, so an item built
    ''' with the empty constructor uses that rule for both sides.
    ''' </summary>
    Private mvarMdxSubstitutionDisplayName As QueryParameterSubstitutionMDXRuleEnumeration = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionUniqueName
    Private mvarMdxSubstitutionKeyName As QueryParameterSubstitutionMDXRuleEnumeration = QueryParameterSubstitutionMDXRuleEnumeration.MdxParameterSubstitutionMDXRuleDimensionUniqueName
    Public Sub New()
    End Sub
    Public Sub New(ByVal MyMdxSubstitutionDisplayName As QueryParameterSubstitutionMDXRuleEnumeration, ByVal MyMdxSubstitutionKeyName As QueryParameterSubstitutionMDXRuleEnumeration)
        mvarMdxSubstitutionDisplayName = MyMdxSubstitutionDisplayName
        mvarMdxSubstitutionKeyName = MyMdxSubstitutionKeyName
    End Sub
    Public Property MdxSubstitutionDisplayName() As QueryParameterSubstitutionMDXRuleEnumeration
        Get
            Return mvarMdxSubstitutionDisplayName
        End Get
        Set(ByVal Value As QueryParameterSubstitutionMDXRuleEnumeration)
            mvarMdxSubstitutionDisplayName = Value
        End Set
    End Property
    Public Property MdxSubstitutionKeyName() As QueryParameterSubstitutionMDXRuleEnumeration
        Get
            Return mvarMdxSubstitutionKeyName
        End Get
        Set(ByVal Value As QueryParameterSubstitutionMDXRuleEnumeration)
            mvarMdxSubstitutionKeyName = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns a new item with the same two rule values; both are enumeration values, so the copy
    ''' is fully independent of the original.
    ''' </summary>
    Public Function Clone() As QueryParameterMdxSubstitutionItem
        Dim MyMdxSubstitutionItem As New QueryParameterMdxSubstitutionItem
        MyMdxSubstitutionItem.MdxSubstitutionDisplayName = Me.MdxSubstitutionDisplayName
        MyMdxSubstitutionItem.MdxSubstitutionKeyName = Me.MdxSubstitutionKeyName
        Return MyMdxSubstitutionItem
    End Function

End Class
#End Region

#Region " QUERY PARAMETERS COLLECTION "
''' <summary>
''' Collection di oggetti PARAMETER
''' </summary>
Public Class QueryParameters
    Inherits BaseCollectionObject
    ''' <summary>
    ''' Owning query; Client and Solution are both reached through it, so they need a parent that is
    ''' not Nothing.
    ''' </summary>
    Private mvarParent As QueryBase

    ''' <summary>
    ''' The parent is only stored; passing it ByRef has no further effect here.
    ''' </summary>
    Public Sub New(ByRef MyParent As QueryBase)
        mvarParent = MyParent
    End Sub
    ''' <summary>
    ''' Inserts at the given position only when no item already has this MdxParameterName. Otherwise
    ''' nothing is inserted and the position of the existing item with that name is returned, so the
    ''' caller's index is ignored.
    ''' </summary>
    Public Overloads Function Add(ByVal parameter As QueryParameter, ByVal index As Integer) As Integer
        If Not Me.CheckingExistingItem(parameter.MdxParameterName) Then
            Me.Insert(index, parameter)
            Return index
        Else
            Return Me.IndexOf(parameter)
        End If
    End Function ' Add
    ''' <summary>
    ''' Appends at the end when the name is new and returns the new last index. For example, with 2
    ''' items it inserts at 2 and returns 2. A duplicate name returns the existing item's index
    ''' instead.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As QueryParameter) As Integer
        If Not Me.CheckingExistingItem(MyCategory.MdxParameterName) Then
            Me.Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function ' Add

    ''' <summary>
    ''' Inserts directly into the list without the name check that Add performs, so calling it
    ''' directly can leave two items with the same MdxParameterName.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryParameter)

        Me.List.Insert(MyIndex, MyCategory)

    End Sub ' Insert
    Public Sub Remove(ByVal MyCategory As QueryParameter)

        Me.List.Remove(MyCategory)

    End Sub ' Remove
    Public Function Contains(ByVal MyCategory As QueryParameter) As Boolean

        Return Me.List.Contains(MyCategory)

    End Function ' Contains
    ''' <summary>
    ''' Matches by MdxParameterName rather than by reference, so a different QueryParameter object
    ''' with an equal name is found. The argument must be a QueryParameter for the CType to succeed.
    ''' The loop does not stop at a match, so if names repeat, the last matching index is returned;
    ''' it returns -1 when nothing matches.
    ''' </summary>
    Public Overrides Function IndexOf(ByVal param As Object) As Integer
        Dim MyCategory As QueryParameter = CType(param, QueryParameter)
        IndexOf = -1
        Dim Index As Integer = 0
        For Each Item As QueryParameter In List
            If MyCategory.MdxParameterName = Item.MdxParameterName Then
                IndexOf = Index
            End If
            Index += 1
        Next
    End Function ' IndexOf

    ' Property
    ''' <summary>
    ''' Restituisce true se almeno uno dei parametri della collection è un RAG
    ''' </summary>
    Public ReadOnly Property IsRAG() As Boolean
        Get
            Dim MyItem As QueryParameter
            Dim MyRet As Boolean = False
            ' Stops at the first parameter flagged RAG; an empty collection gives False.
            ' IsRAGcontroled and IsAutoRun below follow the same any-match pattern.
            For Each MyItem In Me.List
                If MyItem.RAG = True Then
                    MyRet = True
                    Exit For
                End If
            Next
            Return MyRet
        End Get
    End Property
    ''' <summary>
    ''' Restituisce true se almeno uno dei parametri della collection è un RAGcontroled
    ''' </summary>
    Public ReadOnly Property IsRAGcontroled() As Boolean
        Get
            Dim MyItem As QueryParameter
            Dim MyRet As Boolean = False
            For Each MyItem In Me.List
                If MyItem.RAGcontroled = True Then
                    MyRet = True
                    Exit For
                End If
            Next
            Return MyRet
        End Get
    End Property
    ''' <summary>
    ''' Restituisce true se almeno uno dei parametri della collection è un AutoRun
    ''' </summary>
    Public ReadOnly Property IsAutoRun() As Boolean
        Get
            Dim MyItem As QueryParameter
            Dim MyRet As Boolean = False
            For Each MyItem In Me.List
                If MyItem.AutoRun = True Then
                    MyRet = True
                    Exit For
                End If
            Next
            Return MyRet
        End Get
    End Property
    ''' <summary>
    ''' Restituisce true se all'interno della collection è stata effettuata una seconda query di appoggio
    ''' sul cubo
    ''' </summary>
    Public ReadOnly Property IsExecuted() As Boolean
        Get
            Dim MyItem As QueryParameter
            Dim MyRet As Boolean = False
            ' True as soon as any one parameter reports IsExecuted; it does not require all of
            ' them.
            For Each MyItem In Me.List
                If MyItem.IsExecuted = True Then
                    MyRet = True
                    Exit For
                End If
            Next
            Return MyRet
        End Get
    End Property
    ''' <summary>
    ''' Ritorna le stringhe dei parametri da mostrare 
    ''' nella ComboBox del report
    ''' </summary>
    Public ReadOnly Property ParamStrings() As String(,)
        Get
            Dim MyResult As String(,)
            Dim k As Integer

            Dim Item As QueryParameter
            ' The first pass counts the parameters that are not hidden so the result array can be
            ' sized exactly before the second pass fills it.
            Dim VisibleParamCount As Integer = 0
            For Each Item In Me
                If Not Item.IsHidden Then
                    VisibleParamCount += 1
                End If
            Next
            ' Column 0 holds the parameter name and column 1 its caption. With no visible
            ' parameters the upper bound is -1, which gives an array with zero rows rather than an
            ' error.
            ReDim MyResult(VisibleParamCount - 1, 1)

            k = 0
            ' k advances only for visible items, so hidden ones leave no gap. For example, with
            ' parameters P1, P2 (hidden) and P3, the rows are 0 = P1 and 1 = P3.
            For i As Integer = 0 To Me.Count - 1
                If Not Me(i).IsHidden Then
                    MyResult(k, 0) = Me(i).MdxParameterName
                    MyResult(k, 1) = Me(i).Caption
                    k += 1
                End If
            Next

            Return MyResult

        End Get
    End Property

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryParameters
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryParameter
        Get
            ' Positional access straight into the underlying list; an index outside 0 to Count - 1
            ' raises the list's out-of-range error.
            Return CType(MyBase.List(MyIndex), QueryParameter)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryParameter
        Get
            ' Returns the first parameter whose MdxParameterName equals the given name exactly, or
            ' Nothing when none does.
            For Each myQueryParameter As QueryParameter In MyBase.List
                If myQueryParameter.MdxParameterName = MyItemName Then
                    Return myQueryParameter
                End If
            Next
            Return Nothing
        End Get
    End Property
    ' Read Only Property
    Public ReadOnly Property Parent() As QueryBase
        Get
            Return mvarParent
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            ' Resolved through the parent's Solution on each call, so it reflects whatever
            ' Solution the parent currently has.
            Return mvarParent.Solution.Client
        End Get
    End Property
    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarParent.Solution
        End Get
    End Property
    ' Public Function
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        ' Used by Add as the duplicate test. It uses String.Equals, so the comparison is
        ' case-sensitive, and each item's MdxParameterName must be non-null for the call.
        If Me.Count <= 0 Then
            Return False
        Else
            For i = 0 To Me.Count - 1

                If Me.Item(i).MdxParameterName.Equals(Key) Then
                    Return True
                End If

            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reports whether some item other than the one named like MyCategory already uses Key. For
    ''' example, with items A and B and MyCategory A: Key "A" gives False because A's own entry is
    ''' skipped, and Key "B" gives True.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal MyCategory As QueryParameter, ByVal Key As String) As Boolean
        Dim i As Integer
        If Me.Count <= 0 Then
            Return False
        Else
            For i = 0 To Me.Count - 1
                With Me.Item(i)
                    ' Skips every item whose name equals MyCategory's current name, which excludes
                    ' MyCategory's own entry from the test.
                    If Not .MdxParameterName.Equals(MyCategory.MdxParameterName) Then
                        If .MdxParameterName.Equals(Key) Then
                            Return True
                        End If
                    End If
                End With
            Next
            Return False
        End If
    End Function

End Class
#End Region

#Region " QUERY PARAMETER SOLUTION SUBSTITUTIONITEM CLASS "
''' <summary>
''' A display-name/key-name pair of strings. Both default to an empty string, and the key name is
''' what the owning collection uses to tell entries apart.
''' </summary>
Public Class QueryParameterSubstitutionItem
    Private mvarMdxSubstitutionDisplayName As String = ""
    Private mvarMdxSubstitutionKeyName As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal MyMdxSubstitutionDisplayName As String, ByVal MyMdxSubstitutionKeyName As String)
        mvarMdxSubstitutionDisplayName = MyMdxSubstitutionDisplayName
        mvarMdxSubstitutionKeyName = MyMdxSubstitutionKeyName
    End Sub
    Public Property MdxSubstitutionDisplayName() As String
        Get
            Return mvarMdxSubstitutionDisplayName
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionDisplayName = Value
        End Set
    End Property
    Public Property MdxSubstitutionKeyName() As String
        Get
            Return mvarMdxSubstitutionKeyName
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionKeyName = Value
        End Set
    End Property
End Class
#End Region

#Region " QUERY PARAMETER SUBSTITUTION ITEMS COLLECTION "
''' <summary>
''' Keyed list of substitution entries in which MdxSubstitutionKeyName serves as the unique key when
''' entries are added through Add.
''' </summary>
Public Class QueryParameterSubstitutionItems
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()


    End Sub
    Public Overloads Function Add(ByVal MyCategory As QueryParameterSubstitutionItem) As Integer
        ' Appends only when the key is new and returns the new last index.
        If Not Me.CheckingExistingItem(MyCategory.MdxSubstitutionKeyName) Then
            Me.Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else
            ' For a duplicate key, returns the position of the first stored entry with that key.
            ' The argument object itself is not added.
            Return Me.IndexOf(Me.Item(MyCategory.MdxSubstitutionKeyName))
        End If

    End Function ' Add

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryParameterSubstitutionItem)

        ' No key check here, unlike Add.
        Me.List.Insert(MyIndex, MyCategory)

    End Sub ' Insert
    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryParameterSubstitutionItem
        Get

            Return CType(Me.List.Item(Index), QueryParameterSubstitutionItem)

        End Get

    End Property ' Item

    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryParameterSubstitutionItem
        Get
            Dim i As Integer
            If Me.Count <= 0 Then
                Return Nothing
            Else
                ' Linear search that returns the first entry whose key name matches exactly
                ' (case-sensitive), or Nothing if no entry matches or the list is empty.
                For i = 0 To Me.Count - 1
                    If Me.Item(i).MdxSubstitutionKeyName.Equals(Mykey) Then
                        Return Me.Item(i)
                    End If
                Next
                Return Nothing
            End If
        End Get

    End Property ' Item


    Public Sub Remove(ByVal Category As QueryParameterSubstitutionItem)

        Me.List.Remove(Category)

    End Sub ' Remove
    Public Function Contains(ByVal Category As QueryParameterSubstitutionItem) As Boolean

        Return Me.List.Contains(Category)

    End Function ' Contains
    ''' <summary>
    ''' Unlike QueryParameters.IndexOf, this compares object references, so an equal-keyed but
    ''' different object returns -1.
    ''' </summary>
    Public Function IndexOf(ByVal Category As QueryParameterSubstitutionItem) As Integer

        Return Me.List.IndexOf(Category)

    End Function ' IndexOf
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        If Me.Count <= 0 Then
            Return False
        Else
            For i = 0 To Me.Count - 1
                ' The same exact, case-sensitive key test that the string indexer uses; each
                ' stored key name must be non-null.
                If Me.Item(i).MdxSubstitutionKeyName.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds new entry objects, so editing the clone's entries does not touch the originals. An
    ''' empty source gives an empty clone.
    ''' </summary>
    Public Function Clone() As QueryParameterSubstitutionItems
        Dim MyClonedItems As New QueryParameterSubstitutionItems
        If Me.Count <= 0 Then
            Return MyClonedItems
        Else
            For i As Integer = 0 To Me.Count - 1
                Dim MyNewItem As New QueryParameterSubstitutionItem
                MyNewItem.MdxSubstitutionDisplayName = Me.Item(i).MdxSubstitutionDisplayName
                MyNewItem.MdxSubstitutionKeyName = Me.Item(i).MdxSubstitutionKeyName
                ' Going through Add keeps only the first of any entries sharing a key, so a source
                ' that got duplicates through Insert yields a shorter clone.
                MyClonedItems.Add(MyNewItem)
            Next
            Return MyClonedItems
        End If
    End Function
End Class
#End Region

#Region " QUERY PARAMETER SOLUTION SUBSTITUTION MDX CLASS "
''' <summary>
''' Describes a substitution driven by an MDX query: the query text, how to reach the source
''' (connect string, server, database, cube) and the rule object deciding what to use for display
''' and key.
''' </summary>
Public Class QueryParameterSubstitutionMDX
    Private mvarMdxSubstitutionMDX As String = ""
    Private mvarMdxSubstitutionConnectString As String = ""
    Private mvarMdxSubstitutionServerName As String = ""
    Private mvarMdxSubstitutionDatabaseName As String = ""
    Private mvarMdxSubstitutionCubeName As String = ""
    ''' <summary>
    ''' Each instance starts with its own rule object, which has the default dimension-unique-name
    ''' rule on both sides, so MdxSubstitutionRule is not Nothing unless it is explicitly set so.
    ''' </summary>
    Private mvarMdxSubstitutionRule As New QueryParameterMdxSubstitutionItem

    Public Sub New()
    End Sub
    Public Sub New(ByVal MyMdxSubstitutionMDX As String, ByVal MyMdxSubstitutionConnectString As String, _
        ByVal MyMdxSubstitutionServerName As String, ByVal MyMdxSubstitutionDatabaseName As String, _
        ByVal MyMdxSubstitutionCubeName As String, ByVal MyMdxSubstitutionRule As QueryParameterMdxSubstitutionItem)
        mvarMdxSubstitutionMDX = MyMdxSubstitutionMDX
        mvarMdxSubstitutionConnectString = MyMdxSubstitutionConnectString
        mvarMdxSubstitutionServerName = MyMdxSubstitutionServerName
        mvarMdxSubstitutionDatabaseName = MyMdxSubstitutionDatabaseName
        mvarMdxSubstitutionCubeName = MyMdxSubstitutionCubeName
        ' The rule object passed in is stored as is, not copied, so later changes to it made by
        ' the caller show through this instance.
        mvarMdxSubstitutionRule = MyMdxSubstitutionRule
    End Sub
    Public Property MdxSubstitutionMDX() As String
        Get
            Return mvarMdxSubstitutionMDX
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionMDX = Value
        End Set
    End Property
    Public Property MdxSubstitutionConnectString() As String
        Get
            Return mvarMdxSubstitutionConnectString
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionConnectString = Value
        End Set
    End Property
    Public Property MdxSubstitutionServerName() As String
        Get
            Return mvarMdxSubstitutionServerName
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionServerName = Value
        End Set
    End Property
    Public Property MdxSubstitutionDatabaseName() As String
        Get
            Return mvarMdxSubstitutionDatabaseName
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionDatabaseName = Value
        End Set
    End Property
    Public Property MdxSubstitutionCubeName() As String
        Get
            Return mvarMdxSubstitutionCubeName
        End Get
        Set(ByVal Value As String)
            mvarMdxSubstitutionCubeName = Value
        End Set
    End Property
    Public Property MdxSubstitutionRule() As QueryParameterMdxSubstitutionItem
        Get
            Return mvarMdxSubstitutionRule
        End Get
        Set(ByVal Value As QueryParameterMdxSubstitutionItem)
            mvarMdxSubstitutionRule = Value
        End Set
    End Property
    ''' <summary>
    ''' Strings are copied by assignment, which is enough because .NET strings cannot be changed in
    ''' place.
    ''' </summary>
    Public Function Clone() As QueryParameterSubstitutionMDX
        Dim MyMdxSubstitutionMDX As New QueryParameterSubstitutionMDX
        MyMdxSubstitutionMDX.MdxSubstitutionMDX = Me.MdxSubstitutionMDX
        MyMdxSubstitutionMDX.MdxSubstitutionConnectString = Me.MdxSubstitutionConnectString
        MyMdxSubstitutionMDX.MdxSubstitutionServerName = Me.MdxSubstitutionServerName
        MyMdxSubstitutionMDX.MdxSubstitutionDatabaseName = Me.MdxSubstitutionDatabaseName
        MyMdxSubstitutionMDX.MdxSubstitutionCubeName = Me.MdxSubstitutionCubeName
        ' The rule is cloned rather than shared, so the copy's rule can be edited independently.
        ' This call needs MdxSubstitutionRule to be set.
        MyMdxSubstitutionMDX.MdxSubstitutionRule = Me.MdxSubstitutionRule.Clone()
        Return MyMdxSubstitutionMDX
    End Function
End Class
#End Region
