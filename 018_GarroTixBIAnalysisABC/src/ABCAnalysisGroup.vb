' Wraps an ABCGroup XML element of the client's document as a group object, and keeps a name-keyed
' collection of such groups. The constructor calls InitialiseDocument. It locates the DisplayName,
' ABCGroups and ABCParameters children, creates and saves any missing container, and sets
' IsValidDocument only when every step succeeds. The ABCAnalysisGroups and ABCAnalysisParameters
' properties build their collections from those container elements on first use and then return
' the cached collection.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient

Imports System.Xml
Imports System.Xml.Serialization

Partial Public Class ABCAnalysisGroup
    Inherits ABCAnalysisBaseObject

#Region " Local Members"

    ''' <summary>
    ''' This client's ABCDocument creates any missing container elements, and its SaveDocument
    ''' persists them.
    ''' </summary>
    Private mvarABCAnalysisClient As ABCAnalysisClient
    Private mvarABCAnalysisGroup As ABCAnalysisGroup
    Private mvarABCAnalysisParameters As ABCAnalysisParameters
    Private mvarABCAnalysisGroups As ABCAnalysisGroups

    Private mvarItemRoot As System.Xml.XmlElement
    Private mvarItemGroups As System.Xml.XmlElement
    Private mvarItemParameters As System.Xml.XmlElement
    Private mvarItemName As XmlCDataSection

    ''' <summary>
    ''' This flag is set to False at the start of InitialiseDocument and to True only after every
    ''' check passes. The collection loaders below skip any object where it stays False.
    ''' </summary>
    Private mvarIsValidDocument As Boolean

#End Region

    Public Sub New(ByRef MyClient As ABCAnalysisClient, ByVal MyItemRoot As System.Xml.XmlElement)
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.ABCAnalysis_Group
        mvarABCAnalysisClient = MyClient
        mvarABCAnalysisGroup = Nothing
        mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
        mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
        mvarItemRoot = MyItemRoot

        InitialiseDocument()
    End Sub

    ''' <summary>
    ''' The empty Catch swallows any exception and leaves the group marked invalid, because the flag
    ''' is only set to True as the last step.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            Dim oChildElement As XmlElement
            Dim sName As String

            mvarIsValidDocument = False

            If mvarItemRoot Is Nothing Then Exit Sub

            If Not mvarItemRoot.Name = "ABCGroup" Then Exit Sub

            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub

            ' Recognised children are matched by exact element name and all others are ignored; if
            ' a name repeats, the last occurrence wins.
            For Each oChildElement In mvarItemRoot.ChildNodes
                sName = oChildElement.Name
                If sName = "DisplayName" Then
                    ' A DisplayName with no child nodes ends the load as invalid. Otherwise its
                    ' first child is taken as the CDATA section that holds the name.
                    If oChildElement.ChildNodes Is Nothing Then Exit Sub
                    If oChildElement.ChildNodes.Count <= 0 Then Exit Sub
                    mvarItemName = oChildElement.ChildNodes(0)
                ElseIf sName = "ABCGroups" Then
                    mvarItemGroups = oChildElement
                ElseIf sName = "ABCParameters" Then
                    mvarItemParameters = oChildElement
                End If
            Next

            ' The name checks run before any container is created, so a group without a usable
            ' name leaves the document unchanged.
            If mvarItemName Is Nothing Then Exit Sub

            mvarName = mvarItemName.Value

            If mvarName.Equals(String.Empty) Then Exit Sub

            ' A missing container is appended to the root, and the client saves the document right
            ' away, once for each missing element.
            If mvarItemGroups Is Nothing Then
                mvarItemGroups = Me.ABCAnalysisClient.ABCDocument.CreateElement("ABCGroups")
                mvarItemRoot.AppendChild(mvarItemGroups)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            If mvarItemParameters Is Nothing Then
                mvarItemParameters = Me.ABCAnalysisClient.ABCDocument.CreateElement("ABCParameters")
                mvarItemRoot.AppendChild(mvarItemParameters)
                Me.ABCAnalysisClient.SaveDocument()
            End If

            mvarIsValidDocument = True

        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property IsValidDocument() As Boolean
        Get
            Return mvarIsValidDocument
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached collection once it holds any group. While it is empty, each access parses
    ''' the ABCGroup children of the ABCGroups element again, so a container with no valid groups is
    ''' rescanned on every call.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisGroups() As ABCAnalysisGroups
        Get
            Dim oABCAnalysisGroup As ABCAnalysisGroup
            Dim oChildElement As XmlElement

            If mvarABCAnalysisGroups Is Nothing Then mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
            If mvarABCAnalysisGroups.Count > 0 Then
                ABCAnalysisGroups = mvarABCAnalysisGroups
                Exit Property
            ElseIf mvarItemGroups Is Nothing Then
                ABCAnalysisGroups = Me.mvarABCAnalysisGroups
                Exit Property
            ElseIf mvarItemGroups.ChildNodes Is Nothing Then
                ABCAnalysisGroups = Me.mvarABCAnalysisGroups
                Exit Property
            ElseIf mvarItemGroups.ChildNodes.Count <= 0 Then
                ABCAnalysisGroups = Me.mvarABCAnalysisGroups
                Exit Property
            End If

            For Each oChildElement In mvarItemGroups.ChildNodes
                If oChildElement.Name.Equals("ABCGroup") Then
                    oABCAnalysisGroup = New ABCAnalysisGroup(Me, oChildElement)
                    ' Only children that pass their own InitialiseDocument checks are added, and
                    ' Add also drops any group whose name matches an existing one, ignoring case.
                    If oABCAnalysisGroup.IsValidDocument Then
                        Me.mvarABCAnalysisGroups.Add(oABCAnalysisGroup)
                    End If
                End If
            Next

            ABCAnalysisGroups = Me.mvarABCAnalysisGroups

        End Get
    End Property

    ''' <summary>
    ''' Uses the same lazy pattern as ABCAnalysisGroups. It reads the ABCParameter children of the
    ''' ABCParameters element and keeps only those that report IsValidDocument.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisParameters() As ABCAnalysisParameters
        Get
            Dim oABCAnalysisParameter As ABCAnalysisParameter
            Dim oChildElement As XmlElement

            If mvarABCAnalysisParameters Is Nothing Then mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
            If mvarABCAnalysisParameters.Count > 0 Then
                ABCAnalysisParameters = mvarABCAnalysisParameters
                Exit Property
            ElseIf mvarItemParameters Is Nothing Then
                ABCAnalysisParameters = Me.mvarABCAnalysisParameters
                Exit Property
            ElseIf mvarItemParameters.ChildNodes Is Nothing Then
                ABCAnalysisParameters = Me.mvarABCAnalysisParameters
                Exit Property
            ElseIf mvarItemParameters.ChildNodes.Count <= 0 Then
                ABCAnalysisParameters = Me.mvarABCAnalysisParameters
                Exit Property
            End If

            For Each oChildElement In mvarItemParameters.ChildNodes
                If oChildElement.Name.Equals("ABCParameter") Then
                    oABCAnalysisParameter = New ABCAnalysisParameter(Me, oChildElement)
                    If oABCAnalysisParameter.IsValidDocument Then
                        Me.mvarABCAnalysisParameters.Add(oABCAnalysisParameter)
                    End If
                End If
            Next

            ABCAnalysisParameters = Me.mvarABCAnalysisParameters

        End Get
    End Property


    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisClient
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisGroup
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ModuleName = Me.GetType.FullName
        End Get
    End Property

    Friend ReadOnly Property ItemRoot() As System.Xml.XmlElement
        Get
            ItemRoot = Me.mvarItemRoot
        End Get
    End Property

    Friend ReadOnly Property ItemGroups() As System.Xml.XmlElement
        Get
            ItemGroups = Me.mvarItemGroups
        End Get
    End Property

    Friend ReadOnly Property ItemParameters() As System.Xml.XmlElement
        Get
            ItemParameters = Me.mvarItemParameters
        End Get
    End Property

    Friend ReadOnly Property ItemName() As System.Xml.XmlCDataSection
        Get
            ItemName = Me.mvarItemName
        End Get
    End Property
