Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Collections.Specialized
Imports Garrotix.Orion.Core
Imports System.Xml

''' <summary>
''' Exposed to COM under this ProgID, so renaming public members or changing their signatures
''' affects COM callers.
''' </summary>
<ProgIdAttribute("XmlHandler_NET.XmlHandler")> _
Public Class XmlHandler

#Region " Constants "

    ''' <summary>
    ''' GetEffectivePermissions matches a permission's type against these two values. Any other
    ''' type leaves both allow and deny unset.
    ''' </summary>
    Private Const PERMISSION_ALLOW As String = "allow"
    Private Const PERMISSION_DENY As String = "deny"

    Private Const SPECIAL_NAME_EVERYONE As String = "EVERYONE"

    'Node Names
    Private Const NODE_ROOT As String = "root"
    Private Const NODE_FILES As String = "files"
    Private Const NODE_FILE As String = "file"
    Private Const NODE_CUSTOM_PROCESSOR As String = "customProcessor"
    Private Const NODE_DEPENDENCIES As String = "dependencies"
    Private Const NODE_DEPENDENCY As String = "dependency"
    Private Const NODE_PERMISSIONS As String = "permissions"
    Private Const NODE_GROUPS As String = "groups"
    Private Const NODE_GROUP As String = "group"
    Private Const NODE_USERS As String = "users"
    Private Const NODE_USER As String = "user"

    'Attributes Names
    Private Const ATTRIBUTE_NAME As String = "name"
    Private Const ATTRIBUTE_FILENAME As String = "filename"
    Private Const ATTRIBUTE_DISPLAY_NAME As String = "displayName"
    Private Const ATTRIBUTE_TYPE As String = "type"
    Private Const ATTRIBUTE_PROGRAM_ID As String = "programID"
    Private Const ATTRIBUTE_REPORT_ID As String = "reportID"
    Private Const ATTRIBUTE_SERVER_NAME As String = "serverName"
    Private Const ATTRIBUTE_DATABASE_NAME As String = "databaseName"
    Private Const ATTRIBUTE_INTEGRATED_LOGON As String = "integratedLogon"

    'Tags
    '<root>
    '<files>
    '<file>
    '<customProcessor>
    '<dependencies>
    '<dependency>
    '<permissions>
    '<groups>
    '<group>
    '<users>
    '<user>

    'TAGS
    Private Const TAG_ROOT_START As String = "<root>"
    Private Const TAG_ROOT_END As String = "</root>"
    Private Const TAG_FILES_START As String = "<files>"
    Private Const TAG_FILES_END As String = "</files>"
    Private Const TAG_FILE_START As String = "<file>"
    Private Const TAG_FILE_END As String = "</file>"
    Private Const TAG_CUSTOM_PROCESSOR_START As String = "<customProcessor>"
    Private Const TAG_CUSTOM_PROCESSOR_END As String = "</customProcessor>"
    Private Const TAG_DEPENDENCIES_START As String = "<dependencies>"
    Private Const TAG_DEPENDENCIES_END As String = "</dependencies>"
    Private Const TAG_DEPENDENCY_START As String = "<dependency>"
    Private Const TAG_DEPENDENCY_END As String = "</dependency>"
    Private Const TAG_PERMISSIONS_START As String = "<permissions>"
    Private Const TAG_PERMISSIONS_END As String = "</permissions>"
    Private Const TAG_GROUPS_START As String = "<groups>"
    Private Const TAG_GROUPS_END As String = "</groups>"
    Private Const TAG_GROUP_START As String = "<group>"
    Private Const TAG_GROUP_END As String = "</group>"
    Private Const TAG_USERS_START As String = "<users>"
    Private Const TAG_USERS_END As String = "</users>"
    Private Const TAG_USER_START As String = "<user>"
    Private Const TAG_USER_END As String = "</user>"

#End Region

