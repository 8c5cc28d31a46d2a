' Reports a display name and folder for the start page's backing file, and applies one of four
' fixed colour themes to the start page. The three properties build the registered-supernodes
' configuration path from the solution client's root folder and compare mvarFileName to it,
' ignoring case. For that file the name is the current user name and the location is the control
' panel directory; for any other existing file both come from its FileInfo, and any exception
' yields an empty string. Each theme method writes style strings into the CDATA of mvarHeaderNode
' and mvarBodyNode, restyles the tiles by type, calls the save and RecordChanges routines, then
' sends the same header and body strings to the visible panels and redraws. The XML and the live
' panels receive matching strings, so a theme change has to be made in both places.
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports C1.Win.C1Chart
Imports Cydalio.SuperLibrary

Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports C1.Win.C1FlexGrid

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class StartPage

#Region " Declaration Part "





    ''' <summary>
    ''' Returns the current user name when the backing file is the registered configuration file, or
    ''' the file's bare name otherwise. It returns an empty string when the file does not exist or
    ''' any step throws. For example, a mvarFileName of C:\Data\Sales.xml gives "Sales".
    ''' </summary>
    Public ReadOnly Property FullName() As String
        Get
            ' Starts empty, so a missing file or a caught exception returns "" and never Nothing.
            Dim vFullName As String = ""
            Dim vFileName As String = ""
            Try
                ' The comparison path is rebuilt on every read from the solution client's root
                ' folder, so it follows any change to that folder.
                vFileName = FormMain.MainForm.SolutionClient.RootFolder
                vFileName += "\"
                vFileName += REGISTERED_SUPERNODES_CONFIGURATION_FILENAME

                ' Both sides are upper-cased, so C:\ROOT\x and c:\root\X count as the same file.
                ' If mvarFileName is Nothing, ToUpper throws and the Catch returns "".
                If mvarFileName.ToUpper.Equals(vFileName.ToUpper) Then
                    vFullName = Environment.UserName
                Else
                    Dim aFileInfo As New FileInfo(mvarFileName)

                    If aFileInfo.Exists Then
                        ' FileInfo.Name is the file name with its extension. The Replace calls
                        ' remove directory text, both kinds of slash, and then the extension text.
                        ' For Sales.xml, Extension is ".xml" and the result is "Sales".
                        vFullName = Replace(aFileInfo.Name, aFileInfo.DirectoryName, "")
                        vFullName = Replace(vFullName, "\", "")
                        vFullName = Replace(vFullName, "/", "")
                        ' Replace removes every occurrence of the extension text and not only the
                        ' trailing one, so a name such as a.xml.xml also ends as "a".
                        vFullName = Replace(vFullName, aFileInfo.Extension, "")
                    End If
                End If
            Catch ex As Exception
                ' Every failure, including a missing solution client or root folder, is folded
                ' into an empty result. Callers cannot tell an error from a nonexistent file.
                vFullName = ""
            End Try
            Return vFullName
        End Get
    End Property

    ''' <summary>
    ''' Built by exactly the same steps as FullName, so both properties return the same string for
    ''' the same mvarFileName. A change to one derivation needs the same change in the other to keep
    ''' them equal.
    ''' </summary>
    Public ReadOnly Property ItemName() As String
        Get
            Dim vShortName As String = ""
            Dim vFileName As String = ""
            Try
                vFileName = FormMain.MainForm.SolutionClient.RootFolder
                vFileName += "\"
                vFileName += REGISTERED_SUPERNODES_CONFIGURATION_FILENAME

                ' Matches the registered configuration path case-insensitively, as in FullName. A
                ' Nothing mvarFileName throws here and is caught below.
                If mvarFileName.ToUpper.Equals(vFileName.ToUpper) Then
                    vShortName = Environment.UserName
                Else
                    Dim aFileInfo As New FileInfo(mvarFileName)

                    If aFileInfo.Exists Then
                        ' Strips directory text, slashes and the extension from the file name. For
                        ' example, C:\Data\Sales.xml gives "Sales".
                        vShortName = Replace(aFileInfo.Name, aFileInfo.DirectoryName, "")
                        vShortName = Replace(vShortName, "\", "")
                        vShortName = Replace(vShortName, "/", "")
                        vShortName = Replace(vShortName, aFileInfo.Extension, "")
                    End If
                End If
            Catch ex As Exception
                vShortName = ""
            End Try
            Return vShortName
        End Get
    End Property

    ''' <summary>
    ''' Returns the folder of the backing file. For the registered configuration file this is the
    ''' control panel directory, unless that directory is empty. For other files it is the file's
    ''' own directory, for example C:\Data for C:\Data\Sales.xml.
    ''' </summary>
    Public ReadOnly Property ItemLocation() As String
        Get
            Dim vLocation As String = ""
            Dim vFileName As String = ""
            Try
                vFileName = FormMain.MainForm.SolutionClient.RootFolder
                vFileName += "\"
                vFileName += REGISTERED_SUPERNODES_CONFIGURATION_FILENAME

                ' Uses the same case-insensitive test as FullName and ItemName, so all three
                ' properties agree on which branch a file takes.
                If mvarFileName.ToUpper.Equals(vFileName.ToUpper) Then
                    ' An empty ControlPanelDirectory leaves the result "". If it is Nothing, the
                    ' Equals call throws and the Catch also yields "".
                    If Not FormMain.MainForm.CPConfiguration.ControlPanelDirectory.Equals(String.Empty) Then
                        vLocation = FormMain.MainForm.CPConfiguration.ControlPanelDirectory
                    End If
                Else
                    Dim aFileInfo As New FileInfo(mvarFileName)

                    If aFileInfo.Exists Then
                        ' DirectoryName has no trailing separator, so C:\Data\Sales.xml yields
                        ' C:\Data.
                        vLocation = aFileInfo.DirectoryName
                    End If
                End If
            Catch ex As Exception
                ' As in the other properties, any exception makes the location an empty string.
                vLocation = ""
            End Try
            Return vLocation
        End Get
    End Property

#End Region

#Region " Functions and Procedures "

    Friend Sub SetAsDefault()
        ' Any exception ends the theme change with its message, and steps already done are not
        ' undone. For example, a failure in the tile loop leaves the header and body XML changed
        ' but never saved or redrawn.
        Try
            ' Only the header node's first child is checked. If that child is a text or whitespace
            ' node rather than CDATA, the stored header style is left as it was.
            If Not mvarHeaderNode Is Nothing AndAlso Not mvarHeaderNode.ChildNodes Is Nothing AndAlso _
                mvarHeaderNode.ChildNodes.Count > 0 Then
                ' The type test is exact, so only a real CDATA section is overwritten. The cast on
                ' the next line cannot fail.
                If mvarHeaderNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                    CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = CP_HEADER_STYLE
                End If
            End If
            If Not mvarBodyNode Is Nothing AndAlso Not mvarBodyNode.ChildNodes Is Nothing AndAlso _
               mvarBodyNode.ChildNodes.Count > 0 Then
                If mvarBodyNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                    CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = CP_BODY_STYLE
                End If
            End If
            ' With no super levels, the tile loop is skipped and only the header, body, saves and
            ' redraw run.
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each aSuperLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not aSuperLevel.SuperNodes Is Nothing AndAlso aSuperLevel.SuperNodes.Count > 0 Then
                        For Each aSuperNode As SuperNode In aSuperLevel.SuperNodes
                            ' Tile types outside these six cases match no Case, so they keep their
                            ' current style.
                            Select Case aSuperNode.SuperNodeType
                                Case SuperNodeTypeEnum.ConnectionGroup
                                    aSuperNode.ParseString(CP_CONNECTION_GROUP_STYLE)
                                Case SuperNodeTypeEnum.Connection
                                    aSuperNode.ParseString(CP_CONNECTION_STYLE)
                                Case SuperNodeTypeEnum.WorkspaceGroup
                                    aSuperNode.ParseString(CP_WORKSPACE_GROUP_STYLE)
                                Case SuperNodeTypeEnum.Workspace
                                    aSuperNode.ParseString(CP_WORKSPACE_STYLE)
                                Case SuperNodeTypeEnum.ReportGroup
                                    aSuperNode.ParseString(CP_REPORT_GROUP_STYLE)
                                Case SuperNodeTypeEnum.Report
                                    aSuperNode.ParseString(CP_REPORT_STYLE)
                            End Select
                        Next
                    End If
                Next
            End If
            ' The three save calls and RecordChanges run after every XML node and tile has been
            ' given its new style, and before the page is shown and redrawn.
            SaveConnection(False)
            SaveWorkspace(False)
            SaveReport(False)
            RecordChanges(True)
            ' A hidden start page is activated before its panels are restyled, so the new theme is
            ' visible when the method returns.
            If FormMain.MainForm.DCStartPage.IsHidden Then
                FormMain.MainForm.DCStartPage.Activate()
            End If
            ' The header and body strings here are the same constants written into the XML above,
            ' which keeps the stored theme and the displayed theme matched.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString(CP_HEADER_STYLE)
            FormMain.MainForm.DCStartPage.MainPanel.ParseString(CP_BODY_STYLE)
            ' Redraw runs last, after the header, body and all tiles have their new styles, so the
            ' page is repainted once with the full theme.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the blue theme by the same sequence as SetAsDefault, but with literal style strings
    ''' instead of constants. The header and body literals appear twice, once for the XML and once
    ''' for the live panels, and must stay identical.
    ''' </summary>
    Friend Sub SetAsBlue()
        Try
            ' The nested checks match the combined AndAlso test in SetAsDefault: a Nothing node,
            ' no children, or a non-CDATA first child each skip the write.
            If Not mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If mvarHeaderNode.ChildNodes.Count > 0 Then
                        ' The header literal uses GradientMode Vertical and is repeated verbatim
                        ' in the PanelTop call below.
                        If mvarHeaderNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:-2147483645;BackColor2:-2147483629;ForeColor:-2147483641;GradientMode:Vertical;"
                        End If
                    End If
                End If
            End If
            If Not mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If mvarBodyNode.ChildNodes.Count > 0 Then
                        If mvarBodyNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:-2147483645;BackColor2:-2147483629;GradientMode:Vertical;SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            ' Only tiles whose type matches one of the six cases below are restyled. An empty or
            ' Nothing SuperNodes collection skips that level.
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each aSuperLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not aSuperLevel.SuperNodes Is Nothing Then
                        If aSuperLevel.SuperNodes.Count > 0 Then
                            For Each aSuperNode As SuperNode In aSuperLevel.SuperNodes
                                Select Case aSuperNode.SuperNodeType
                                    Case SuperNodeTypeEnum.ConnectionGroup
                                        ' Each group and its item type share the same colours with
                                        ' BackColor1 and BackColor2 swapped. Here ConnectionGroup
                                        ' runs 16565664 to 8404992, and Connection below runs
                                        ' 8404992 to 16565664.
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:16565664;BackColor2:8404992;ForeColor:8454143;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Connection
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:8404992;BackColor2:16565664;ForeColor:8454143;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.WorkspaceGroup
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:16777215;BackColor2:16767449;ForeColor:16711680;BorderColor:55255;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Workspace
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:16767449;BackColor2:16777215;ForeColor:16711680;BorderColor:55255;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.ReportGroup
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:4194304;BackColor2:16711680;ForeColor:16777215;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Report
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:16711680;BackColor2:4194304;ForeColor:16777215;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' The saves and RecordChanges follow the same order as in SetAsDefault, after the XML
            ' and tiles are updated and before the display is refreshed.
            SaveConnection(False)
            SaveWorkspace(False)
            SaveReport(False)
            RecordChanges(True)
            If FormMain.MainForm.DCStartPage.IsHidden Then
                FormMain.MainForm.DCStartPage.Activate()
            End If
            ' Must equal the header literal written to mvarHeaderNode above, or the saved theme
            ' and the shown theme would differ.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:-2147483645;BackColor2:-2147483629;ForeColor:-2147483641;GradientMode:Vertical;")
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:-2147483645;BackColor2:-2147483629;GradientMode:Vertical;SuperNodeSize:NodeSizeMedium;")
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As Exception
            ' The message box is the only report of a failure. The caller receives no result or
            ' exception, and steps before the failure stay applied.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the green theme in the same order as SetAsBlue. Its header and body share BackColor1
    ''' 8421440 and BackColor2 13487516 with a Vertical gradient.
    ''' </summary>
    Friend Sub SetAsGreen()
        Try
            If Not mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If mvarHeaderNode.ChildNodes.Count > 0 Then
                        If mvarHeaderNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            ' The header literal matches the PanelTop string passed below. Only
                            ' the ForeColor value is the same one the blue header uses.
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:8421440;BackColor2:13487516;ForeColor:-2147483641;GradientMode:Vertical;"
                        End If
                    End If
                End If
            End If
            If Not mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If mvarBodyNode.ChildNodes.Count > 0 Then
                        If mvarBodyNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:8421440;BackColor2:13487516;GradientMode:Vertical;SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each aSuperLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not aSuperLevel.SuperNodes Is Nothing Then
                        If aSuperLevel.SuperNodes.Count > 0 Then
                            For Each aSuperNode As SuperNode In aSuperLevel.SuperNodes
                                Select Case aSuperNode.SuperNodeType
                                    Case SuperNodeTypeEnum.ConnectionGroup
                                        ' As in the blue theme, each group and item pair swaps its
                                        ' two back colours, for example 3037952 and 6538752 for
                                        ' ConnectionGroup and Connection.
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:3037952;BackColor2:6538752;ForeColor:16777215;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Connection
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:6538752;BackColor2:3037952;ForeColor:16777215;BorderColor:8454143;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.WorkspaceGroup
                                        ' The workspace pair uses FontSize 8,25 and ForeColor 0,
                                        ' unlike the size 8 used by the connection pair in this
                                        ' theme.
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8,25;FontStyle:Bold;GraphicsUnit:Point;BackColor1:12320699;BackColor2:15532012;ForeColor:0;BorderColor:55255;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Workspace
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8,25;FontStyle:Bold;GraphicsUnit:Point;BackColor1:15532012;BackColor2:12320699;ForeColor:0;BorderColor:55255;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.ReportGroup
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:10859914;BackColor2:12648384;ForeColor:0;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Report
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:12648384;BackColor2:10859914;ForeColor:0;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' Same save and record sequence as the other theme methods. A failure in any earlier
            ' step skips these calls.
            SaveConnection(False)
            SaveWorkspace(False)
            SaveReport(False)
            RecordChanges(True)
            If FormMain.MainForm.DCStartPage.IsHidden Then
                FormMain.MainForm.DCStartPage.Activate()
            End If
            ' Header and body literals repeat the ones written to the XML nodes above, so both
            ' copies must change together.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:8421440;BackColor2:13487516;ForeColor:-2147483641;GradientMode:Vertical;")
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:8421440;BackColor2:13487516;GradientMode:Vertical;SuperNodeSize:NodeSizeMedium;")
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Applies the grey theme in the same order as the other theme methods. Here both the header
    ''' and the body use a BackwardDiagonal gradient rather than Vertical.
    ''' </summary>
    Friend Sub SetAsGrey()
        Try
            If Not mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If mvarHeaderNode.ChildNodes.Count > 0 Then
                        If mvarHeaderNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            ' The header literal is duplicated in the PanelTop call below. It uses
                            ' ForeColor 16777215, while the default and blue header literals use a
                            ' different value.
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:8421504;BackColor2:12632256;ForeColor:16777215;GradientMode:BackwardDiagonal;"
                        End If
                    End If
                End If
            End If
            If Not mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If mvarBodyNode.ChildNodes.Count > 0 Then
                        If mvarBodyNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:8421504;BackColor2:12632256;GradientMode:BackwardDiagonal;SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            ' Levels whose SuperNodes collection is Nothing or empty are skipped. Other tile types
            ' keep their styles.
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each aSuperLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not aSuperLevel.SuperNodes Is Nothing Then
                        If aSuperLevel.SuperNodes.Count > 0 Then
                            For Each aSuperNode As SuperNode In aSuperLevel.SuperNodes
                                Select Case aSuperNode.SuperNodeType
                                    Case SuperNodeTypeEnum.ConnectionGroup
                                        ' In this theme ConnectionGroup and Connection get
                                        ' identical strings, with both back colours 0, so the two
                                        ' types look alike.
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8,25;FontStyle:Bold;GraphicsUnit:Point;BackColor1:0;BackColor2:0;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Connection
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8,25;FontStyle:Bold;GraphicsUnit:Point;BackColor1:0;BackColor2:0;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.WorkspaceGroup
                                        ' The workspace and report pairs swap their two back
                                        ' colours as in the other themes, for example 0 and
                                        ' 9539985 for WorkspaceGroup and Workspace.
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:0;BackColor2:9539985;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Workspace
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:9539985;BackColor2:0;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.ReportGroup
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:6250335;BackColor2:12632256;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                    Case SuperNodeTypeEnum.Report
                                        aSuperNode.ParseString("FontFamily:Tahoma;FontSize:8;FontStyle:Bold;GraphicsUnit:Point;BackColor1:12632256;BackColor2:6250335;ForeColor:16777215;BorderColor:65535;GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            SaveConnection(False)
            SaveWorkspace(False)
            SaveReport(False)
            ' RecordChanges is passed True after the three saves, as in every theme method in this
            ' class.
            RecordChanges(True)
            If FormMain.MainForm.DCStartPage.IsHidden Then
                FormMain.MainForm.DCStartPage.Activate()
            End If
            ' Must match the header and body CDATA values set at the top of this method.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;FontSize:14;FontStyle:Bold;GraphicsUnit:Point;BackColor1:8421504;BackColor2:12632256;ForeColor:16777215;GradientMode:BackwardDiagonal;")
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:8421504;BackColor2:12632256;GradientMode:BackwardDiagonal;SuperNodeSize:NodeSizeMedium;")
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As Exception
            ' As in the other theme methods, the error is only shown to the user, and any steps
            ' already done remain applied.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