End Class

Partial Public Class ABCAnalysisGroups
    Inherits ABCAnalysisBaseCollectionObject

#Region " Local Members"

    Private mvarABCAnalysisClient As ABCAnalysisClient
    Private mvarABCAnalysisGroup As ABCAnalysisGroup

#End Region

    Public Sub New(ByRef MyABCAnalysisClient As ABCAnalysisClient)
        MyBase.New()
        mvarABCAnalysisClient = MyABCAnalysisClient
        mvarObjectType = ObjectTypeEnum.ABCAnalysis_Groups
        mvarABCAnalysisGroup = Nothing
    End Sub

    ''' <summary>
    ''' Appends only when no member already has the same name, ignoring case. For a duplicate name
    ''' it returns IndexOf of the passed object, which is -1 when a different object holds that
    ''' name.
    ''' </summary>
    Public Function Add(ByVal MyCategory As ABCAnalysisGroup) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Me.Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            Add = Me.IndexOf(MyCategory)
        End If
    End Function

    Public Shadows Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Default Overloads ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisGroup
        Get
            Item = List.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' A linear search compares upper-cased names, so "abc" finds "ABC"; it returns Nothing when no
    ''' member matches.
    ''' </summary>
    Public Default Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As ABCAnalysisGroup
        Get
            Dim oABCAnalysisGroup As ABCAnalysisGroup

            For Each oABCAnalysisGroup In List
                If oABCAnalysisGroup.Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Item = oABCAnalysisGroup
                    Exit Property
                End If
            Next

            Item = Nothing

        End Get
    End Property

    Public Shadows Sub Remove(ByVal Category As ABCAnalysisGroup)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ABCAnalysisGroup) As Boolean
        Contains = List.Contains(Category)
    End Function

    ''' <summary>
    ''' Returns the Function's default of False when the collection is empty or when no upper-cased
    ''' name matches Key.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean

        Dim intCounter As Integer
        Dim oABCAnalysisGroup As ABCAnalysisGroup

        If Me.Count <= 0 Then Exit Function

        For intCounter = 0 To Me.Count - 1
            oABCAnalysisGroup = Me.Item(intCounter)
            If oABCAnalysisGroup.Name.ToUpper.Equals(Key.ToUpper) Then
                CheckingExistingItem = True
                Exit Function
            End If
        Next

    End Function

    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            ABCAnalysisClient = mvarABCAnalysisClient
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            ABCAnalysisGroup = mvarABCAnalysisGroup
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

End Class