#Region " Enums "

    ''' <summary>
    ''' Selects which LDAP filter GetObjectDistinguishedName builds.
    ''' </summary>
    Private Enum objectClass As Integer
        user = 0
        group = 1
        computer = 2
    End Enum

    Private Enum returnType As Integer
        distinguishedName = 0
        ObjectGUID = 1
    End Enum

#End Region

#Region " Public methods "

    Public Function CreateRemoteFilesFromXml(ByVal XMLDocument As String, _
                                             ByRef ErrorText As String) As RemoteFiles

        Dim RemoteFilesList As New RemoteFiles

        'Temporal variables
        Dim RemoteFileObject As RemoteFile
        Dim BaseTag As System.Xml.XmlNode
        Dim TempTag As System.Xml.XmlNode
        Dim NodeList As System.Xml.XmlNodeList
        Dim i As Integer

        Dim temp_oCustomProcessor As CustomProcessor

        Dim objDependency As Dependency

        Dim objGroupPermission As GroupPermission
        Dim objUserPermission As UserPermission

        Dim objNodeList As System.Xml.XmlNodeList
        Dim objNode As System.Xml.XmlNode

        'create an XML document
        Dim doc As New Garrotix.Orion.Core.CubePlayerXmlDocument
        ' Whitespace is not kept, so the indentation produced by SetXmlTabs does not become
        ' text nodes when the output is read back.
        doc.PreserveWhitespace = False
        Try
            'set its contents
            doc.LoadXml(XMLDocument)
        Catch ex As System.Exception
            ' A document that fails to parse gives an empty list instead of an exception.
            Return RemoteFilesList
        End Try

        BaseTag = doc.DocumentElement
        'Get files node
        BaseTag = BaseTag.SelectSingleNode(NODE_FILES)

        'now fill data from XML
        NodeList = BaseTag.SelectNodes(NODE_FILE)

        'we iterate each file tag
        For Each node As System.Xml.XmlNode In NodeList

            'an object is created
            RemoteFileObject = New RemoteFile

            'file attributes are entered
            RemoteFileObject.Filename = Xml2String(node.Attributes.GetNamedItem(ATTRIBUTE_FILENAME).Value)
            RemoteFileObject.DisplayName = Xml2String(node.Attributes.GetNamedItem(ATTRIBUTE_DISPLAY_NAME).Value)

            '*************************************************************************
            'detection and setup of custom processor node
            TempTag = node.SelectSingleNode(NODE_CUSTOM_PROCESSOR)

            If Not TempTag Is Nothing Then

                'its attributes are entered
                temp_oCustomProcessor = New CustomProcessor
                temp_oCustomProcessor.Filename = TempTag.Attributes.GetNamedItem(ATTRIBUTE_FILENAME).Value
                temp_oCustomProcessor.DisplayName = Xml2String(TempTag.Attributes.GetNamedItem(ATTRIBUTE_DISPLAY_NAME).Value)
                temp_oCustomProcessor.COMProgramID = Xml2String(TempTag.Attributes.GetNamedItem(ATTRIBUTE_PROGRAM_ID).Value)

                'if it is valid we set it
                If temp_oCustomProcessor.Filename <> "" And _
                   temp_oCustomProcessor.DisplayName <> "" And _
                   temp_oCustomProcessor.COMProgramID <> "" Then

                    RemoteFileObject.AddCustomProcessor(temp_oCustomProcessor)
                End If

            End If

            '*************************************************************************
            'detection and enumeration of dependencies
            TempTag = node.SelectSingleNode(NODE_DEPENDENCIES)
            If Not TempTag Is Nothing Then
                'here we get the dependencies
                objNodeList = TempTag.SelectNodes(NODE_DEPENDENCY)
                If Not objNodeList Is Nothing Then

                    'we iterate each dependency tag
                    For i = 0 To objNodeList.Count - 1

                        objNode = objNodeList.Item(i)

                        objDependency = New Dependency
                        objDependency.Filename = objNode.Attributes.GetNamedItem(ATTRIBUTE_FILENAME).Value
                        objDependency.DisplayName = objNode.Attributes.GetNamedItem(ATTRIBUTE_DISPLAY_NAME).Value

                        ' A dependency with an empty filename or display name is skipped
                        ' rather than added.
                        If objDependency.Filename <> "" And _
                           objDependency.DisplayName <> "" Then
                            RemoteFileObject.AddDependency(objDependency)
                        End If

                    Next

                End If
            End If

            '*************************************************************************
            'get permissions
            TempTag = node.SelectSingleNode(NODE_PERMISSIONS)

            'get groups permissions
            'first from groups node
            TempTag = TempTag.SelectSingleNode(NODE_GROUPS)

            'load groups node
            objNodeList = TempTag.SelectNodes(NODE_GROUP)

            If Not objNodeList Is Nothing Then

                For i = 0 To objNodeList.Count - 1

                    objNode = objNodeList.Item(i)

                    'create permission object and set its data
                    objGroupPermission = New GroupPermission
                    objGroupPermission.GroupName = objNode.Attributes.GetNamedItem(ATTRIBUTE_NAME).Value
                    objGroupPermission.PermissionType = objNode.Attributes.GetNamedItem(ATTRIBUTE_TYPE).Value

                    'add permission to file object
                    RemoteFileObject.AddGroupPermission(objGroupPermission)

                Next

            End If

            'get users permissions
            'first from permissions node
            TempTag = node.SelectSingleNode(NODE_PERMISSIONS)

            TempTag = TempTag.SelectSingleNode(NODE_USERS)

            objNodeList = TempTag.SelectNodes(NODE_USER)

            If Not objNodeList Is Nothing Then

                For i = 0 To objNodeList.Count - 1

                    objNode = objNodeList.Item(i)

                    'create permission object and set its data
                    objUserPermission = New UserPermission
                    objUserPermission.Username = objNode.Attributes.GetNamedItem(ATTRIBUTE_NAME).Value
                    objUserPermission.PermissionType = objNode.Attributes.GetNamedItem(ATTRIBUTE_TYPE).Value

                    'add permission to file object
                    RemoteFileObject.AddUserPermission(objUserPermission)

                Next

            End If

            'we add an item to the collection
            RemoteFilesList.Add(RemoteFileObject)

        Next

        'return result
        Return RemoteFilesList

    End Function

    Public Function CreateXmlFromRemoteFiles(ByVal RemoteFilesObject As RemoteFiles, _
                                             Optional ByVal XMLEncoding As String = "ISO-8859-2") As String

        On Error Resume Next

        Dim i As Integer
        Dim y As Integer
        Dim RemoteFileObject As RemoteFile
        Dim XMLText As String = ""

        'XML prolog
        XMLText += PrepareXmlHeader("1.0", XMLEncoding) + vbCrLf

        'xml root starts
        XMLText += TAG_ROOT_START & vbCrLf

        XMLText += TAG_FILES_START & vbCrLf

        'gets each file
        For i = 1 To RemoteFilesObject.Count

            'assings the object reference
            RemoteFileObject = RemoteFilesObject.Item(i)

            'sets file tag and attributes
            XMLText += "<" & NODE_FILE
            ' Attribute values are wrapped in single quotes and passed through String2Xml
            ' before being concatenated into the markup.
            XMLText += " " & ATTRIBUTE_FILENAME & "='" & String2Xml(RemoteFileObject.Filename) & "'"
            XMLText += " " & ATTRIBUTE_DISPLAY_NAME & "='" & String2Xml(RemoteFileObject.DisplayName) & "'"
            XMLText += ">" & vbCrLf

            '************************************************************************

            'custom processor, if any
            If Not RemoteFileObject.CustomProcessor Is Nothing Then

                'sets file tag and attributes
                XMLText += "<" & NODE_CUSTOM_PROCESSOR

                XMLText += " " & ATTRIBUTE_FILENAME & "='" & String2Xml(RemoteFileObject.CustomProcessor.Filename) & "'"
                XMLText += " " & ATTRIBUTE_DISPLAY_NAME & "='" & String2Xml(RemoteFileObject.CustomProcessor.DisplayName) & "'"
                XMLText += " " & ATTRIBUTE_PROGRAM_ID & "='" & String2Xml(RemoteFileObject.CustomProcessor.COMProgramID) & "'"
                XMLText += " " & ATTRIBUTE_REPORT_ID & "='" & String2Xml(RemoteFileObject.CustomProcessor.ReportID) & "'"
                XMLText += " " & ATTRIBUTE_SERVER_NAME & "='" & String2Xml(RemoteFileObject.CustomProcessor.ServerName) & "'"
                XMLText += " " & ATTRIBUTE_DATABASE_NAME & "='" & String2Xml(RemoteFileObject.CustomProcessor.DatabaseName) & "'"
                XMLText += " " & ATTRIBUTE_INTEGRATED_LOGON & "='" & Boolean2Xml(RemoteFileObject.CustomProcessor.IntegratedLogon) & "'"

                XMLText += ">" & vbCrLf

                XMLText += TAG_CUSTOM_PROCESSOR_END
            End If

            '************************************************************************

            ' One dependencies tag is set and closed
            XMLText += TAG_DEPENDENCIES_START & vbCrLf

            'dependencies for current file are enumerated
            If RemoteFileObject.Dependencies.Count > 0 Then

                For y = 1 To RemoteFileObject.Dependencies.Count

                    'we set the dependency tag and its attributes
                    XMLText += "<" & NODE_DEPENDENCY
                    XMLText += " " & ATTRIBUTE_FILENAME & "='" & String2Xml(CStr(RemoteFileObject.Dependencies.Item(y).Filename)) & "'"
                    XMLText += " " & ATTRIBUTE_DISPLAY_NAME & "='" & String2Xml(CStr(RemoteFileObject.Dependencies.Item(y).DisplayName)) & "'"
                    XMLText += ">" & vbCrLf

                    XMLText += TAG_DEPENDENCY_END & vbCrLf

                Next

            End If

            'Closes depencencies tag
            XMLText += TAG_DEPENDENCIES_END & vbCrLf

            '************************************************************************
            'Gets groupPermissions enumerators
            'One permissions tag is set and closed
            XMLText += TAG_PERMISSIONS_START & vbCrLf

            '*****************
            'Group permissions
            XMLText += TAG_GROUPS_START & vbCrLf

            'We iterate each group permission
            For y = 1 To RemoteFileObject.GroupPermissions.Count

                'sets group tag and attributes
                XMLText += "<" & NODE_GROUP
                XMLText += " " & ATTRIBUTE_NAME & "='" & String2Xml(CStr(RemoteFileObject.GroupPermissions.Item(y).GroupName)) & "'"
                XMLText += " " & ATTRIBUTE_TYPE & "='" & String2Xml(CStr(RemoteFileObject.GroupPermissions.Item(y).PermissionType)) & "'"
                XMLText += ">" & vbCrLf

                XMLText += TAG_GROUP_END + vbCrLf

            Next y

            'Closes groups tag
            XMLText += TAG_GROUPS_END & vbCrLf


            '****************
            'Users permission
            XMLText += TAG_USERS_START & vbCrLf

            'We iterate each user permission
            For y = 1 To RemoteFileObject.UserPermissions.Count

                'sets user tag and attributes
                XMLText += "<" & NODE_USER
                XMLText += " " & ATTRIBUTE_NAME & "='" & String2Xml(CStr(RemoteFileObject.UserPermissions.Item(y).Username)) & "'"
                XMLText += " " & ATTRIBUTE_TYPE & "='" & String2Xml(CStr(RemoteFileObject.UserPermissions.Item(y).PermissionType)) & "'"
                XMLText += ">" & vbCrLf

                XMLText += TAG_USER_END + vbCrLf

            Next y

            'Closes users tag
            XMLText += TAG_USERS_END & vbCrLf

            '********************************************************************

            'Closes permissions tag
            XMLText += TAG_PERMISSIONS_END & vbCrLf

            'Closes file tag
            XMLText += "</file>" & vbCrLf

        Next i

        'Closes files tag
        XMLText += TAG_FILES_END & vbCrLf

        'xml root end
        XMLText += TAG_ROOT_END & vbCrLf

        'format the XML in tabs
        Dim XmlTabbed As String
        ' The string is built without indentation, and SetXmlTabs lays it out before it is
        ' returned.
        XmlTabbed = SetXmlTabs(XMLText)

        'Return the formated xml text
        Return XmlTabbed
        On Error GoTo 0

    End Function

    Public Function GetEffectivePermissions(ByVal RemoteFilesObject As RemoteFiles, _
                                            ByVal DomainName As String, _
                                            ByVal Username As String)


        Dim i As Integer

        Dim AllowAccess As Boolean
        Dim DenyAccess As Boolean
        Dim GroupName As String


        Dim GroupPermissionObject As GroupPermission
        Dim domainGroupMembers As NameValueCollection
        Dim objUserPermission As UserPermission

        Dim strUsername As String

        Dim objRemoteFile As RemoteFile

        Dim result As New RemoteFiles

        'the user name may have the domain part as a prefix, which we don't need here
        strUsername = Username
        i = InStr(1, strUsername, "\", CompareMethod.Text)
        ' Only the part after the first backslash is kept, e.g. "CORP\jsmith" gives "jsmith".
        ' This short name is compared against sAMAccountName values.
        If i > 0 Then strUsername = Mid(strUsername, i + 1)

        Dim controllerName As String = ""
        Try
            ' Any exception from the domain lookup is treated like "no controller". The local
            ' machine name is then used as the LDAP host for every group lookup.
            controllerName = Trim(Me.GetDomainControllerName)
        Catch ex As System.Exception
            controllerName = ""
        End Try
        If controllerName = "" Then
            controllerName = Me.GetCurrentMachineName
        End If

        'Are we pointing to a DC?
        If controllerName <> "" Then
            'Yes. Lets continue

            'Iterating each file to be tested
            Dim objenumerator As IEnumerator = RemoteFilesObject.GetEnumerator()
            Do While objenumerator.MoveNext()
                objRemoteFile = CType(objenumerator.Current, RemoteFile)

                ' A file with no group and no user permissions is visible to every user, with
                ' no directory lookup.
                If objRemoteFile.GroupPermissions.Count = 0 And _
                   objRemoteFile.UserPermissions.Count = 0 Then
                    'No restrictions

                    'add to the result list
                    result.Add(objRemoteFile)
                Else

                    ' Both flags are reset for each file, so one file's result never carries
                    ' over to the next.
                    AllowAccess = False
                    DenyAccess = False

                    'Checking on group permissions
                    If objRemoteFile.GroupPermissions.Count > 0 Then

                        'Iterating group permissions to check the user
                        If Not DenyAccess Then

                            Dim objEnumeratorGroupPermission As IEnumerator = objRemoteFile.GroupPermissions.GetEnumerator()
                            Do While objEnumeratorGroupPermission.MoveNext()
                                GroupPermissionObject = CType(objEnumeratorGroupPermission.Current, GroupPermission)


                                'is this the EVERYONE special group name?
                                If UCase(GroupPermissionObject.GroupName) = UCase(SPECIAL_NAME_EVERYONE) Then
                                    Select Case GroupPermissionObject.PermissionType
                                        Case PERMISSION_ALLOW
                                            AllowAccess = True
                                        Case PERMISSION_DENY
                                            DenyAccess = True
                                    End Select

                                Else
                                    'No. This is a regular group name e.g. AD Group name

                                    'the group name may have the domain name as prefix,
                                    'which we don't need here
                                    i = InStr(1, GroupPermissionObject.GroupName, "\", CompareMethod.Text)
                                    If i > 0 Then
                                        GroupName = Mid(GroupPermissionObject.GroupName, i + 1)
                                    Else
                                        GroupName = GroupPermissionObject.GroupName
                                    End If

                                    'then, we get the members
                                    Try
                                        ' If the lookup throws, the file is denied below. A
                                        ' group that cannot be found comes back as an empty
                                        ' collection instead, which only means this user gets
                                        ' no match from it.
                                        domainGroupMembers = Me.GetDomainGroupUsers(controllerName, GroupName)
                                    Catch ex As System.Exception
                                        domainGroupMembers = Nothing
                                    End Try

                                    'if the membership can't be determined, no access is given to the file
                                    If domainGroupMembers Is Nothing Then
                                        AllowAccess = False
                                        DenyAccess = True
                                        ' Exit Do here leaves the group-permission loop, not
                                        ' just this group. Remaining group entries and all
                                        ' user entries are skipped, DenyAccess stays True, and
                                        ' the file is left out.
                                        Exit Do
                                    End If

                                    Dim objenumDomainGroupMembers As IEnumerator = domainGroupMembers.GetEnumerator()
                                    Do While objenumDomainGroupMembers.MoveNext()
                                        ' Enumerating a NameValueCollection yields its keys,
                                        ' here the entries' NativeGuid values. The indexer
                                        ' turns each key back into the sAMAccountName compared
                                        ' below.
                                        Dim oStr As String = domainGroupMembers(CStr(objenumDomainGroupMembers.Current))

                                        'and we check if the given user is a member
                                        If UCase(oStr) = UCase(strUsername) Then

                                            'if it is
                                            Select Case GroupPermissionObject.PermissionType
                                                Case PERMISSION_ALLOW
                                                    AllowAccess = True
                                                Case PERMISSION_DENY
                                                    DenyAccess = True
                                            End Select

                                            ' This Exit Do leaves only the member loop. The next
                                            ' group permission is still evaluated, so a later
                                            ' deny group can still hide a file that an earlier
                                            ' group allowed.
                                            Exit Do
                                        End If
                                    Loop

                                End If

                            Loop


                        End If

                    End If


                    'Checking on user permissions
                    If DenyAccess = False Then

                        If objRemoteFile.UserPermissions.Count > 0 Then

                            'Iterating user permissions to check the user
                            Dim objenumeratorUserPermission As IEnumerator = objRemoteFile.UserPermissions.GetEnumerator()
                            Do While objenumeratorUserPermission.MoveNext()

                                objUserPermission = CType(objenumeratorUserPermission.Current, UserPermission)

                                If UCase(objUserPermission.Username) = UCase(Username) Then

                                    'Checking Allow or deny permission
                                    Select Case objUserPermission.PermissionType
                                        Case PERMISSION_ALLOW
                                            AllowAccess = True
                                        Case PERMISSION_DENY
                                            DenyAccess = True
                                    End Select

                                    Exit Do
                                End If
                            Loop
                        End If

                    End If

                    'ok, so if Allow but not Deny permission was given
                    'then we give the user access to the file
                    If AllowAccess And Not DenyAccess Then
                        'add file object to secondary collection
                        result.Add(objRemoteFile)
                    End If

                End If

            Loop

        End If

        'Returns currently available files for the user collection
        Return result
    End Function


    Public Function GetDomainControllerName() As String
        'Returns the name of the current domain controller

        Dim returnValue As String = String.Empty
        Try

            'next GetComputerDomain returns the name of the domain
            Dim objComputerDomain As DirectoryServices.ActiveDirectory.Domain
            objComputerDomain = DirectoryServices.ActiveDirectory.Domain.GetCurrentDomain

            ' The name returned is the domain controller holding the PDC role. Only the
            ' not-found exception is caught here, so other exceptions reach the caller.
            returnValue = objComputerDomain.PdcRoleOwner.Name

        Catch notFound As System.DirectoryServices.ActiveDirectory.ActiveDirectoryObjectNotFoundException

            'no domain controller was found
            returnValue = String.Empty

        End Try

        Return returnValue

    End Function

    Public Function GetCurrentMachineName() As String
        Return My.Computer.Name
    End Function

    Public Function GetDomainGroupUsers(ByVal DomainName As String, ByVal GroupName As String) As NameValueCollection
        'Returns the members of the given domain group

        Dim objSearchResult As SearchResult

        Dim strTempDN As String = String.Empty

        Dim usernamesMatchList As New ArrayList
        Dim namesList As New NameValueCollection

        'First we get the full domain path for the group
        Try
            strTempDN = GetObjectDistinguishedName(XmlHandler.objectClass.group, _
                                                   XmlHandler.returnType.distinguishedName, _
                                                   GroupName, _
                                                   DomainName)

        Catch ex As NullReferenceException

            'the group couldn't be located
            Return namesList

        End Try


        Dim mySearcher As New DirectorySearcher(New DirectoryEntry(strTempDN))
        mySearcher.Filter = "(objectclass=user)"
        ' OneLevel returns only user objects directly beneath the located entry. Users in
        ' deeper containers are not listed.
        mySearcher.SearchScope = SearchScope.OneLevel

        Dim allResults As SearchResultCollection = mySearcher.FindAll()
        Dim objEnumerator As IEnumerator = allResults.GetEnumerator()
        Do While objEnumerator.MoveNext()
            objSearchResult = CType(objEnumerator.Current, DirectoryServices.SearchResult)


            ' Keyed by NativeGuid, with sAMAccountName as the value. Every returned user entry
            ' must carry sAMAccountName, or ToString on a missing value raises an exception.
            Dim userEntry As DirectoryEntry = objSearchResult.GetDirectoryEntry()
            namesList.Add(userEntry.NativeGuid, userEntry.Properties("sAMAccountName").Value.ToString())
            userEntry.Dispose()

        Loop
        allResults.Dispose()
        mySearcher.SearchRoot.Dispose()
        mySearcher.Dispose()

        Return namesList

    End Function

#End Region

#Region " Private methods "

    Private Function GetObjectDistinguishedName(ByVal objectCls As objectClass, ByVal returnValue As returnType, ByVal objectName As String, ByVal LdapDomain As String) As String
        'This method will search through all subdomains in a current domain for a matching user/group object.
        'Returns filters AD object by passed name and returns  
        'Returns distinguishedname if returnValue = returnType.distinguishedName, the object GUID if returnValue = returnType.ObjectGUID

        'Declare variables
        Dim strTempDN As String = String.Empty
        ' LdapDomain is used as the LDAP host, either the controller name or the local machine
        ' name passed in by the caller.
        Dim strLDAP As String = "LDAP://" + LdapDomain
        Dim rootObjADEntry As New DirectoryEntry(strLDAP)
        ' The name is escaped before it is placed inside the filter. This keeps characters
        ' such as "*" or ")" from changing the query's structure.
        Dim filterValue As String = EscapeLdapFilterValue(objectName)

        'Create a DirectorySearcher using our root DirectoryEntry and a filter
        Dim objADSearcher As New DirectorySearcher(rootObjADEntry)
        Select Case objectCls
            'Look for objects of type user
            Case XmlHandler.objectClass.user
                objADSearcher.Filter = "(&(objectClass=user)(|(cn=" + filterValue + ")(sAMAccountName=" + filterValue + ")))"

                'Look for object of type group or organizationalUnit
            Case XmlHandler.objectClass.group
                ' With objectClass.group, an organizationalUnit also matches. The object is
                ' matched by cn, dn or ou equal to the name.
                objADSearcher.Filter = "(&(|(objectClass=group)(objectClass=organizationalUnit))(|(cn=" + filterValue + ")(|(dn=" + filterValue + ")(ou=" + filterValue + "))))"

            Case XmlHandler.objectClass.computer
                objADSearcher.Filter = "(&(objectClass=computer)(|(cn=" + filterValue + ")(dn=" + filterValue + ")))"

        End Select


        'Do the search
        Dim objADSearchResult As SearchResult = objADSearcher.FindOne()

        If objADSearchResult Is Nothing Then
            'Object not found throw exception 
            rootObjADEntry.Dispose()
            objADSearcher.Dispose()
            Throw New NullReferenceException("unable to locate the distinguishedName for the object " & objectName & " in the " & LdapDomain & " domain")
        Else

            Dim objADEntry As DirectoryEntry = objADSearchResult.GetDirectoryEntry()

            If returnValue.Equals(XmlHandler.returnType.distinguishedName) Then
                strTempDN = "LDAP://" & objADEntry.Properties("distinguishedName").Value.ToString
            End If

            If returnValue.Equals(XmlHandler.returnType.ObjectGUID) Then
                Dim objADGUID As Guid
                objADGUID = objADEntry.Guid
                strTempDN = objADGUID.ToString()
            End If
            objADEntry.Dispose()

        End If

        rootObjADEntry.Close()
        rootObjADEntry.Dispose()
        objADSearcher.Dispose()

        Return strTempDN

    End Function

    ''' <summary>
    ''' Example: "a*(b)" becomes "a\2a\28b\29", and a backslash becomes "\5c".
    ''' </summary>
    Private Function EscapeLdapFilterValue(ByVal value As String) As String
        'Escapes the characters that have a meaning in an LDAP search filter

        If value Is Nothing Then Return value

        Dim builder As New System.Text.StringBuilder
        For Each ch As Char In value
            Select Case ch
                Case "\"c
                    builder.Append("\5c")
                Case "*"c
                    builder.Append("\2a")
                Case "("c
                    builder.Append("\28")
                Case ")"c
                    builder.Append("\29")
                Case ChrW(0)
                    builder.Append("\00")
                Case Else
                    builder.Append(ch)
            End Select
        Next

        Return builder.ToString()

    End Function

#End Region

End Class
