' Keeps a registry of ABC analysis groups and parameters in an XML configuration file, held in
' memory as one document whose Root element has an ABCGroups section and an ABCParameters section.
' A constructor picks the file (a default per-user path, or a path from the caller), reads it or
' writes a default skeleton, and caches the two section nodes. The register properties append new
' elements under a section node or under a parent group's nodes, save the whole document, and add
' wrapper objects to in-memory collections; rename and unregister change both the XML and those
' collections and then save. The collections are filled from the XML the first time they are read
' while empty. Most members swallow exceptions and report failure by returning Nothing or False.
Imports GarroTix.Orion.Core
Imports System.Xml

Public Class ABCAnalysisClient

    ''' <summary>
    ''' Full path of the configuration file. ReadABCAnalysisConfiguration sets it to the default
    ''' location, or the second constructor sets it to the caller's path; every save writes here.
    ''' </summary>
    Private mvarABCConfigurationFile As String
    ''' <summary>
    ''' The live configuration document. It stays Nothing if reading or parsing fails, and the
    ''' register, rename and unregister members then return Nothing or False.
    ''' </summary>
    Private mvarABCDocument As CubePlayerXmlDocument
    ''' <summary>
    ''' The ABCGroups element under Root, cached by the parse methods. Top-level groups are appended
    ''' to it and removed from it.
    ''' </summary>
    Private mvarABCGroupsNode As XmlNode
    ''' <summary>
    ''' The ABCParameters element under Root, cached by the parse methods. Top-level parameters are
    ''' appended to it and removed from it.
    ''' </summary>
    Private mvarABCParametersNode As XmlNode

    ''' <summary>
    ''' Uses the default per-user configuration file. The collections start empty, and the read only
    ''' loads the document and section nodes; the collections fill later, on first access, from
    ''' those nodes.
    ''' </summary>
    Public Sub New(ByRef MyAdomdClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client)
        MyBase.New()
        mvarAdomdClient = MyAdomdClient
        mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
        mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
        ReadABCAnalysisConfiguration()
    End Sub

    ''' <summary>
    ''' Uses the file named by the caller instead of the default. No folder is created for it, and a
    ''' missing file gets the default skeleton written to that path.
    ''' </summary>
    Public Sub New(ByRef MyAdomdClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client, ByVal MyFileName As String)
        MyBase.New()
        mvarAdomdClient = MyAdomdClient
        mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
        mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
        mvarABCConfigurationFile = MyFileName
        ReadABCAnalysisConfigurationExternal()
    End Sub

    ''' <summary>
    ''' Writes an empty skeleton (declaration, Root, empty ABCGroups and ABCParameters) to the
    ''' configured path. It then reads the file back through the normal parse, so the section fields
    ''' are cached the same way as for an existing file.
    ''' </summary>
    Private Sub CreateABCAnalysisConfigurationExternal()
        Try
            'Create default document
            Dim ctlXML As New CubePlayerXmlDocument
            ' An empty standalone argument leaves the standalone attribute out of the declaration.
            Dim ctlDeclaration As XmlDeclaration = ctlXML.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim elmRoot As XmlElement = ctlXML.CreateElement("Root")
            ctlXML.AppendChild(elmRoot)
            ' The root is appended first and the declaration is inserted before it, so the
            ' declaration ends up as the document's first node.
            ctlXML.InsertBefore(ctlDeclaration, elmRoot)
            Dim elmABCGroups As XmlElement = ctlXML.CreateElement("ABCGroups")
            elmRoot.AppendChild(elmABCGroups)
            Dim elmABCParameters As XmlElement = ctlXML.CreateElement("ABCParameters")
            elmRoot.AppendChild(elmABCParameters)

            ' False means overwrite, not append, so any existing content at the path is replaced.
            Dim MyWriter As New IO.StreamWriter(mvarABCConfigurationFile, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            ctlXML.Save(MyWriter)
            If Not MyWriter Is Nothing Then MyWriter.Close()

            Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            ' ErrorInfo is not checked here. If the read failed, the parse receives Nothing,
            ' LoadXml throws inside its own Try, and the document is left empty of content.
            Dim Xml As String = ReadFile(mvarABCConfigurationFile, ErrorInfo)
            ReadABCAnalysisXMLExternal(Xml)

        Catch ex As Exception
        End Try
    End Sub 'CreateABCAnalysisConfigurationExternal

    ''' <summary>
    ''' An existing file is parsed only when ReadFile reports no error and returns non-empty text.
    ''' Otherwise mvarABCDocument stays Nothing, and later edits return Nothing or False. A missing
    ''' file is replaced by a fresh skeleton.
    ''' </summary>
    Private Sub ReadABCAnalysisConfigurationExternal()
        Try
            If IO.File.Exists(mvarABCConfigurationFile) Then
                Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                Dim Xml As String = ReadFile(mvarABCConfigurationFile, ErrorInfo)
                If ErrorInfo Is Nothing AndAlso Xml <> "" Then
                    ReadABCAnalysisXMLExternal(Xml)
                End If
            Else
                ' create default file
                CreateABCAnalysisConfigurationExternal()

            End If
        Catch ex As Exception
        End Try
    End Sub 'ReadABCAnalysisConfigurationExternal

    ''' <summary>
    ''' Replaces the current document with the parsed text, locates Root, caches its ABCGroups and
    ''' ABCParameters children, adds any missing section, and saves the result back with the default
    ''' CubePlayer encoding.
    ''' </summary>
    Private Sub ReadABCAnalysisXMLExternal(ByVal XMLData As String)
        Try
            mvarABCDocument = New CubePlayerXmlDocument()
            ' With no resolver, external DTDs and entities referenced by the file are not fetched
            ' during LoadXml.
            mvarABCDocument.XmlResolver = Nothing
            mvarABCDocument.LoadXml(XMLData)
            ' GetElementsByTagName searches the whole tree in document order, so the first element
            ' named Root is used even if it is not the document element.
            Dim xmlListNode As XmlNodeList = mvarABCDocument.GetElementsByTagName("Root")

            If xmlListNode.Count <= 0 Then
                Exit Try
            End If

            Dim rootElement As XmlNode = xmlListNode.Item(0)
            If rootElement.Name <> "Root" Then
                Exit Try
            End If

            ' A Root with no children ends the parse here, before the missing sections are added
            ' and before the save. Both section fields stay Nothing, so top-level registration
            ' returns Nothing.
            If rootElement.ChildNodes Is Nothing Then
                Exit Try
            End If
            If rootElement.ChildNodes.Count <= 0 Then
                Exit Try
            End If

            Dim xmlChildElement As XmlElement

            ' If a section appears more than once, each later match overwrites the field, so the
            ' last ABCGroups or ABCParameters child is the one used.
            For Each xmlChildElement In rootElement.ChildNodes
                Select Case xmlChildElement.Name
                    Case "ABCGroups"
                        mvarABCGroupsNode = xmlChildElement
                    Case "ABCParameters"
                        mvarABCParametersNode = xmlChildElement
                End Select 'Select Case xmlChildElement.Name
            Next

            ' Missing sections are created so the register methods always have a parent node once
            ' a non-empty Root was found.
            If mvarABCGroupsNode Is Nothing Then
                mvarABCGroupsNode = mvarABCDocument.CreateElement("ABCGroups")
                rootElement.AppendChild(mvarABCGroupsNode)
            End If
            If mvarABCParametersNode Is Nothing Then
                mvarABCParametersNode = mvarABCDocument.CreateElement("ABCParameters")
                rootElement.AppendChild(mvarABCParametersNode)
            End If

            ' Saving here writes the normalised document, including any sections just added, back
            ' over the configuration file.
            Dim Writer As New IO.StreamWriter(mvarABCConfigurationFile, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            mvarABCDocument.Save(Writer)
            If Not Writer Is Nothing Then Writer.Close()

        Catch ex As Exception
        End Try
    End Sub 'ReadABCAnalysisXMLExternal


    ''' <summary>
    ''' Getter with side effects. It adds a parameter to MyGroup using caller-supplied inner XML,
    ''' saves the file, and returns the new wrapper, or Nothing on any failure. The generated name
    ''' is used only for the existence lookup; the new element's content comes entirely from
    ''' MyInnerXML. A Nothing group throws at the first member access, and the property returns
    ''' Nothing through the catch.
    ''' </summary>
    Default Public ReadOnly Property RegisterABCAnalysisParameter(ByVal MyGroup As ABCAnalysisGroup, ByVal MyInnerXML As String) As ABCAnalysisParameter
        
        Get
            Dim MyItemName As String = String.Empty
            
            Try
                Dim MyParameter As ABCAnalysisParameter = Nothing

                If mvarABCAnalysisParameters Is Nothing Then
                    mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
                End If

                ' GetParameterName returns a name that no parameter in the group carries, compared
                ' case-insensitively. For example, with "ABCAnalysis" present it returns
                ' "ABCAnalysis 1".
                MyItemName = Me.GetParameterName(MyGroup.ABCAnalysisParameters)
                
                If MyGroup.ABCAnalysisParameters.Count > 0 Then
                    MyParameter = MyGroup.ABCAnalysisParameters.Item(MyItemName)
                End If
                If MyParameter Is Nothing Then
                    If mvarABCDocument Is Nothing Then
                        Return Nothing
                    End If
                    If MyGroup.ItemParameters Is Nothing Then
                        Return Nothing
                    End If
                    Dim MyABCParameters As ABCAnalysisParameters = MyGroup.ABCAnalysisParameters
                    Dim MyXmlParameters As XmlElement = mvarABCDocument.CreateElement("ABCParameter")
                    ' The element is attached before its content is set. If InnerXml throws on
                    ' malformed text, an empty ABCParameter stays in the in-memory document and is
                    ' written by the next save of any operation.
                    MyGroup.ItemParameters.AppendChild(MyXmlParameters)
                    MyXmlParameters.InnerXml = MyInnerXML
                    ' The file is saved before the wrapper is validated. An element whose wrapper
                    ' reports IsValidDocument False therefore stays in the document and the file,
                    ' while this property returns Nothing.
                    SaveDocument()
                    MyParameter = New ABCAnalysisParameter(MyGroup, MyXmlParameters)
                    If MyParameter.IsValidDocument = True Then
                        MyABCParameters.Add(MyParameter)
                        Return MyParameter
                    End If

                Else
                    Return MyParameter
                End If
            Catch ex As Exception
            End Try
            Return Nothing
        End Get    
    End Property

    ''' <summary>
    ''' Same skeleton as CreateABCAnalysisConfigurationExternal, but the read-back goes through
    ''' ReadABCAnalysisXML, which saves using the file-name overload of Save.
    ''' </summary>
    Private Sub CreateABCAnalysisConfiguration()
        Try
            'Create default document
            Dim ctlXML As New CubePlayerXmlDocument
            Dim ctlDeclaration As XmlDeclaration = ctlXML.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim elmRoot As XmlElement = ctlXML.CreateElement("Root")
            ctlXML.AppendChild(elmRoot)
            ctlXML.InsertBefore(ctlDeclaration, elmRoot)
            Dim elmABCGroups As XmlElement = ctlXML.CreateElement("ABCGroups")
            elmRoot.AppendChild(elmABCGroups)
            Dim elmABCParameters As XmlElement = ctlXML.CreateElement("ABCParameters")
            elmRoot.AppendChild(elmABCParameters)

            Dim MyWriter As New IO.StreamWriter(mvarABCConfigurationFile, False, EncodingUtility.GetDefaultCubePlayerEncoding())
            ctlXML.Save(MyWriter)
            If Not MyWriter Is Nothing Then MyWriter.Close()

            Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim Xml As String = ReadFile(mvarABCConfigurationFile, ErrorInfo)
            ReadABCAnalysisXML(Xml)

        Catch ex As Exception
        End Try
    End Sub 'CreateABCAnalysisConfiguration

    ''' <summary>
    ''' The default file is RegisteredABCAnalysis.spm-cfg in the GarroTix.CubePlayer.Client folder
    ''' under My Documents, and the folder is created if missing. A file that exists but reads as
    ''' empty or fails to read leaves the document Nothing.
    ''' </summary>
    Private Sub ReadABCAnalysisConfiguration()
        Try
            'define file name to use
            Dim strFile As String
            strFile = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
            strFile = strFile & "\GarroTix.CubePlayer.Client"
            Dim dirInfoDefault As New System.IO.DirectoryInfo(strFile)
            If Not dirInfoDefault.Exists Then
                dirInfoDefault.Create()
            End If
            strFile = strFile & "\"
            strFile = strFile & "RegisteredABCAnalysis.spm-cfg"
            mvarABCConfigurationFile = strFile
            If IO.File.Exists(mvarABCConfigurationFile) Then
                Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                Dim Xml As String = ReadFile(mvarABCConfigurationFile, ErrorInfo)
                If ErrorInfo Is Nothing AndAlso Xml <> "" Then
                    ReadABCAnalysisXML(Xml)
                End If
            Else
                Dim s As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
                Dim i As Integer = s.LastIndexOf("///")
                If i > 0 Then
                    s = s.Substring(i + 3)
                Else
                    i = s.LastIndexOf("//")
                    If i > 0 Then
                        s = s.Substring(i + 2)
                    End If
                End If
                s = GarroTix.Common.Files.Filenames.FolderName(s) + "\RegisteredABCAnalysis.spm-cfg"

                ' The copy made here becomes the per-user file, so later runs take the first
                ' branch and never read the copy beside the assembly again. The destination is
                ' known not to exist in this branch, so Copy without overwrite does not collide.
                If IO.File.Exists(s) Then
                    'copy file to default location
                    IO.File.Copy(s, mvarABCConfigurationFile)
                    Dim ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                    Dim Xml As String = ReadFile(mvarABCConfigurationFile, ErrorInfo)
                    If ErrorInfo Is Nothing AndAlso Xml <> "" Then
                        ReadABCAnalysisXML(Xml)
                    End If
                Else
                    ' create default file
                    CreateABCAnalysisConfiguration()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub 'ReadABCAnalysisConfiguration


    ''' <summary>
    ''' Same parse and normalisation as ReadABCAnalysisXMLExternal. The only difference is the final
    ''' save, which uses the file-name overload of Save, as SaveDocument does, rather than a
    ''' StreamWriter with the default CubePlayer encoding.
    ''' </summary>
    Private Sub ReadABCAnalysisXML(ByVal XMLData As String)
        Try
            mvarABCDocument = New CubePlayerXmlDocument()
            mvarABCDocument.XmlResolver = Nothing
            mvarABCDocument.LoadXml(XMLData)
            Dim xmlListNode As XmlNodeList = mvarABCDocument.GetElementsByTagName("Root")

            If xmlListNode.Count <= 0 Then
                Exit Try
            End If

            Dim rootElement As XmlNode = xmlListNode.Item(0)
            If rootElement.Name <> "Root" Then
                Exit Try
            End If

            If rootElement.ChildNodes Is Nothing Then
                Exit Try
            End If
            If rootElement.ChildNodes.Count <= 0 Then
                Exit Try
            End If

            Dim xmlChildElement As XmlElement

            For Each xmlChildElement In rootElement.ChildNodes
                Select Case xmlChildElement.Name
                    Case "ABCGroups"
                        mvarABCGroupsNode = xmlChildElement
                    Case "ABCParameters"
                        mvarABCParametersNode = xmlChildElement
                End Select 'Select Case xmlChildElement.Name
            Next

            If mvarABCGroupsNode Is Nothing Then
                mvarABCGroupsNode = mvarABCDocument.CreateElement("ABCGroups")
                rootElement.AppendChild(mvarABCGroupsNode)
            End If
            If mvarABCParametersNode Is Nothing Then
                mvarABCParametersNode = mvarABCDocument.CreateElement("ABCParameters")
                rootElement.AppendChild(mvarABCParametersNode)
            End If

            mvarABCDocument.Save(mvarABCConfigurationFile)

        Catch ex As Exception
        End Try
    End Sub 'ReadABCAnalysisXML

    ''' <summary>
    ''' Returns the file text, or Nothing when reading throws. Only the failure path assigns
    ''' ErrorInfo, so callers must pass it in as Nothing and treat any non-Nothing value as an
    ''' error.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As String
        Dim FileContent As String = Nothing
        Try
            FileContent = GarroTix.Orion.Core.EncodingUtility.ReadFile(Filename)
        Catch ex As Exception
            ErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.UnknownError, GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Critical, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")
        End Try
        Return FileContent
    End Function 'ReadFile

    ''' <summary>
    ''' Writes the whole document over the configuration file after every change. Any failure,
    ''' including a Nothing document, is swallowed, so callers cannot tell that the in-memory change
    ''' was not persisted.
    ''' </summary>
    Friend Sub SaveDocument()
        Try
            mvarABCDocument.Save(mvarABCConfigurationFile)
        Catch ex As Exception
        End Try
    End Sub 'SaveDocument

    ''' <summary>
    ''' Resolves the group again by name, in its parent's collection or, without a parent, in the
    ''' top-level collection, so the instance held in the collection is the one changed. Returns
    ''' True without saving when the new name equals the old one ignoring case. For example,
    ''' renaming "Sales" to "SALES" keeps "Sales". An exception falls through the catch, and the
    ''' function returns the Boolean default, False.
    ''' </summary>
    Public Function RenameABCAnalysisGroup(ByRef MyABCAnalysisGroup As ABCAnalysisGroup, ByVal MyNewName As String) As Boolean
        Try
            If mvarABCDocument Is Nothing Then Return False

            Dim ctlParentABCAnalysisGroup As ABCAnalysisGroup = Nothing
            Dim ctlABCAnalysisGroup As ABCAnalysisGroup = Nothing

            If MyABCAnalysisGroup.ABCAnalysisGroup Is Nothing Then
                ctlABCAnalysisGroup = Me.ABCAnalysisGroups.Item(MyABCAnalysisGroup.Name)
            Else
                ctlParentABCAnalysisGroup = MyABCAnalysisGroup.ABCAnalysisGroup
                ctlABCAnalysisGroup = ctlParentABCAnalysisGroup.ABCAnalysisGroups.Item(MyABCAnalysisGroup.Name)
            End If
            If ctlABCAnalysisGroup Is Nothing Then Return False
            If ctlABCAnalysisGroup.ItemName.Value.ToUpper.Equals(MyNewName.ToUpper) = False Then
                ' ItemName.Value is set before Name. If this assignment throws, Name stays
                ' unchanged and nothing is saved.
                ctlABCAnalysisGroup.ItemName.Value = MyNewName
            Else
                Return True
            End If
            ctlABCAnalysisGroup.Name = MyNewName
            Me.SaveDocument()
            Return True
        Catch ex As Exception
        End Try
    End Function 'RenameABCAnalysisGroup

    ''' <summary>
    ''' Same resolve, compare and save sequence as RenameABCAnalysisGroup, applied to a parameter. A
    ''' parameter without an ItemName returns False. A case-only change returns True with no edit.
    ''' </summary>
    Public Function RenameABCAnalysisParameter(ByRef MyABCAnalysisParameter As ABCAnalysisParameter, ByVal MyNewName As String) As Boolean
        Try
            If mvarABCDocument Is Nothing Then Return False

            Dim ctlParentABCAnalysisGroup As ABCAnalysisGroup = Nothing
            Dim ctlABCAnalysisParameter As ABCAnalysisParameter = Nothing

            If MyABCAnalysisParameter.ABCAnalysisGroup Is Nothing Then
                ctlABCAnalysisParameter = Me.ABCAnalysisParameters.Item(MyABCAnalysisParameter.Name)
            Else
                ctlParentABCAnalysisGroup = MyABCAnalysisParameter.ABCAnalysisGroup
                ctlABCAnalysisParameter = ctlParentABCAnalysisGroup.ABCAnalysisParameters.Item(MyABCAnalysisParameter.Name)
            End If
            If ctlABCAnalysisParameter Is Nothing Then Return False
            If ctlABCAnalysisParameter.ItemName Is Nothing Then Return False
            If ctlABCAnalysisParameter.ItemName.Value.ToUpper.Equals(MyNewName.ToUpper) = False Then
                ctlABCAnalysisParameter.ItemName.Value = MyNewName
            Else
                Return True
            End If
            ctlABCAnalysisParameter.Name = MyNewName
            Me.SaveDocument()
            Return True
        Catch ex As Exception
        End Try
    End Function 'RenameABCAnalysisParameter

    ''' <summary>
    ''' Removes the group's element from its XML parent (the top-level ABCGroups node or the parent
    ''' group's ItemGroups), then from the matching collection, then saves. If RemoveChild throws
    ''' because ItemRoot is not a child of that node, the catch returns False and the collection is
    ''' left unchanged.
    ''' </summary>
    Public Function UnRegisterABCAnalysisGroup(ByRef MyABCAnalysisGroup As ABCAnalysisGroup) As Boolean
        Try
            If mvarABCDocument Is Nothing Then Return False

            Dim ctlParentABCAnalysisGroup As ABCAnalysisGroup = Nothing
            Dim ctlABCAnalysisGroup As ABCAnalysisGroup = Nothing

            If MyABCAnalysisGroup.ABCAnalysisGroup Is Nothing Then
                ctlABCAnalysisGroup = Me.ABCAnalysisGroups.Item(MyABCAnalysisGroup.Name)
            Else
                ctlParentABCAnalysisGroup = MyABCAnalysisGroup.ABCAnalysisGroup
                ctlABCAnalysisGroup = ctlParentABCAnalysisGroup.ABCAnalysisGroups.Item(MyABCAnalysisGroup.Name)
            End If
            If ctlABCAnalysisGroup Is Nothing Then Return False
            If ctlParentABCAnalysisGroup Is Nothing Then
                If mvarABCGroupsNode Is Nothing Then
                    Return False
                End If
                If ctlABCAnalysisGroup.ItemRoot Is Nothing Then
                    Return False
                End If
                mvarABCGroupsNode.RemoveChild(ctlABCAnalysisGroup.ItemRoot)
                Me.ABCAnalysisGroups.Remove(ctlABCAnalysisGroup)
            Else
                If ctlParentABCAnalysisGroup.ItemGroups Is Nothing Then
                    Return False
                End If
                If ctlABCAnalysisGroup.ItemRoot Is Nothing Then
                    Return False
                End If
                ctlParentABCAnalysisGroup.ItemGroups.RemoveChild(ctlABCAnalysisGroup.ItemRoot)
                ctlParentABCAnalysisGroup.ABCAnalysisGroups.Remove(ctlABCAnalysisGroup)
            End If
            Me.SaveDocument()
            Return True
        Catch ex As Exception
        End Try
    End Function 'UnRegisterABCAnalysisGroup

    ''' <summary>
    ''' Mirrors UnRegisterABCAnalysisGroup for parameters, using the top-level ABCParameters node or
    ''' the parent group's ItemParameters as the XML parent. XML removal happens before collection
    ''' removal, so a failed RemoveChild leaves both sides unchanged.
    ''' </summary>
    Public Function UnRegisterABCAnalysisParameter(ByRef MyABCAnalysisParameter As ABCAnalysisParameter) As Boolean
        Try
            If mvarABCDocument Is Nothing Then Return False

            Dim ctlParentABCAnalysisGroup As ABCAnalysisGroup = Nothing
            Dim ctlABCAnalysisParameter As ABCAnalysisParameter = Nothing

            If MyABCAnalysisParameter.ABCAnalysisGroup Is Nothing Then
                ctlABCAnalysisParameter = Me.ABCAnalysisParameters.Item(MyABCAnalysisParameter.Name)
            Else
                ctlParentABCAnalysisGroup = MyABCAnalysisParameter.ABCAnalysisGroup
                ctlABCAnalysisParameter = ctlParentABCAnalysisGroup.ABCAnalysisParameters.Item(MyABCAnalysisParameter.Name)
            End If
            If ctlABCAnalysisParameter Is Nothing Then Return False
            If ctlParentABCAnalysisGroup Is Nothing Then
                If mvarABCParametersNode Is Nothing Then
                    Return False
                End If
                If ctlABCAnalysisParameter.ItemRoot Is Nothing Then
                    Return False
                End If
                mvarABCParametersNode.RemoveChild(ctlABCAnalysisParameter.ItemRoot)
                Me.ABCAnalysisParameters.Remove(ctlABCAnalysisParameter)
            Else
                If ctlParentABCAnalysisGroup.ItemParameters Is Nothing Then
                    Return False
                End If
                If ctlABCAnalysisParameter.ItemRoot Is Nothing Then
                    Return False
                End If
                ctlParentABCAnalysisGroup.ItemParameters.RemoveChild(ctlABCAnalysisParameter.ItemRoot)
                ctlParentABCAnalysisGroup.ABCAnalysisParameters.Remove(ctlABCAnalysisParameter)
            End If
            Me.SaveDocument()
            Return True
        Catch ex As Exception
        End Try
    End Function 'UnRegisterABCAnalysisParameter


    ''' <summary>
    ''' Getter with side effects. It creates a parameter for the given connection, at top level when
    ''' MyGroup is Nothing or inside MyGroup otherwise, saves the file, and returns the wrapper, or
    ''' Nothing on failure. The element holds DisplayName (the generated name), Server, Database and
    ''' Cube as CDATA taken from the connection, plus empty ABCMembers, ABCMeasures and
    ''' ABCFilterMembers.
    ''' </summary>
    Default Public ReadOnly Property RegisterABCAnalysisParameter(ByVal MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection, ByVal MyGroup As ABCAnalysisGroup) As ABCAnalysisParameter
        Get
            Dim MyItemName As String = String.Empty

            Try
                Dim MyParameter As ABCAnalysisParameter = Nothing

                If MyConnection Is Nothing Then Return MyParameter

                If mvarABCAnalysisParameters Is Nothing Then
                    mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
                End If

                If MyGroup Is Nothing Then
                    ' Reading Me.ABCAnalysisParameters here loads the existing top-level
                    ' parameters from the XML before the name is chosen. Without that, an empty
                    ' collection would let a new name clash with a stored one. For example, with
                    ' "ABCAnalysis" and "ABCAnalysis 1" stored, the result is "ABCAnalysis 2".
                    MyItemName = Me.GetParameterName(Me.ABCAnalysisParameters)

                    If mvarABCAnalysisParameters.Count > 0 Then
                        MyParameter = mvarABCAnalysisParameters.Item(MyItemName)
                    End If
                    If MyParameter Is Nothing Then
                        If mvarABCDocument Is Nothing Then
                            Return Nothing
                        End If
                        If mvarABCParametersNode Is Nothing Then
                            Return Nothing
                        End If
                        Dim MyXmlParameters As XmlElement = mvarABCDocument.CreateElement("ABCParameter")
                        mvarABCParametersNode.AppendChild(MyXmlParameters)

                        Dim DisplayName As XmlElement = mvarABCDocument.CreateElement("DisplayName")
                        MyXmlParameters.AppendChild(DisplayName)
                        Dim DisplayCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyItemName)
                        DisplayName.AppendChild(DisplayCDATA)

                        Dim DSN As XmlElement = mvarABCDocument.CreateElement("Server")
                        MyXmlParameters.AppendChild(DSN)
                        Dim DSNCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.ServerName)
                        DSN.AppendChild(DSNCDATA)

                        Dim DB As XmlElement = mvarABCDocument.CreateElement("Database")
                        MyXmlParameters.AppendChild(DB)
                        Dim DBCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.DatabaseName)
                        DB.AppendChild(DBCDATA)

                        Dim CU As XmlElement = mvarABCDocument.CreateElement("Cube")
                        MyXmlParameters.AppendChild(CU)
                        Dim CUCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.CubeName)
                        CU.AppendChild(CUCDATA)

                        Dim MYXmlABCMembers As XmlElement = mvarABCDocument.CreateElement("ABCMembers")
                        MyXmlParameters.AppendChild(MYXmlABCMembers)

                        Dim MYXmlABCMeasures As XmlElement = mvarABCDocument.CreateElement("ABCMeasures")
                        MyXmlParameters.AppendChild(MYXmlABCMeasures)

                        Dim MYXmlABCFilterMembers As XmlElement = mvarABCDocument.CreateElement("ABCFilterMembers")
                        MyXmlParameters.AppendChild(MYXmlABCFilterMembers)

                        ' The save happens before validation, so a parameter whose wrapper is
                        ' invalid remains in the file but is not added to the collection.
                        Me.SaveDocument()
                        ' A top-level parameter's wrapper is given this client as its owner. The
                        ' group branch below passes the group instead, and the rename and
                        ' unregister methods use that choice to tell top-level items from nested
                        ' ones.
                        MyParameter = New ABCAnalysisParameter(Me, MyXmlParameters)
                        If MyParameter.IsValidDocument = True Then
                            mvarABCAnalysisParameters.Add(MyParameter)
                            Return MyParameter
                        End If

                    Else
                        Return MyParameter
                    End If
                Else
                    ' Only MyGroup's own parameter collection is consulted, so the generated name
                    ' is unique within that group but may repeat a top-level or other group's
                    ' parameter name.
                    MyItemName = Me.GetParameterName(MyGroup.ABCAnalysisParameters)

                    If MyGroup.ABCAnalysisParameters.Count > 0 Then
                        MyParameter = MyGroup.ABCAnalysisParameters.Item(MyItemName)
                    End If
                    If MyParameter Is Nothing Then
                        If mvarABCDocument Is Nothing Then
                            Return Nothing
                        End If
                        If MyGroup.ItemParameters Is Nothing Then
                            Return Nothing
                        End If
                        Dim MyABCParameters As ABCAnalysisParameters = MyGroup.ABCAnalysisParameters
                        Dim MyXmlParameters As XmlElement = mvarABCDocument.CreateElement("ABCParameter")
                        MyGroup.ItemParameters.AppendChild(MyXmlParameters)

                        Dim DisplayName As XmlElement = mvarABCDocument.CreateElement("DisplayName")
                        MyXmlParameters.AppendChild(DisplayName)
                        Dim DisplayCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyItemName)
                        DisplayName.AppendChild(DisplayCDATA)

                        Dim DSN As XmlElement = mvarABCDocument.CreateElement("Server")
                        MyXmlParameters.AppendChild(DSN)
                        Dim DSNCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.ServerName)
                        DSN.AppendChild(DSNCDATA)

                        Dim DB As XmlElement = mvarABCDocument.CreateElement("Database")
                        MyXmlParameters.AppendChild(DB)
                        Dim DBCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.DatabaseName)
                        DB.AppendChild(DBCDATA)

                        Dim CU As XmlElement = mvarABCDocument.CreateElement("Cube")
                        MyXmlParameters.AppendChild(CU)
                        Dim CUCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyConnection.CubeName)
                        CU.AppendChild(CUCDATA)

                        Dim MYXmlABCMembers As XmlElement = mvarABCDocument.CreateElement("ABCMembers")
                        MyXmlParameters.AppendChild(MYXmlABCMembers)

                        Dim MYXmlABCMeasures As XmlElement = mvarABCDocument.CreateElement("ABCMeasures")
                        MyXmlParameters.AppendChild(MYXmlABCMeasures)

                        Dim MYXmlABCFilterMembers As XmlElement = mvarABCDocument.CreateElement("ABCFilterMembers")
                        MyXmlParameters.AppendChild(MYXmlABCFilterMembers)

                        Me.SaveDocument()
                        MyParameter = New ABCAnalysisParameter(MyGroup, MyXmlParameters)
                        If MyParameter.IsValidDocument = True Then
                            MyABCParameters.Add(MyParameter)
                            Return MyParameter
                        End If

                    Else
                        Return MyParameter
                    End If
                End If


            Catch ex As Exception
            End Try
            Return Nothing
        End Get 
    End Property

    ''' <summary>
    ''' Getter with side effects. It creates a group, at top level when MyGroup is Nothing or nested
    ''' in MyGroup otherwise, under the next free generated name. The new ABCGroup element gets a
    ''' DisplayName plus empty ABCGroups and ABCParameters children for later nested items. It saves
    ''' the file and returns the wrapper, or Nothing when the document, the parent node or
    ''' validation is missing.
    ''' </summary>
    Public ReadOnly Property RegisterABCAnalyisisGroup(ByVal MyGroup As ABCAnalysisGroup) As ABCAnalysisGroup
        
        Get
            Dim MyItemName As String = String.Empty

            Try
                Dim MyABCGroup As ABCAnalysisGroup = Nothing

                If mvarABCAnalysisGroups Is Nothing Then
                    mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
                End If

                If MyGroup Is Nothing Then
                    ' As with parameters, reading Me.ABCAnalysisGroups first loads stored
                    ' top-level groups, so GetGroupName sees them before the new group is added.
                    MyItemName = Me.GetGroupName(Me.ABCAnalysisGroups)

                    If mvarABCAnalysisGroups.Count > 0 Then
                        MyABCGroup = mvarABCAnalysisGroups.Item(MyItemName)
                    End If
                    If MyABCGroup Is Nothing Then
                        If mvarABCDocument Is Nothing Then
                            Return Nothing
                        End If
                        If mvarABCGroupsNode Is Nothing Then
                            Return Nothing
                        End If
                        Dim MyXmlGroups As XmlElement = mvarABCDocument.CreateElement("ABCGroup")
                        mvarABCGroupsNode.AppendChild(MyXmlGroups)

                        Dim DisplayName As XmlElement = mvarABCDocument.CreateElement("DisplayName")
                        MyXmlGroups.AppendChild(DisplayName)
                        Dim DisplayCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyItemName)
                        DisplayName.AppendChild(DisplayCDATA)

                        Dim MyXmlABCSubGroups As XmlElement = mvarABCDocument.CreateElement("ABCGroups")
                        MyXmlGroups.AppendChild(MyXmlABCSubGroups)

                        Dim MyXmlABCSubParameters As XmlElement = mvarABCDocument.CreateElement("ABCParameters")
                        MyXmlGroups.AppendChild(MyXmlABCSubParameters)
                        Me.SaveDocument()
                        MyABCGroup = New ABCAnalysisGroup(Me, MyXmlGroups)
                        If MyABCGroup.IsValidDocument = True Then
                            mvarABCAnalysisGroups.Add(MyABCGroup)
                            Return MyABCGroup
                        End If
                    Else
                        Return MyABCGroup
                    End If
                Else
                    MyItemName = Me.GetGroupName(MyGroup.ABCAnalysisGroups)

                    If MyGroup.ABCAnalysisGroups.Count > 0 Then
                        MyABCGroup = MyGroup.ABCAnalysisGroups.Item(MyItemName)
                    End If
                    If MyABCGroup Is Nothing Then
                        If mvarABCDocument Is Nothing Then
                            Return Nothing
                        End If
                        If MyGroup.ItemGroups Is Nothing Then
                            Return Nothing
                        End If
                        Dim MyABCGroups As ABCAnalysisGroups = MyGroup.ABCAnalysisGroups
                        Dim MyXmlGroups As XmlElement = mvarABCDocument.CreateElement("ABCGroup")
                        MyGroup.ItemGroups.AppendChild(MyXmlGroups)

                        Dim DisplayName As XmlElement = mvarABCDocument.CreateElement("DisplayName")
                        MyXmlGroups.AppendChild(DisplayName)
                        Dim DisplayCDATA As XmlCDataSection = mvarABCDocument.CreateCDataSection(MyItemName)
                        DisplayName.AppendChild(DisplayCDATA)

                        Dim MyXmlABCSubGroups As XmlElement = mvarABCDocument.CreateElement("ABCGroups")
                        MyXmlGroups.AppendChild(MyXmlABCSubGroups)

                        Dim MyXmlABCSubParameters As XmlElement = mvarABCDocument.CreateElement("ABCParameters")
                        MyXmlGroups.AppendChild(MyXmlABCSubParameters)
                        Me.SaveDocument()
                        MyABCGroup = New ABCAnalysisGroup(MyGroup, MyXmlGroups)
                        If MyABCGroup.IsValidDocument = True Then
                            MyABCGroups.Add(MyABCGroup)
                            Return MyABCGroup
                        End If
                    Else
                        Return MyABCGroup
                    End If
                End If

                ' Reached only when a newly created group fails validation. Its element has
                ' already been saved into the file.
                MyABCGroup = Nothing
            Catch ex As Exception
            End Try
            Return Nothing
        End Get    

    End Property

    ''' <summary>
    ''' Returns the live document object itself, so changes made through it affect this client's
    ''' state and are written by the next SaveDocument.
    ''' </summary>
    Friend ReadOnly Property ABCDocument() As CubePlayerXmlDocument
        Get
            Return mvarABCDocument
        End Get
    End Property

#Region "Propierties"

    ''' <summary>
    ''' The connector client passed to the constructor. This class stores and exposes it but does
    ''' not call it.
    ''' </summary>
    Private mvarAdomdClient As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client
    Public ReadOnly Property AdomdClient() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client
        Get
            Return mvarAdomdClient
        End Get
    End Property


    Private mvarABCAnalysisGroups As ABCAnalysisGroups
    Private mvarABCAnalysisParameters As ABCAnalysisParameters
    ''' <summary>
    ''' Fills the collection from the ABCGroups node only while it is empty. Once it holds any
    ''' group, it is returned as is, and XML edits made elsewhere are not picked up. Only children
    ''' named ABCGroup whose wrapper reports a valid document are added.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisGroups() As ABCAnalysisGroups
        Get
            If mvarABCAnalysisGroups Is Nothing Then
                mvarABCAnalysisGroups = New ABCAnalysisGroups(Me)
            End If
            If mvarABCAnalysisGroups.Count > 0 Then
                Return mvarABCAnalysisGroups
            End If

            If mvarABCGroupsNode Is Nothing Then
                Return mvarABCAnalysisGroups
            End If

            If mvarABCGroupsNode.ChildNodes Is Nothing Then
                Return mvarABCAnalysisGroups
            End If
            If mvarABCGroupsNode.ChildNodes.Count <= 0 Then
                Return mvarABCAnalysisGroups
            End If

            Dim xmlChildElement As XmlElement
            For Each xmlChildElement In mvarABCGroupsNode.ChildNodes
                If xmlChildElement.Name.Equals("ABCGroup") Then
                    Dim myABCAnalysisGroup As ABCAnalysisGroup = New ABCAnalysisGroup(Me, xmlChildElement)
                    If myABCAnalysisGroup.IsValidDocument = True Then
                        mvarABCAnalysisGroups.Add(myABCAnalysisGroup)
                    End If
                End If
            Next
            Return mvarABCAnalysisGroups
        End Get

    End Property

    ''' <summary>
    ''' Same lazy fill as ABCAnalysisGroups, reading ABCParameter children of the top-level
    ''' ABCParameters node. Once the collection is non-empty, the XML is not rescanned.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisParameters() As ABCAnalysisParameters
        Get
            If mvarABCAnalysisParameters Is Nothing Then
                mvarABCAnalysisParameters = New ABCAnalysisParameters(Me)
            End If
            If mvarABCAnalysisParameters.Count > 0 Then
                Return mvarABCAnalysisParameters
            End If

            If mvarABCParametersNode Is Nothing Then
                Return mvarABCAnalysisParameters
            End If

            If mvarABCParametersNode.ChildNodes Is Nothing Then
                Return mvarABCAnalysisParameters
            End If
            If mvarABCParametersNode.ChildNodes.Count <= 0 Then
                Return mvarABCAnalysisParameters
            End If

            Dim xmlChildElement As XmlElement
            For Each xmlChildElement In mvarABCParametersNode.ChildNodes
                If xmlChildElement.Name.Equals("ABCParameter") Then
                    Dim myABCAnalysisParameter As ABCAnalysisParameter = New ABCAnalysisParameter(Me, xmlChildElement)
                    If myABCAnalysisParameter.IsValidDocument = True Then
                        mvarABCAnalysisParameters.Add(myABCAnalysisParameter)
                    End If
                End If
            Next
            Return mvarABCAnalysisParameters
        End Get

    End Property

#End Region

#Region "Access"

    ''' <summary>
    ''' Resolves a ';'-separated path: one segment names a top-level parameter, and more segments
    ''' name a chain of groups from the top level down, ending in a parameter name. For example,
    ''' "Sales;Q1;ABCAnalysis 1" walks group Sales, then its subgroup Q1, then that group's
    ''' parameter. If any lookup yields Nothing, the next member access throws, and the catch leaves
    ''' Result as Nothing.
    ''' </summary>
    Public Function GetABCAnalysisParameterByPath(ByVal MyPath As String) As ABCAnalysisParameter
        Dim Result As ABCAnalysisParameter = Nothing

        If MyPath = "" Then
            Return Result
        End If

        ' These checks apply to every path, including group paths, so when no top-level parameters
        ' exist, every lookup returns Nothing.
        If Me.ABCAnalysisParameters Is Nothing Then
            Return Result
        End If
        If Me.ABCAnalysisParameters.Count <= 0 Then
            Return Result
        End If

        Try
            ' Split on a non-empty string always yields at least one element, so one of the three
            ' cases below is always taken.
            Dim SplitArray As String() = MyPath.Split(";"c)
            If SplitArray Is Nothing OrElse SplitArray.Length <= 0 Then Exit Try

            Select Case True
                Case SplitArray.Length = 1
                    SplitArray(0) = SplitArray(0).Replace(";", "")
                    Result = Me.ABCAnalysisParameters.Item(SplitArray(0))
                Case SplitArray.Length = 2
                    If Me.ABCAnalysisGroups Is Nothing Then Return Result
                    If Me.ABCAnalysisGroups.Count <= 0 Then Return Result
                    Result = Me.ABCAnalysisGroups.Item(SplitArray(0).Replace(";", "")).ABCAnalysisParameters.Item(SplitArray(1).Replace(";", ""))
                Case SplitArray.Length > 2
                    If Me.ABCAnalysisGroups Is Nothing Then Return Result
                    If Me.ABCAnalysisGroups.Count <= 0 Then Return Result
                    Dim ctlABCAnalysisGroup As ABCAnalysisGroup = Nothing
                    ' Walks every segment except the last as a group name. The first segment is
                    ' looked up among the top-level groups, and each later one among the previous
                    ' group's subgroups.
                    For i As Integer = SplitArray.GetLowerBound(0) To SplitArray.GetUpperBound(0) - 1
                        SplitArray(i) = SplitArray(i).Replace(";", "")
                        If ctlABCAnalysisGroup Is Nothing Then
                            ctlABCAnalysisGroup = Me.ABCAnalysisGroups.Item(SplitArray(i))
                        Else
                            ctlABCAnalysisGroup = ctlABCAnalysisGroup.ABCAnalysisGroups.Item(SplitArray(i))
                        End If
                    Next
                    If ctlABCAnalysisGroup Is Nothing Then Return Result
                    Result = ctlABCAnalysisGroup.ABCAnalysisParameters.Item(SplitArray(SplitArray.GetUpperBound(0)).Replace(";", ""))
            End Select

        Catch ex As Exception
        End Try


        Return Result

    End Function 'GetABCAnalysisParameterByPath

    ''' <summary>
    ''' Picks the first unused name in the sequence "ABCAnalysisGroup", "ABCAnalysisGroup 1",
    ''' "ABCAnalysisGroup 2", and so on, comparing case-insensitively against every group in
    ''' MyGroups. For example, with "ABCAnalysisGroup" and "abcanalysisgroup 1" present, it returns
    ''' "ABCAnalysisGroup 2". An empty or Nothing collection returns the base name directly.
    ''' </summary>
    Private Function GetGroupName(ByRef MyGroups As ABCAnalysisGroups) As String
        Dim MyItemName As String = "ABCAnalysisGroup"
        If MyGroups Is Nothing Then
            Return MyItemName
        End If
        If MyGroups.Count <= 0 Then
            Return MyItemName
        End If
        For k As Integer = 0 To 1000000
            MyItemName = "ABCAnalysisGroup"
            If k > 0 Then
                MyItemName = "ABCAnalysisGroup " & k.ToString
            End If

            Dim ItemFound As Boolean = False
            For Each Item As ABCAnalysisGroup In MyGroups
                If Item.Name.ToUpper.Equals(MyItemName.ToUpper) Then
                    ItemFound = True
                    Exit For
                End If
            Next
            If ItemFound = False Then
                Return MyItemName
            End If
        Next
        ' Reached only after all 1,000,001 numbered candidates are taken. A GUID suffix then gives
        ' a distinct name.
        Return "ABCAnalysisGroup." + GarroTix.Strings.GuidHelper.GetGUID(False, False)
    End Function 'GetGroupName

    ''' <summary>
    ''' Same naming scheme as GetGroupName with the base "ABCAnalysis". For example, with
    ''' "ABCAnalysis" present it returns "ABCAnalysis 1". Each candidate scans the whole collection,
    ''' so cost grows with the number of existing names times the first free index.
    ''' </summary>
    Private Function GetParameterName(ByRef MyGroups As ABCAnalysisParameters) As String
        Dim MyItemName As String = "ABCAnalysis"
        If MyGroups Is Nothing Then
            Return MyItemName
        End If
        If MyGroups.Count <= 0 Then
            Return MyItemName
        End If
        For k As Integer = 0 To 1000000
            MyItemName = "ABCAnalysis"
            If k > 0 Then
                MyItemName = "ABCAnalysis " & k.ToString
            End If

            Dim ItemFound As Boolean = False
            For Each Item As ABCAnalysisParameter In MyGroups
                If Item.Name.ToUpper.Equals(MyItemName.ToUpper) Then
                    ItemFound = True
                    Exit For
                End If
            Next
            If ItemFound = False Then
                Return MyItemName
            End If
        Next
        ' Reached only after every numbered candidate up to 1000000 is in use. A GUID suffix then
        ' gives a distinct name.
        Return "ABCAnalysis." + GarroTix.Strings.GuidHelper.GetGUID(False, False)
    End Function 'GetParameterName

#End Region

End Class
