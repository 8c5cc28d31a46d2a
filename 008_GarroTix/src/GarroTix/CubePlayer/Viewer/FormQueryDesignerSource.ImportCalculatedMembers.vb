' Imports calculated members and calculated measures that were saved as XML files in a master
' catalog folder, and passes them to the matching editor dialog for the user to confirm. Each
' import lets the user pick one file under the catalog folder and loads it into a
' CubePlayerXmlDocument. It reads the root element's children into local strings and builds a
' DialogCalculatedMemberEditor or DialogCalculatedMeasureEditor from them. The server, database
' and cube named in the file are compared case-insensitively with those of the target hierarchy or
' measure group, and on a mismatch ServerDBCube asks the user whether to go on. A created object
' is returned only when the editor reports DialogOk, and every other path returns Nothing.
Imports GarroTix.Designers
Imports GarroTix.Dialogs
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.IO
Imports System.Windows.Forms
Imports GarroTix.Utility
Imports System.XML
Imports Microsoft.VisualBasic
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports Garrotix.Orion.Core


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    Implements Utility.Documents.ISavableDocument


#Region " Import/Export Elements from/to Master Catalog "

#Region " Import/Export Local Calculated Member "

    ' Does not include an oXLTemplateFile.Execute

    Private Function ImportLocalCalculatedMember(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, _
    ByRef MyLocation As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember

        Dim strMDX As String = "", sFileName As String = ""
        Dim oDialogXXX As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberEditor = Nothing

        Dim strLevel As String = ""
        Dim oIXXX As OpenFileDialog
        Dim oLocalCalculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = Nothing
        Dim strParentMember As String = ""

        Dim oMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing

        Dim strDisplayName As String = ""
        Dim strServerNetworkName As String
        Dim strDatabaseName As String
        Dim strCubeName As String

        ' The catalog dialog is opened for local calculated members. On OK its ItemFolder is
        ' written into the ByRef MyLocation, so the caller also sees the chosen folder. On Cancel
        ' the method returns Nothing at once. Any other result falls through with MyLocation as
        ' passed in.
        Dim oDialogImportFromMasterCatalog As New DialogImportFromMasterCatalog(CatalogItemTypeEnum.LocalCalculatedMember)

        Select Case oDialogImportFromMasterCatalog.ShowDialog()

            Case DialogResult.OK
                Dim iIndex As Integer = 0
                MyLocation = oDialogImportFromMasterCatalog.ItemFolder

            Case DialogResult.Cancel
                oDialogImportFromMasterCatalog.Dispose()
                Return Nothing

        End Select

        oDialogImportFromMasterCatalog.Dispose()

        Try

            ' A missing or empty folder ends the import before any file dialog opens, returning
            ' the still-Nothing member.
            If MyLocation Is Nothing Then
                Return oLocalCalculatedMember
            End If

            If MyLocation = "" Then
                Return oLocalCalculatedMember
            End If

            ' The file dialog allows one file with the .member-cfg extension and starts in the
            ' catalog folder. If the user closes it without OK, sFileName stays "" and the check
            ' below returns Nothing.
            oIXXX = New OpenFileDialog
            oIXXX.Filter = "Local Calculated Member (.member-cfg)|*.member-cfg"
            oIXXX.Multiselect = False
            oIXXX.InitialDirectory = MyLocation

            If oIXXX.ShowDialog(Me) = DialogResult.OK Then
                sFileName = oIXXX.FileName
            End If

            If sFileName = "" Then
                Return oLocalCalculatedMember
            End If

            Try
                Dim oCalculationsError As VirtualErrorInfoBase = Nothing

                Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                ' Read the physical file into the variable sRawXMLOfCubePlayerObject
                Dim sRawXMLOfCubePlayerObject As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(sFileName, oCalculationsError)

                ' ReadFile's text is the only thing checked here. Empty text is treated as
                ' unreadable: the user is shown a message naming the file and the method returns
                ' Nothing.
                If sRawXMLOfCubePlayerObject = "" Then
                    Ostalo.Msg(Me, Nothing, Ostalo.MsgType.LocalizationCannotReadThisFileS, sFileName)
                    Return Nothing
                End If

                ' Load the variable sRawXMLOfCubePlayerObject into the XML Document
                Dim oXMLDoc As New CubePlayerXmlDocument
                ' Clearing XmlResolver stops LoadXml from resolving external resources such as
                ' DTDs or external entities named in the file.
                oXMLDoc.XmlResolver = Nothing
                oXMLDoc.LoadXml(sRawXMLOfCubePlayerObject)

                ' GetElementsByTagName searches the whole document in document order, so the first
                ' element named Member is used even when it is not the document root.
                Dim oRoot As System.Xml.XmlNodeList = oXMLDoc.GetElementsByTagName("Member")

                ' Each structural check (no Member element, wrong name, no children) returns
                ' Nothing without a message to the user.
                If oRoot.Count <= 0 Then
                    Return Nothing
                End If

                Dim oMasterNode As System.Xml.XmlNode = oRoot.Item(0)

                If oMasterNode.Name <> "Member" Then
                    Return Nothing
                End If

                If oMasterNode.ChildNodes.Count <= 0 Then
                    Return Nothing
                End If

                Dim oServerNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Server")
                Dim oDatabaseNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Database")
                Dim oCubeNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Cube")
                strServerNetworkName = ""
                strDatabaseName = ""
                strCubeName = ""

                ' Each child node is cast to XmlElement. A comment or text node directly under
                ' Member would raise an InvalidCastException, which the inner Catch reports in a
                ' message box. Elements with names not listed below are ignored.
                For Each oElement As System.Xml.XmlElement In oMasterNode.ChildNodes

                    Select Case oElement.Name
                        Case "DisplayName"
                            ' DisplayName, LevelUniqueName, ParentMember and MdxCommand are read
                            ' through ReadXmlCDataSection. Server, Database and Cube use plain
                            ' InnerText instead.
                            strDisplayName = ReadXmlCDataSection(oElement)
                        Case "Server"
                            ' The value is taken from SelectSingleNode rather than from oElement.
                            ' If the file has two Server elements, both iterations read the first
                            ' one, and the same holds for Database and Cube.
                            oServerNode = oMasterNode.SelectSingleNode("Server")
                            strServerNetworkName = oServerNode.InnerText
                        Case "Database"
                            oDatabaseNode = oMasterNode.SelectSingleNode("Database")
                            strDatabaseName = oDatabaseNode.InnerText
                        Case "Cube"
                            oCubeNode = oMasterNode.SelectSingleNode("Cube")
                            strCubeName = oCubeNode.InnerText
                        Case "Dimension"
                            'does not import dimension anymore
                        Case "Hierarchy"
                            'does not import hierarchy anymore
                        Case "LevelUniqueName"
                            strLevel = ReadXmlCDataSection(oElement)
                        Case "ParentMember"
                            strParentMember = ReadXmlCDataSection(oElement)
                        Case "MdxCommand"
                            strMDX = ReadXmlCDataSection(oElement)
                        Case "Comments"
                            'does not import Comments
                    End Select

                Next oElement

                ' The parent member is resolved only through a level. If LevelUniqueName is
                ' absent, or ItemByUniqueName finds no level, oMember stays Nothing and the editor
                ' is built without a parent member.
                If strLevel <> "" Then
                    oLevel = MyHeirarchy.Levels.ItemByUniqueName(strLevel)
                End If

                If Not oLevel Is Nothing Then
                    oMember = oLevel.MemberFromUniqueName(strParentMember, True, Nothing)
                End If


                ' InnerOuterNameCheck receives the name stored inside the file, the file path and
                ' the extension, and its result replaces the display name passed to the editor.
                strDisplayName = InnerOuterNameCheck(strDisplayName, sFileName, ".member-cfg")

                oDialogXXX = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMemberEditor(MyHeirarchy, oMember, strDisplayName, strMDX)

                ' The editor receives the form's image lists before InitialiseControlState is
                ' called. The measure import uses the same sequence.
                oDialogXXX.ImageList16 = Me.ImageList16
                oDialogXXX.ImageList16Olap = Me.ImageList16Olap
                oDialogXXX.InitialiseControlState()


                Dim strFileNameServerNetworkName As String = ""
                Dim strFileNameDatabaseName As String = ""
                Dim strFileNameCubeNnme As String = ""

                ' The file-side names are copied into separate variables so the comparison below
                ' always works on non-Nothing strings.
                If Not strServerNetworkName Is Nothing Then
                    strFileNameServerNetworkName = strServerNetworkName
                End If

                If Not strDatabaseName Is Nothing Then
                    strFileNameDatabaseName = strDatabaseName
                End If

                If Not strCubeName Is Nothing Then
                    strFileNameCubeNnme = strCubeName
                End If

                ' Current
                Dim strServerNetworkName_Current As String = ""
                Dim strDatabaseName_Current As String = ""
                Dim strCubeName_Current As String = ""

                ' When MyHeirarchy is Nothing, the current names stay "". A file whose Server,
                ' Database and Cube are all empty then counts as a match.
                If Not MyHeirarchy Is Nothing Then

                    strServerNetworkName_Current = MyHeirarchy.Server.NetworkName
                    strDatabaseName_Current = MyHeirarchy.Database.Name
                    strCubeName_Current = MyHeirarchy.Cube.Name

                End If

                ' If not on current db.cube then ask whether you want to load data for that cube.

                If Not (strFileNameServerNetworkName.ToLower = strServerNetworkName_Current.ToLower _
                    AndAlso strFileNameDatabaseName.ToLower = strDatabaseName_Current.ToLower _
                    AndAlso strFileNameCubeNnme.ToLower = strCubeName_Current.ToLower) Then

                    ' This branch runs when any of the three names differ after ToLower. For
                    ' example, file "OLAP1"/"Sales"/"Budget" against current
                    ' "olap1"/"sales"/"Actual" differs only in the cube, so ServerDBCube is shown
                    ' with both sets of names.
                    Dim oAnswer As System.Windows.Forms.DialogResult = ServerDBCube( _
                        strFileNameServerNetworkName, _
                        strFileNameDatabaseName, _
                        strFileNameCubeNnme, _
                        strServerNetworkName_Current, _
                        strDatabaseName_Current, _
                        strCubeName_Current)

                    ' Only Yes and No are handled. Any other answer leaves the editor to the
                    ' Finally block, and the method returns Nothing.
                    Select Case oAnswer
                        Case DialogResult.Yes
                            Dim oNewLocalCalculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember
                            Dim bEnteredNameAlreadyExists As Boolean = False
                            ' Every existing local calculated member of the hierarchy is compared
                            ' with the display name, and the warning appears once for each match.
                            For Each oNewLocalCalculatedMember In MyHeirarchy.LocalCalculatedMembers
                                If oNewLocalCalculatedMember.Name = strDisplayName Then
                                    bEnteredNameAlreadyExists = True
                                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00053_ELEMENT_EXISTS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                End If
                            Next oNewLocalCalculatedMember
                            ' if entered name does not already exist then proceed 
                            If bEnteredNameAlreadyExists = True Then
                                ' On a name clash the editor is shown, so the user can change the
                                ' name before saving.
                                oDialogXXX.ShowDialog()

                            Else 'bEnteredNameAlreadyExists = False
                                ' With no clash, the editor's save handler is called directly with
                                ' a Nothing sender and empty arguments, so the member is saved
                                ' without the editor window being shown. The result is then read
                                ' from DialogOk, as after ShowDialog.
                                oDialogXXX.OnTSButtonSave((Nothing), EventArgs.Empty)

                            End If

                            If Not oDialogXXX Is Nothing Then
                                If oDialogXXX.DialogOk Then
                                    oLocalCalculatedMember = oDialogXXX.LocalCalculatedMember
                                End If

                                ' Close, Dispose and setting the variable to Nothing happen
                                ' together, so the Finally block finds Nothing and does not
                                ' dispose the editor a second time.
                                oDialogXXX.Close()
                                oDialogXXX.Dispose()
                                oDialogXXX = Nothing

                            End If

                        ' No discards the editor without opening it, and oLocalCalculatedMember
                        ' stays Nothing.
                        Case DialogResult.No
                            oDialogXXX.Close()
                            oDialogXXX.Dispose()
                            oDialogXXX = Nothing
                    End Select
                Else
                    ' don't ask whether to load data for this db.cube since the cube that's currently called is the same as the one associated with the xml file.
                    oDialogXXX.ShowDialog()

                    ' When the file's server, database and cube match the current ones, the editor
                    ' is always shown, and nothing checks for an existing member with the same
                    ' name.
                    If Not oDialogXXX Is Nothing Then
                        If oDialogXXX.DialogOk Then
                            oLocalCalculatedMember = oDialogXXX.LocalCalculatedMember
                        End If

                        oDialogXXX.Close()
                        oDialogXXX.Dispose()
                        oDialogXXX = Nothing

                    End If

                End If

            Catch ex As Exception
                ' Errors while reading, parsing or editing are shown to the user with their
                ' message text, and the method returns Nothing. The Finally block still runs
                ' afterwards.
                System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            Finally
                ' Disposes the editor on every path that left it set: an exception, or a
                ' ServerDBCube answer other than Yes or No.
                If Not oDialogXXX Is Nothing Then
                    oDialogXXX.Dispose()
                    oDialogXXX = Nothing
                End If
            End Try

        Catch ex As Exception

        End Try

        ' Nothing unless an editor reported DialogOk. Exceptions thrown before the inner Try are
        ' swallowed by the outer Catch and also end here.
        Return oLocalCalculatedMember

    End Function

#End Region

#Region " Import/Export Local Calculated Measure 1.x"
    ' Does not include an oXLTemplateFile.Execute

    Private Function ImportLocalCalculatedMeasure1x(ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup, _
    ByRef MyLocation As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        ' Follows the member import, with these differences. No catalog dialog is opened, so
        ' MyLocation must already hold the folder. The root element is Measure. There is no level
        ' or parent member. On a server, database or cube mismatch, Yes always opens the editor,
        ' with no duplicate-name check.
        Dim sFileName As String = ""
        Dim strMDX As String = ""
        Dim oDialogXXX As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor = Nothing
        Dim oLocalCalculatedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        oLocalCalculatedMeasure = Nothing

        Dim oIXXX As OpenFileDialog
        Dim strDisplayName As String = ""
        Dim strServerNetworkName As String
        Dim strDatabaseName As String
        Dim strCubeName As String


        Try
            ' A missing or empty folder returns Nothing before the file dialog opens.
            If MyLocation Is Nothing Then
                Return oLocalCalculatedMeasure
            End If

            If MyLocation = "" Then
                Return oLocalCalculatedMeasure
            End If

            oIXXX = New OpenFileDialog
            ' Only .measure-cfg files are offered, one at a time. Leaving the dialog without OK
            ' keeps sFileName empty.
            oIXXX.Filter = "Local Calculated Measure (.measure-cfg)|*.measure-cfg"
            oIXXX.Multiselect = False
            oIXXX.InitialDirectory = MyLocation

            If oIXXX.ShowDialog(Me) = DialogResult.OK Then
                sFileName = oIXXX.FileName
            End If

            If sFileName = "" Then
                Return oLocalCalculatedMeasure
            End If

            Try

                Dim oCalculationsError As VirtualErrorInfoBase = Nothing

                Dim oLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                ' Empty text from ReadFile is reported as an unreadable file, and the method
                ' returns Nothing.
                Dim sRawXMLOfCubePlayerObject As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(sFileName, oCalculationsError)
                If sRawXMLOfCubePlayerObject = "" Then
                    Ostalo.Msg(Me, Nothing, Ostalo.MsgType.LocalizationCannotReadThisFileS, sFileName)
                    Return Nothing
                End If

                Dim oXMLDoc As New CubePlayerXmlDocument
                oXMLDoc.XmlResolver = Nothing
                oXMLDoc.LoadXml(sRawXMLOfCubePlayerObject)

                ' The first Measure element anywhere in the document is used. A missing element, a
                ' wrong name or no children each return Nothing silently.
                Dim oRoot As System.Xml.XmlNodeList = oXMLDoc.GetElementsByTagName("Measure")

                If oRoot.Count <= 0 Then
                    Return Nothing
                End If

                Dim oMasterNode As System.Xml.XmlNode = oRoot.Item(0)

                If oMasterNode.Name <> "Measure" Then
                    Return Nothing
                End If

                If oMasterNode.ChildNodes.Count <= 0 Then
                    Return Nothing
                End If

                Dim oServerNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Server")
                Dim oDatabaseNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Database")
                Dim oCubeNode As System.Xml.XmlNode = oMasterNode.SelectSingleNode("Cube")
                strServerNetworkName = ""
                strDatabaseName = ""
                strCubeName = ""


                ' Only DisplayName, Server, Database, Cube and MdxCommand are read. A non-element
                ' child node raises an InvalidCastException, which the inner Catch reports.
                For Each oElement As System.Xml.XmlElement In oMasterNode.ChildNodes

                    Select Case oElement.Name
                        Case "DisplayName"
                            strDisplayName = ReadXmlCDataSection(oElement)
                        Case "Server"
                            oServerNode = oMasterNode.SelectSingleNode("Server")
                            strServerNetworkName = oServerNode.InnerText
                        Case "Database"
                            oDatabaseNode = oMasterNode.SelectSingleNode("Database")
                            strDatabaseName = oDatabaseNode.InnerText
                        Case "Cube"
                            oCubeNode = oMasterNode.SelectSingleNode("Cube")
                            strCubeName = oCubeNode.InnerText
                        Case "MdxCommand"
                            strMDX = ReadXmlCDataSection(oElement)
                        Case "Comments"
                            'does not import comments
                    End Select

                Next oElement

                ' The display name is passed through InnerOuterNameCheck with the measure
                ' extension before the editor is built.
                strDisplayName = InnerOuterNameCheck(strDisplayName, sFileName, ".measure-cfg")

                ' The measure editor is built from the measure group, the display name and the MDX
                ' alone. No parent member or level is involved.
                oDialogXXX = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor(MyMeasureGroup, strDisplayName, strMDX)

                oDialogXXX.ImageList16 = Me.ImageList16
                oDialogXXX.ImageList16Olap = Me.ImageList16Olap
                oDialogXXX.InitialiseControlState()

                Dim strFileNameServerNetworkName As String = ""
                Dim strFileNameDatabaseName As String = ""
                Dim strFileNameCubeNnme As String = ""

                If Not strServerNetworkName Is Nothing Then
                    strFileNameServerNetworkName = strServerNetworkName
                End If

                If Not strDatabaseName Is Nothing Then
                    strFileNameDatabaseName = strDatabaseName
                End If

                If Not strCubeName Is Nothing Then
                    strFileNameCubeNnme = strCubeName
                End If

                Dim strServerNetworkName_Current As String = ""
                Dim strDatabaseName_Current As String = ""
                Dim strCubeName_Current As String = ""

                ' With no measure group, the current names stay "", so only a file with empty
                ' Server, Database and Cube elements counts as a match.
                If Not MyMeasureGroup Is Nothing Then

                    strServerNetworkName_Current = MyMeasureGroup.Server.NetworkName
                    strDatabaseName_Current = MyMeasureGroup.Database.Name
                    strCubeName_Current = MyMeasureGroup.Cube.Name

                End If


                ' if not the same then do this
                If Not (strFileNameServerNetworkName.ToLower = strServerNetworkName_Current.ToLower _
                    AndAlso strFileNameDatabaseName.ToLower = strDatabaseName_Current.ToLower _
                    AndAlso strFileNameCubeNnme.ToLower = strCubeName_Current.ToLower) Then

                    ' Reached when at least one of server, database or cube differs after
                    ' lower-casing both sides, e.g. "Sales" against "SALES" matches but "Sales"
                    ' against "Sales2" does not.
                    Dim oAnswer As System.Windows.Forms.DialogResult = ServerDBCube( _
                        strFileNameServerNetworkName, _
                        strFileNameDatabaseName, _
                        strFileNameCubeNnme, _
                        strServerNetworkName_Current, _
                        strDatabaseName_Current, _
                        strCubeName_Current)

                    Select Case oAnswer
                        Case DialogResult.Yes
                            ' Yes opens the editor. The measure is returned only if the user
                            ' confirms it there.
                            oDialogXXX.ShowDialog()

                            If Not oDialogXXX Is Nothing Then
                                If oDialogXXX.DialogOk Then
                                    oLocalCalculatedMeasure = oDialogXXX.Measure
                                End If

                                oDialogXXX.Close()
                                oDialogXXX.Dispose()
                                oDialogXXX = Nothing

                            End If

                        ' No disposes the editor unseen, and the method returns Nothing.
                        Case DialogResult.No
                            oDialogXXX.Close()
                            oDialogXXX.Dispose()
                            oDialogXXX = Nothing
                    End Select
                Else
                    ' Matching server, database and cube skip the question and open the editor
                    ' directly.
                    oDialogXXX.ShowDialog()

                    If Not oDialogXXX Is Nothing Then
                        If oDialogXXX.DialogOk Then
                            oLocalCalculatedMeasure = oDialogXXX.Measure
                        End If

                        oDialogXXX.Close()
                        oDialogXXX.Dispose()
                        oDialogXXX = Nothing

                    End If

                End If

            Catch ex As Exception
                ' Any failure during reading, parsing or editing is shown in a message box, and
                ' Nothing is returned.
                System.Windows.Forms.MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            Finally
                ' Covers every path that left the editor set, including an exception or a
                ' ServerDBCube answer other than Yes or No.
                If Not oDialogXXX Is Nothing Then
                    oDialogXXX.Dispose()
                    oDialogXXX = Nothing
                End If
            End Try

        Catch ex As Exception

        End Try

        ' Holds the editor's Measure only after DialogOk. Exceptions before the inner Try are
        ' swallowed by the outer Catch and leave it Nothing.
        Return oLocalCalculatedMeasure

    End Function

#End Region


#End Region

End Class

End Namespace
