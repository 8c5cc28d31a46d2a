' Keeps a list of registered cube connections and an XML document of RegisteredConnection elements
' in step, saving that document to mvarConnectionFileName after each change. RegisterConnection
' appends a new element and list entry, UnRegisterConnection removes both, and the two rename
' methods rewrite the name, server, database and cube of a match. Each of these finds entries by
' display name compared in upper case, and each saves the file before it touches the list or the
' connection object. mvarConnections and mvarConnectionsNode must be set, or these methods return
' False. The other members build connection-string fragments for HTTP credentials and for the
' locale from application settings, and write a set or a measure to a standalone XML file.
Imports GarroTix.Utility

Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Threading

Imports Connection = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection

Partial Public Class Client


#Region " Private Variables "
#End Region
#Region " Public Methods "

    ''' <summary>
    ''' Returns True only when the connection is new by name, has a server, database and cube, and
    ''' its element was saved to the file. MyErrorInfo is set only for a duplicate name or a caught
    ''' exception, so a False return from the null or empty checks leaves MyErrorInfo as the caller
    ''' passed it.
    ''' </summary>
    Public Function RegisterConnection(ByRef MyConnection As Connection, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        If mvarConnections Is Nothing Then Return False
        If mvarConnectionsNode Is Nothing Then Return False
        ' DisplayName is checked for Nothing here, before the duplicate loop, because the loop
        ' calls ToUpper on it; the other required fields are only checked after the loop.
        If MyConnection.DisplayName Is Nothing Then Return False

        If mvarConnections.Count > 0 Then
            For Each singleConnection As Connection In mvarConnections
                ' Names compare in upper case, so registering "Sales" while "SALES" is listed is
                ' refused with error number 65535.
                If singleConnection.DisplayName.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                    MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Other, _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, 65535, _
                    "Connection by this name already exists.", _
                    "GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client", _
                    "Class:  GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client" & vbNewLine & _
                    "Function: RegisterConnection()")
                    Return False
                End If
            Next
        End If

        If MyConnection.ServerName Is Nothing Then Return False
        If MyConnection.DatabaseName Is Nothing Then Return False
        If MyConnection.CubeName Is Nothing Then Return False
        ' An empty display name gets past the duplicate loop unless a listed name is also empty,
        ' and is refused here.
        If MyConnection.DisplayName.Length <= 0 Then Return False
        If MyConnection.ServerName.Length <= 0 Then Return False
        If MyConnection.DatabaseName.Length <= 0 Then Return False
        If MyConnection.CubeName.Length <= 0 Then Return False

        ' Declared outside the Try so the Catch can tell whether the element was already attached.
        Dim mvarFormulaNode As Xml.XmlElement = Nothing
        Try
            mvarFormulaNode = mvarConnectionDocument.CreateElement("RegisteredConnection")
            ' The element is attached to the connections node before its children are built; if
            ' any later step throws, the Catch detaches it again.
            mvarConnectionsNode.AppendChild(mvarFormulaNode)
            'Display Name
            Dim mvarDn As Xml.XmlElement = mvarConnectionDocument.CreateElement("DisplayName")
            mvarDn.InnerText = MyConnection.DisplayName
            mvarFormulaNode.AppendChild(mvarDn)
            'Domain Name
            Dim mvarDomainName As Xml.XmlElement = mvarConnectionDocument.CreateElement("DomainName")
            mvarDomainName.InnerText = MyConnection.DomainName
            mvarFormulaNode.AppendChild(mvarDomainName)
            'Server Name
            Dim mvarSn As Xml.XmlElement = mvarConnectionDocument.CreateElement("ServerName")
            mvarSn.InnerText = MyConnection.ServerName
            mvarFormulaNode.AppendChild(mvarSn)
            'Instance Name
            Dim mvarIn As Xml.XmlElement = mvarConnectionDocument.CreateElement("InstanceName")
            mvarIn.InnerText = MyConnection.InstanceName
            mvarFormulaNode.AppendChild(mvarIn)
            'Datasource info
            Dim mvarDsi As Xml.XmlElement = mvarConnectionDocument.CreateElement("datasourceinfo")
            mvarDsi.InnerText = MyConnection.DataSourceInfo
            mvarFormulaNode.AppendChild(mvarDsi)
            'Database Name
            Dim mvarDn2 As Xml.XmlElement = mvarConnectionDocument.CreateElement("DatabaseName")
            mvarDn2.InnerText = MyConnection.DatabaseName
            mvarFormulaNode.AppendChild(mvarDn2)
            'Cube Name
            Dim mvarCn As Xml.XmlElement = mvarConnectionDocument.CreateElement("CubeName")
            mvarCn.InnerText = MyConnection.CubeName
            mvarFormulaNode.AppendChild(mvarCn)
            'User Name
            Dim mvarUn As Xml.XmlElement = mvarConnectionDocument.CreateElement("UserName")
            mvarUn.InnerText = MyConnection.UserName
            mvarFormulaNode.AppendChild(mvarUn)
            'Password, protected for the current user (read back in Connections)
            Dim mvarPwd As Xml.XmlElement = mvarConnectionDocument.CreateElement("Password")
            ' The password is encrypted with Windows DPAPI in the current-user scope and stored as
            ' Base64, so only the same Windows user can decrypt it; a Nothing or empty password
            ' leaves the element empty.
            If Not String.IsNullOrEmpty(MyConnection.Password) Then mvarPwd.InnerText = Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(MyConnection.Password), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
            mvarFormulaNode.AppendChild(mvarPwd)
            'Registration Date
            Dim mvarRd As Xml.XmlElement = mvarConnectionDocument.CreateElement("RegistrationDate")
            ' XmlConvert in local mode writes the date with the machine's UTC offset.
            mvarRd.InnerXml = Xml.XmlConvert.ToString(MyConnection.RegistrationDate, Xml.XmlDateTimeSerializationMode.Local)
            mvarFormulaNode.AppendChild(mvarRd)
            ' Saving comes before adding to the list, so a failed save, such as one to a read-only
            ' file, never leaves a listed connection that the file lacks.
            mvarConnectionDocument.Save(mvarConnectionFileName)
            mvarConnections.Add(MyConnection)
            Return True
        Catch ex As Exception
            ' The element is removed only if it is still under the connections node, which keeps
            ' the in-memory document equal to the last saved file.
            If mvarFormulaNode IsNot Nothing AndAlso mvarFormulaNode.ParentNode Is mvarConnectionsNode Then
                mvarConnectionsNode.RemoveChild(mvarFormulaNode)
            End If
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
            GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Config, _
            GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, _
            ex, Me.GetType.FullName)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes the connection whose display name matches in upper case from the document and from
    ''' the list. A name not in the list, or not found among the XML elements, counts as already
    ''' unregistered and returns True without saving.
    ''' </summary>
    Public Function UnRegisterConnection(ByRef MyConnection As Connection, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean
        If mvarConnections Is Nothing Then Return False
        If mvarConnectionsNode Is Nothing Then Return False

        Dim mvarNode As Xml.XmlNode = Nothing

        Dim mvarConnectionExists As Boolean = False

        If mvarConnections.Count > 0 Then
            For Each singleConnection As Connection In mvarConnections
                ' This first pass checks only the list, so an element present in the file but
                ' absent from the list is left alone.
                If singleConnection.DisplayName.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                    mvarConnectionExists = True
                    Exit For
                End If
            Next
        End If

        If Not mvarConnectionExists Then Return True
        Try

            ' The flag is reused for the second pass, which looks for the matching element in the
            ' XML.
            mvarConnectionExists = False
            For Each mvarNode In mvarConnectionsNode.ChildNodes
                If mvarNode.Name = "RegisteredConnection" Then
                    If mvarNode.ChildNodes.Count > 0 Then
                        Dim mvarConnectionNameString As String = ""
                        For Each nameNode As Xml.XmlNode In mvarNode.ChildNodes
                            Select Case nameNode.Name
                                Case "DisplayName"
                                    ' ChildNodes(0) is Nothing when the DisplayName element has no
                                    ' text child; the name then stays empty and matches only an
                                    ' empty target.
                                    If Not nameNode.ChildNodes(0) Is Nothing Then
                                        mvarConnectionNameString = nameNode.ChildNodes(0).Value
                                    End If
                                    If mvarConnectionNameString.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                                        mvarConnectionExists = True
                                        ' This Exit For leaves only the inner loop over the
                                        ' fields; the check below leaves the outer loop, so
                                        ' mvarNode stays on the matched element.
                                        Exit For
                                    End If
                            End Select
                        Next
                    End If
                End If
                If mvarConnectionExists Then
                    Exit For
                End If
            Next

            If Not mvarConnectionExists Then Return True
            If mvarNode Is Nothing Then Return True
            ' The element is removed and the file saved before the list entry is removed.
            mvarConnectionsNode.RemoveChild(mvarNode)
            mvarConnectionDocument.Save(mvarConnectionFileName)
            mvarConnections.Remove(MyConnection)
            Return True
        Catch ex As Exception
            ' If RemoveChild worked but Save threw, the detached element has no parent and is
            ' appended back; it lands at the end of the child list, not at its old position.
            If mvarNode IsNot Nothing AndAlso mvarNode.ParentNode Is Nothing Then
                mvarConnectionsNode.AppendChild(mvarNode)
            End If
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
            GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Config, _
            GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, _
            ex, Me.GetType.FullName)
        End Try
        ' Reached only after the Catch has run.
        Return False

    End Function
    ''' <summary>
    ''' Each empty optional argument keeps the connection's current value: with MyNewName "Sales2"
    ''' and NewServerName "SRV2", only the display name and the server change, while the database
    ''' and cube stay as they were. The match is looked up by MyConnection's current display name,
    ''' first in the list and then among the XML elements.
    ''' </summary>
    Public Function RenameConnection(ByRef MyConnection As Connection, ByVal MyNewName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, _
    Optional ByVal NewServerName As String = "", _
    Optional ByVal NewDBName As String = "", _
    Optional ByVal NewCubeName As String = "") As Boolean

        Dim mvarBackupNode As Xml.XmlNode = Nothing
        Dim newDisplayName As String = MyConnection.DisplayName
        Dim targetServerName As String = MyConnection.ServerName
        Dim targetDBName As String = MyConnection.DatabaseName
        Dim targetCubeName As String = MyConnection.CubeName

        If Not String.IsNullOrEmpty(MyNewName) Then
            newDisplayName = MyNewName
        End If

        If Not String.IsNullOrEmpty(NewServerName) Then
            targetServerName = NewServerName
        End If
        If Not String.IsNullOrEmpty(NewDBName) Then
            targetDBName = NewDBName
        End If
        If Not String.IsNullOrEmpty(NewCubeName) Then
            targetCubeName = NewCubeName
        End If

        ' These guards come after the target values are worked out, so MyConnection's properties
        ' are read even when the method then returns False.
        If mvarConnections Is Nothing Then Return False
        If mvarConnections.Count <= 0 Then Return False

        If mvarConnectionsNode Is Nothing Then Return False

        Dim mvarNode As Xml.XmlNode = Nothing
        Dim mvarNameNode As Xml.XmlNode = Nothing

        For Each singleConnection As Connection In mvarConnections
            ' Only the first list entry with a matching name is handled; the Exit For after the
            ' Try ends the search whether or not the rename worked.
            If singleConnection.DisplayName.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                Try
                    Dim mvarConnectionsFound As Boolean = False
                    For Each mvarNode In mvarConnectionsNode.ChildNodes
                        If mvarNode.Name.Equals("RegisteredConnection") AndAlso mvarNode.ChildNodes.Count > 0 Then
                            For Each mvarNameNode In mvarNode.ChildNodes
                                Select Case mvarNameNode.Name
                                    Case "DisplayName"
                                        ' Elements whose display name is missing or empty are
                                        ' skipped in the search.
                                        If Not mvarNameNode.ChildNodes(0) Is Nothing AndAlso Not String.IsNullOrEmpty(mvarNameNode.ChildNodes(0).Value) Then
                                            If mvarNameNode.ChildNodes(0).Value.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                                                mvarConnectionsFound = True
                                                Exit For
                                            End If
                                        End If
                                End Select
                            Next
                            ' Leaves the outer element loop with mvarNode on the match; the inner
                            ' Exit For alone would let the loop move on to the next element.
                            If mvarConnectionsFound Then Exit For
                        End If
                    Next
                    If Not mvarConnectionsFound Then Return False
                    If mvarNode Is Nothing Then Return False

                    ' This deep clone, taken before any edit, is what the Catch puts back if an
                    ' edit or the save throws.
                    mvarBackupNode = mvarNode.CloneNode(True)
                    mvarConnectionsFound = False
                    ' Only the text child of each field is rewritten, so a field element with no
                    ' text child is left without a value; DomainName, InstanceName,
                    ' datasourceinfo, UserName, Password and RegistrationDate are not touched.
                    For Each mvarNameNode In mvarNode.ChildNodes
                        Select Case mvarNameNode.Name
                            Case "DisplayName"
                                If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                    mvarNameNode.ChildNodes(0).Value = newDisplayName
                                    mvarConnectionsFound = True
                                End If
                            Case "ServerName"
                                If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                    mvarNameNode.ChildNodes(0).Value = targetServerName
                                    mvarConnectionsFound = True
                                End If
                            Case "DatabaseName"
                                If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                    mvarNameNode.ChildNodes(0).Value = targetDBName
                                    mvarConnectionsFound = True
                                End If
                            Case "CubeName"
                                If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                    mvarNameNode.ChildNodes(0).Value = targetCubeName
                                    mvarConnectionsFound = True
                                End If
                        End Select
                    Next
                    mvarConnectionDocument.Save(mvarConnectionFileName)
                    ' ChangeSettings runs only after a successful save, and it is called on the
                    ' list entry, which can be a different object from MyConnection that merely
                    ' shares its name.
                    singleConnection.ChangeSettings(newDisplayName, targetServerName, targetDBName, targetCubeName)

                    Return True
                Catch ex As Exception
                    If mvarBackupNode IsNot Nothing AndAlso mvarNode IsNot Nothing AndAlso mvarNode.ParentNode Is mvarConnectionsNode Then
                        ' ReplaceChild swaps the edited element for the clone, undoing partial
                        ' edits in memory.
                        mvarConnectionsNode.ReplaceChild(mvarBackupNode, mvarNode)
                    End If
                    MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Config, _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, _
                    ex, Me.GetType.FullName)
                End Try
                Exit For
            End If
        Next

        ' False when no list entry matches, no element matches, or an exception was caught.
        Return False

    End Function
    ''' <summary>
    ''' Works as RenameConnection, except that a ReplaceS, ReplaceDB or ReplaceC value of "*" keeps
    ''' that field's stored XML text as it is; any other value, the default empty string included,
    ''' lets the new value through. The display name is rewritten whenever its element has a text
    ''' child.
    ''' </summary>
    Public Function RenameChangeConnection(ByRef MyConnection As Connection, ByVal MyNewName As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, _
    Optional ByVal NewServerName As String = "", _
    Optional ByVal NewDBName As String = "", _
    Optional ByVal NewCubeName As String = "", _
    Optional ByVal ReplaceS As String = "", _
    Optional ByVal ReplaceDB As String = "", _
    Optional ByVal ReplaceC As String = "") As Boolean

        Dim mvarBackupNode As Xml.XmlNode = Nothing
        Dim newDisplayName As String = MyConnection.DisplayName
        Dim targetServerName As String = MyConnection.ServerName
        Dim targetDBName As String = MyConnection.DatabaseName
        Dim targetCubeName As String = MyConnection.CubeName

        If Not String.IsNullOrEmpty(MyNewName) Then
            newDisplayName = MyNewName
        End If

        If Not String.IsNullOrEmpty(NewServerName) Then
            targetServerName = NewServerName
        End If
        If Not String.IsNullOrEmpty(NewDBName) Then
            targetDBName = NewDBName
        End If
        If Not String.IsNullOrEmpty(NewCubeName) Then
            targetCubeName = NewCubeName
        End If

        If mvarConnections Is Nothing Then Return False
        If mvarConnections.Count <= 0 Then Return False

        If mvarConnectionsNode Is Nothing Then Return False

        Dim mvarNode As Xml.XmlNode = Nothing
        Dim mvarNameNode As Xml.XmlNode = Nothing

        For Each singleConnection As Connection In mvarConnections
            If singleConnection.DisplayName.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                Try
                    Dim mvarConnectionsFound As Boolean = False
                    For Each mvarNode In mvarConnectionsNode.ChildNodes
                        If mvarNode.Name.Equals("RegisteredConnection") AndAlso mvarNode.ChildNodes.Count > 0 Then
                            For Each mvarNameNode In mvarNode.ChildNodes
                                Select Case mvarNameNode.Name
                                    Case "DisplayName"
                                        If Not mvarNameNode.ChildNodes(0) Is Nothing AndAlso Not String.IsNullOrEmpty(mvarNameNode.ChildNodes(0).Value) Then
                                            If mvarNameNode.ChildNodes(0).Value.ToUpper.Equals(MyConnection.DisplayName.ToUpper) Then
                                                mvarConnectionsFound = True
                                                Exit For
                                            End If
                                        End If
                                End Select
                            Next
                            If mvarConnectionsFound Then Exit For
                        End If
                    Next
                    If Not mvarConnectionsFound Then Return False
                    If mvarNode Is Nothing Then Return False

                    mvarBackupNode = mvarNode.CloneNode(True)
                    mvarConnectionsFound = False
                    For Each mvarNameNode In mvarNode.ChildNodes
                        Select Case mvarNameNode.Name
                            Case "DisplayName"
                                If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                    mvarNameNode.ChildNodes(0).Value = newDisplayName
                                    mvarConnectionsFound = True
                                End If
                            Case "ServerName"
                                ' With ReplaceS "*" the file keeps the old server, yet
                                ' ChangeSettings below still receives targetServerName, so the
                                ' connection object and the file can then hold different servers;
                                ' the database and cube flags act the same way.
                                If Not ReplaceS = "*" Then
                                    If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                        mvarNameNode.ChildNodes(0).Value = targetServerName
                                        mvarConnectionsFound = True
                                    End If
                                End If
                            Case "DatabaseName"
                                If Not ReplaceDB = "*" Then
                                    If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                        mvarNameNode.ChildNodes(0).Value = targetDBName
                                        mvarConnectionsFound = True
                                    End If
                                End If
                            Case "CubeName"
                                If Not ReplaceC = "*" Then
                                    If Not mvarNameNode.ChildNodes(0) Is Nothing Then
                                        mvarNameNode.ChildNodes(0).Value = targetCubeName
                                        mvarConnectionsFound = True
                                    End If
                                End If
                        End Select
                    Next
                    mvarConnectionDocument.Save(mvarConnectionFileName)
                    ' Receives all four target values whatever the "*" flags were.
                    singleConnection.ChangeSettings(newDisplayName, targetServerName, targetDBName, targetCubeName)

                    Return True
                Catch ex As Exception
                    If mvarBackupNode IsNot Nothing AndAlso mvarNode IsNot Nothing AndAlso mvarNode.ParentNode Is mvarConnectionsNode Then
                        mvarConnectionsNode.ReplaceChild(mvarBackupNode, mvarNode)
                    End If
                    MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Config, _
                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, _
                    ex, Me.GetType.FullName)
                End Try
                ' Ends the search after the first name match, even when the Catch ran.
                Exit For
            End If
        Next

        Return False

    End Function

#End Region
#Region " Application Settings "

    ''' <summary>
    ''' An HTTP data source takes no Windows login (SSPI): it sends the server's stored user ID and
    ''' password instead, when they are set.
    ''' </summary>
    Public Function GetHttpCredentialsFragment(ByVal MyServer As Server) As String
        ' Without a user ID nothing is added; with one, both parts are added even if the password
        ' is empty, so UserID "u" and Pswd "p" give "User ID=u;Password=p;".
        If String.IsNullOrEmpty(MyServer.UserID) Then Return String.Empty
        Return "User ID=" & MyServer.UserID & ";Password=" & MyServer.Pswd & ";"
    End Function

    ''' <summary>
    ''' HasConfiguredLocale reads the saved setting rather than the property, so the culture
    ''' fallback in LocaleIdentifier never reaches the connection string: with no setting the
    ''' fragment is empty, and with the setting "1033" it is "LocaleIdentifier=1033;".
    ''' </summary>
    Public Function GetLocaleIdentifierFragment() As String
        If HasConfiguredLocale() Then
            Return "LocaleIdentifier=" & LocaleIdentifier & ";"
        Else
            Return String.Empty
        End If
    End Function

    Public Function HasConfiguredLocale() As Boolean
        ' This local hides the LocaleIdentifier property, so only the stored setting is tested.
        Dim LocaleIdentifier As String = String.Empty
        Try
            LocaleIdentifier = My.MySettings.Default.LocaleIdentifier
        Catch ex As Exception
            ' When reading the setting throws, the exception is passed to Ostalo.E and the locale
            ' counts as not configured.
            Ostalo.E(ex)
        End Try
        Return Not (String.IsNullOrEmpty(LocaleIdentifier))
    End Function

    ''' <summary>
    ''' Get returns the stored setting, or, when that is empty or cannot be read, the current thread
    ''' culture's LCID as a decimal string. Set writes and saves the setting at once, so storing an
    ''' empty value makes HasConfiguredLocale return False afterwards.
    ''' </summary>
    Public Property LocaleIdentifier() As String
        Get
            Dim RetVal As String = Nothing
            Try
                RetVal = My.MySettings.Default.LocaleIdentifier
            Catch ex As Exception
                Ostalo.E(ex)
            End Try
            If (String.IsNullOrEmpty(RetVal)) Then
                RetVal = Thread.CurrentThread.CurrentCulture.LCID.ToString()
            End If
            Return RetVal
        End Get
        Set(ByVal value As String)
            Try
                My.MySettings.Default.LocaleIdentifier = value
                My.MySettings.Default.Save()
            Catch ex As Exception
                Ostalo.E(ex)
            End Try
        End Set
    End Property

#End Region

#Region "Export CP Object"

    ''' <summary>
    ''' Writes a calculated set to MyItemFile as a standalone XML document with root Set, holding
    ''' the display name, server, data source info, database, cube, dimension, hierarchy, MDX
    ''' expression and comments, each as CDATA so the MDX text needs no escaping. Returns True once
    ''' the file is written; any exception, including one from a Nothing Server, Database, Cube,
    ''' Dimension or Heirarchy on MyObject, is passed to Ostalo.E and gives False.
    ''' </summary>
    Public Function ExportCPObject(ByRef MyObject As LocalCalculatedSet, ByVal MyItemName As String, ByVal MyItemFile As String, Optional ByVal MyComments As String = "") As Boolean
        Try
            Dim mXmlDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim xmlDec As Xml.XmlDeclaration = mXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim xmlSet As Xml.XmlElement = mXmlDoc.CreateElement("Set")
            CType(mXmlDoc, Xml.XmlNode).AppendChild(xmlSet)
            ' The declaration is inserted before the root once the root exists, which makes it the
            ' document's first node.
            CType(mXmlDoc, Xml.XmlNode).InsertBefore(xmlDec, xmlSet)
            Dim mXmlElement As Xml.XmlElement
            Dim mXmlCSection As Xml.XmlCDataSection

            mXmlElement = mXmlDoc.CreateElement("DisplayName")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyItemName)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Server")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Server.NetworkName)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("datasourceinfo")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Server.DataSourceInfo)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Database")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Database.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Cube")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Cube.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Dimension")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Dimension.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Hierarchy")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Heirarchy.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("MdxCommand")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Expression)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Comments")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyComments)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            Dim streamWriter As System.IO.StreamWriter
            Try

                ' The file is overwritten, not appended to. XmlDocument.Save on a TextWriter takes
                ' the declared encoding from the writer, so the "UTF-16" in the declaration is
                ' replaced by the writer's encoding.
                streamWriter = New System.IO.StreamWriter(MyItemFile, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                mXmlDoc.Save(streamWriter)
            Finally
                ' The writer is closed even when Save throws, releasing the file before the outer
                ' Catch runs.
                If streamWriter IsNot Nothing Then
                    streamWriter.Close()
                End If
            End Try

            Return True
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same layout as the set export, but the root is Measure, there are no Dimension or Hierarchy
    ''' elements, and MdxCommand holds the measure's MemberExpression.
    ''' </summary>
    Public Function ExportCPObject(ByRef MyObject As Measure, ByVal MyItemName As String, ByVal MyItemFile As String, Optional ByVal MyComments As String = "") As Boolean
        Try
            Dim mXmlDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
            Dim xmlDec As Xml.XmlDeclaration = mXmlDoc.CreateXmlDeclaration("1.0", "UTF-16", "")
            Dim xmlSet As Xml.XmlElement = mXmlDoc.CreateElement("Measure")
            CType(mXmlDoc, Xml.XmlNode).AppendChild(xmlSet)
            CType(mXmlDoc, Xml.XmlNode).InsertBefore(xmlDec, xmlSet)
            Dim mXmlElement As Xml.XmlElement
            Dim mXmlCSection As Xml.XmlCDataSection

            mXmlElement = mXmlDoc.CreateElement("DisplayName")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyItemName)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Server")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Server.NetworkName)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("datasourceinfo")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Server.DataSourceInfo)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Database")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Database.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Cube")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.Cube.Name)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("MdxCommand")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyObject.MemberExpression)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            mXmlElement = mXmlDoc.CreateElement("Comments")
            mXmlCSection = mXmlDoc.CreateCDataSection(MyComments)
            mXmlElement.AppendChild(mXmlCSection)
            xmlSet.AppendChild(mXmlElement)

            Dim streamWriter As System.IO.StreamWriter
            Try
                ' Overwrites MyItemFile with the cube-player encoding, as the set export does.
                streamWriter = New System.IO.StreamWriter(MyItemFile, False, Garrotix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                mXmlDoc.Save(streamWriter)
            Finally
                If streamWriter IsNot Nothing Then
                    streamWriter.Close()
                End If
            End Try

            Return True
        Catch ex As Exception
            Ostalo.E(ex)
        End Try
        Return False
    End Function

#End Region

End Class
