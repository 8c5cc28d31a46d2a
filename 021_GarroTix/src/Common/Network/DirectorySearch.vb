' Reads Windows identity, domain and Active Directory information: the current domain and primary
' domain controller, user and domain names split out of a WindowsIdentity, the groups and
' organizational units in a domain, user objects under a group, the groups a user is found in, WMI
' account names and a file's owner. Directory queries first turn a friendly domain name into an
' LDAP path through FriendlyDomainToLdapDomain, or locate one object through
' GetObjectDistinguishedName, and then run a DirectorySearcher beneath that entry. Every value
' placed into an LDAP filter passes through EscapeLdapFilterValue first. A lookup that finds
' nothing throws NullReferenceException, which the group and user methods catch and turn into an
' empty collection. All members are Shared and no state is kept between calls.
Imports System.Collections.Specialized
Imports System.Security.Principal
Imports System.Management
Imports System.DirectoryServices


Namespace Common.Network
Public Class DirectorySearch

    ''' <summary>
    ''' Tells GetObjectDistinguishedName which search filter to build; the numeric values are not
    ''' read anywhere in this class.
    ''' </summary>
    Private Enum objectClass
        user = 0
        group = 1
        computer = 2
    End Enum

    Private Enum returnType
        distinguishedName = 0
        ObjectGUID = 1
    End Enum

    ''' <summary>
    ''' When the domain name equals the machine name, the result is an empty string. The call is not
    ''' wrapped in Try, so any exception from GetCurrentDomain reaches the caller.
    ''' </summary>
    Public Shared Function GetCurrentDomainName() As String

        Dim dom As DirectoryServices.ActiveDirectory.Domain
        Dim domName As String = String.Empty
        dom = DirectoryServices.ActiveDirectory.Domain.GetCurrentDomain()

        If dom.Name = My.Computer.Name Then
            domName = String.Empty '-- The machine is in workgroup mode (not domain mode).
        Else
            domName = dom.Name '-- it's running in domain mode.
        End If
        Return domName

    End Function
    ''' <summary>
    ''' Returns the name of the controller that holds the PDC role in the current domain.
    ''' </summary>
    Public Shared Function GetDomainControllerName() As String
        Dim dom As DirectoryServices.ActiveDirectory.Domain
        Dim DcName As String = String.Empty
        Try
            dom = DirectoryServices.ActiveDirectory.Domain.GetCurrentDomain()
            DcName = dom.PdcRoleOwner.Name
        Catch ex As ActiveDirectory.ActiveDirectoryObjectNotFoundException
            DcName = String.Empty
        End Try
        Return DcName
    End Function
    Public Shared Function GetCurrentMachineName() As String
        Return My.Computer.Name
    End Function
    Public Shared Function GetCurrentUserName() As String
        Return My.User.Name
    End Function
    ''' <summary>
    ''' When no identity is passed, the current process identity is used.
    ''' </summary>
    Public Shared Function GetCurrentAccountName(Optional ByVal Identity As WindowsIdentity = Nothing) As String
        If Identity Is Nothing Then Identity = WindowsIdentity.GetCurrent
        Return Identity.Name
    End Function
    Public Shared Function GetCurrentDomainName(ByVal Identity As WindowsIdentity) As String
        If Identity Is Nothing Then Identity = WindowsIdentity.GetCurrent
        If Identity.Name.Contains("\") Then
            Return Left(Identity.Name, Identity.Name.LastIndexOf("\"))
        Else
            ' Mono names the identity without its domain ("root"); the user's domain is then
            ' the one Windows would put in front of the name (the machine's for a local account).
            Return Environment.UserDomainName
        End If
    End Function

    Public Shared Function GetCurrentUserName(ByVal Identity As WindowsIdentity) As String
        If Identity Is Nothing Then Identity = WindowsIdentity.GetCurrent
        If Identity.Name.Contains("\") Then
            Return Mid(Identity.Name, Identity.Name.LastIndexOf("\") + 2)
        Else
            Return Identity.Name
        End If
    End Function


    ''' <summary>
    ''' Collects every group and organizational unit under the domain root, keyed by NativeGuid,
    ''' with the entry's "name" as the value.
    ''' </summary>
    Public Shared Function GetDomainGroups(Optional ByVal DomainName As String = "") As NameValueCollection

        Dim LdapDomain As String = String.Empty
        Dim newEntry As DirectoryEntry

        Dim newCollection As New NameValueCollection()
        Dim searchResult As SearchResult
        ' The parameterless overload is picked here, so an empty name means the domain reported by
        ' GetCurrentDomain, not the one taken from an identity.
        If DomainName = String.Empty Then DomainName = GetCurrentDomainName()
        LdapDomain = FriendlyDomainToLdapDomain(DomainName)
        Using rootEntry As New DirectoryEntry(LdapDomain), EntryObjects As New DirectorySearcher(rootEntry)
            EntryObjects.Filter = "(|(objectClass=group)(objectClass=organizationalUnit))"
            Using groupResults As SearchResultCollection = EntryObjects.FindAll
                For Each searchResult In groupResults
                    newEntry = searchResult.GetDirectoryEntry
                    newCollection.Add(newEntry.NativeGuid, newEntry.Properties("name").Value.ToString)
                    ' Each entry is disposed inside the loop as soon as its two values are read,
                    ' so directory handles do not pile up across a large result set.
                    newEntry.Dispose()
                Next
            End Using
        End Using
        Return newCollection
    End Function
    ''' <summary>
    ''' Finds the group's distinguished name and then searches one level below that entry for user
    ''' objects. The result is the user objects that sit directly beneath the matched entry in the
    ''' directory tree.
    ''' </summary>
    Public Shared Function GetDomainGroupUsers(ByVal DomainName As String, ByVal GroupName As String) As NameValueCollection
        Dim GroupLDAP As String = String.Empty
        Dim GroupMembers As New ArrayList
        Dim newCollection As New NameValueCollection()
        Dim searchResult As SearchResult
        Try
            GroupLDAP = GetObjectDistinguishedName(DirectorySearch.objectClass.group, DirectorySearch.returnType.distinguishedName, GroupName, DomainName)
        Catch ex As NullReferenceException
            Return newCollection
        End Try
        Using groupEntry As New DirectoryEntry(GroupLDAP), GroupAllMembers As New DirectorySearcher(groupEntry)
            GroupAllMembers.Filter = "(objectclass=user)"
            GroupAllMembers.SearchScope = DirectoryServices.SearchScope.OneLevel
            Using memberResults As SearchResultCollection = GroupAllMembers.FindAll
                For Each searchResult In memberResults
                    Using memberEntry As DirectoryEntry = searchResult.GetDirectoryEntry
                        ' Keyed by NativeGuid, with the sAMAccountName as the value.
                        newCollection.Add(memberEntry.NativeGuid, memberEntry.Properties("sAMAccountName").Value.ToString)
                    End Using
                Next
            End Using
        End Using
        Return newCollection
    End Function

    ''' <summary>
    ''' Checks every group and organizational unit in the domain against the user, one extra
    ''' directory search per group, so the cost grows with the number of groups.
    ''' </summary>
    Public Shared Function GetDomainUserGroups(ByVal DomainName As String, ByVal UserName As String) As NameValueCollection
        Dim Group As DirectoryServices.DirectoryEntry = Nothing
        Dim LdapDomain As String = String.Empty
        Dim searchResult As SearchResult
        Dim User As DirectoryServices.DirectoryEntry = Nothing
        Dim UserLdap As String = String.Empty
        Dim DomainGroups As New ArrayList
        Dim newCollection As New NameValueCollection()


        ExtractSamAccountName(UserName)
        Try
            UserLdap = GetObjectDistinguishedName(DirectorySearch.objectClass.user, DirectorySearch.returnType.distinguishedName, UserName, DomainName)
        Catch ex As NullReferenceException 'User Not Found in this Domain
            Return newCollection
        End Try


        ' The user entry is opened once and reused for every group check; the Finally disposes it
        ' even if the search throws.
        User = New DirectoryEntry(UserLdap)
        Try
            LdapDomain = FriendlyDomainToLdapDomain(DomainName)
            Using domainRoot As New DirectoryEntry(LdapDomain), GroupObjects As New DirectorySearcher(domainRoot)
                GroupObjects.Filter = "(|(objectClass=group)(objectClass=organizationalUnit))"
                Using groupResults As SearchResultCollection = GroupObjects.FindAll
                    For Each searchResult In groupResults
                        Group = searchResult.GetDirectoryEntry
                        If CheckIfUserBelongsToGroup(Group, User) Then newCollection.Add(Group.NativeGuid, Group.Properties("name").Value.ToString)
                        Group.Dispose()
                    Next
                End Using
            End Using
        Finally
            User.Dispose()
        End Try
        Return newCollection
    End Function

    ''' <summary>
    ''' Lists the WMI Win32_Account names for a domain in a Hashtable keyed 0, 1, 2… in the order
    ''' WMI returns them.
    ''' </summary>
    Public Shared Function GetDomainAccountNames(ByVal DomainName As String) As Hashtable
        Dim Index As Integer = 0
        Dim Accounts As New Hashtable
        ' A backslash and a single quote are escaped so the domain name stays inside the WQL
        ' string literal. A Nothing domain becomes an empty string, giving Domain=''.
        Dim wmi_query_str As String = "SELECT * FROM Win32_Account WHERE Domain='" & If(DomainName, String.Empty).Replace("\", "\\").Replace("'", "\'") & "'"

        Dim wmi_search As New ManagementObjectSearcher(wmi_query_str)
        Dim wmi_results As ManagementObjectCollection = wmi_search.Get()

        For Each wmi_result As ManagementObject In wmi_results

            Accounts.Add(Index, wmi_result("Name"))
            Index += 1
        Next
        Return Accounts
    End Function

    Public Shared Function GetFileOwner(ByVal Filename As String) As String

        ' Opens the file's security setting by WMI object path; single quotes are escaped so the
        ' file name cannot end the path literal.
        Dim wmi_co As New ManagementObject("Win32_LogicalFileSecuritySetting.path='" & If(Filename, String.Empty).Replace("'", "\'") & "'")

        Dim wmi_output As ManagementBaseObject = wmi_co.InvokeMethod("GetSecurityDescriptor", Nothing, Nothing)

        ' GetSecurityDescriptor returns an out-parameter object whose Descriptor holds an Owner
        ' trustee with Domain and Name, which are joined as "Domain\Name".
        Dim wmi_owner As ManagementBaseObject = _
            CType(wmi_output.Properties("Descriptor").Value, ManagementBaseObject)
        Dim wmi_user As ManagementBaseObject = _
            CType(wmi_owner.Properties("Owner").Value, ManagementBaseObject)
        Dim wmi_properties As PropertyDataCollection = wmi_user.Properties

        Return CType(wmi_properties("Domain").Value, String) & "\" & _
            CType(wmi_properties("Name").Value, String)

    End Function

    Private Shared Sub ExtractSamAccountName(ByRef userName As String)
        If userName.Contains("\") Then
            userName = Mid(userName, userName.LastIndexOf("\") + 2)
        ElseIf userName.Contains("@") Then
            userName = Left(userName, userName.LastIndexOf("@"))
        End If
    End Sub

    ''' <summary>
    ''' Returns True when a user with the same sAMAccountName is found one level below the group
    ''' entry. The searcher is disposed before the result is checked, and the result is still
    ''' readable afterwards.
    ''' </summary>
    Private Shared Function CheckIfUserBelongsToGroup(ByRef groupDirectoryEntry As DirectoryEntry, ByRef userDirectoryEntry As DirectoryEntry) As Boolean
        Dim retVal As Boolean = False
        Dim ds As DirectorySearcher
        Dim sres As SearchResult = Nothing

        ds = New DirectorySearcher(groupDirectoryEntry)
        Try
            ' The account name is escaped so characters such as "(" or "*" in it cannot change the
            ' structure of the filter.
            ds.Filter = "(&(objectClass=user)(sAMAccountName=" + EscapeLdapFilterValue(userDirectoryEntry.Properties("sAMAccountName").Value.ToString) + "))"

            ds.SearchScope = DirectoryServices.SearchScope.OneLevel
            sres = ds.FindOne()
        Finally
            ds.Dispose()
        End Try
        If Not (sres Is Nothing) Then
            retVal = True
        End If
        CheckIfUserBelongsToGroup = retVal
    End Function
    Private Shared Function EscapeLdapFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return Nothing
        ' The backslash must be replaced first; otherwise the backslashes added for later
        ' characters would be escaped again. "a*b" gives "a\2ab", but with the backslash done last
        ' it would become "a\5c2ab". A Nothing value returns Nothing, which concatenates into the
        ' filter as empty text.
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function
    Private Shared Function GetObjectDistinguishedName( _
    ByVal objectCls As DirectorySearch.objectClass, _
    ByVal returnValue As DirectorySearch.returnType, _
    ByVal objectName As String, _
    ByVal LdapDomain As String) As String

        Dim distinguishedName As String = String.Empty
        Dim strDomain As String = "LDAP://" & LdapDomain
        Dim domainEntry As New DirectoryEntry(strDomain)
        Dim domainSearcher As New DirectorySearcher(domainEntry)
        Try
            Select Case objectCls
                Case objectClass.user
                    With domainSearcher
                        ' Users match on either the common name or the sAMAccountName.
                        .Filter = "(&(objectClass=user)(|(cn=" + EscapeLdapFilterValue(objectName) + ")(sAMAccountName=" + EscapeLdapFilterValue(objectName) + ")))"
                    End With
                Case objectClass.group
                    With domainSearcher
                        ' Groups and organizational units match when cn, dn or ou equals the name.
                        .Filter = "(&(|(objectClass=group)(objectClass=organizationalUnit))(|(cn=" + EscapeLdapFilterValue(objectName) + ")(|(dn=" + EscapeLdapFilterValue(objectName) + ")(ou=" + EscapeLdapFilterValue(objectName) + "))))"
                    End With
                Case objectClass.computer
                    With domainSearcher
                        .Filter = "(&(objectClass=computer)(|(cn=" + EscapeLdapFilterValue(objectName) + ")(dn=" + EscapeLdapFilterValue(objectName) + ")))"
                    End With
            End Select
            ' FindOne means only one object is used when several match the filter.
            Dim searchResult As SearchResult = domainSearcher.FindOne

            If searchResult Is Nothing Then
                Throw New NullReferenceException("unable to locate the distinguishedName for the object " + objectName + " in the " + LdapDomain + " domain")
            End If
            Dim foundObject As System.DirectoryServices.DirectoryEntry = searchResult.GetDirectoryEntry
            If returnValue.Equals(DirectorySearch.returnType.distinguishedName) Then distinguishedName = "LDAP://" + foundObject.Properties("distinguishedName").Value.ToString
            If returnValue.Equals(DirectorySearch.returnType.ObjectGUID) Then distinguishedName = foundObject.Guid.ToString
            foundObject.Dispose()

        Finally
            ' Runs even after the not-found throw, so the root entry and searcher are always
            ' released.
            domainEntry.Close()
            domainEntry.Dispose()
            domainSearcher.Dispose()
        End Try
        Return distinguishedName
    End Function
    ''' <summary>
    ''' Resolves the name through a Domain-type DirectoryContext and returns the Path of the
    ''' domain's root entry. Failures from GetDomain propagate to the caller.
    ''' </summary>
    Private Shared Function FriendlyDomainToLdapDomain(ByVal friendlyDomainName As String) As String
        Dim ldapPath As String = Nothing
        Dim domainTypeObj As New DirectoryServices.ActiveDirectory.DirectoryContext(ActiveDirectory.DirectoryContextType.Domain, friendlyDomainName)
        Using domain As ActiveDirectory.Domain = ActiveDirectory.Domain.GetDomain(domainTypeObj), domainEntry As DirectoryEntry = domain.GetDirectoryEntry
            ldapPath = domainEntry.Path
        End Using
        Return ldapPath
    End Function


End Class
End Namespace
