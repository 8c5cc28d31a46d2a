' Handles the MDX side of the parameter dialog: choosing a server and cube, connecting, checking
' bracket balance, turning a highlighted part of the MDX into a parameter, and test-running the
' substitution query. cmdSelect_Click runs CheckBrackets, then takes the parameter's default
' value, occurrence number and item type from the selection; changing cmbItemType there raises
' OnComboItemTypeSelectedIndexChanged, which sets up the member-property and datatype fields.
' cmdTest_Click clears the shared pureMDX and tempMDX fields and passes the text through
' convertMDX and convertMDXparams to swap parameter placeholders for their defaults. It then runs
' the result on the cube named in txtDatabaseName and txtCubeName and sets mvarIsMdxTested.
' OnLabelConnect creates the connection in mvarSelectedServer, and OnSelectCube and cmdTest_Click
' do nothing without it; several handlers end by recomputing ButtonOk.Enabled from GetStatus.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Imports System.ComponentModel
Imports System.Resources

Imports GarroTix.Connectors.MSOlap80.Constants
Imports ADOMD = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Forms.FormBase
Imports GarroTix.Utility



Partial Public Class DialogCreateQueryParameter
    Inherits DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " Private constants "

#End Region

#Region " Private variables "

#End Region

#Region " Initialisation "


#End Region

    ''' <summary>
    ''' Reads six counts from txtMdxCommand.zagrade() as one semicolon-separated string, paired as
    ''' open/close for the (), {} and [] rows of the message; Integer.Parse throws if fewer than six
    ''' fields come back or one is not a number. A mismatch in () or {} is reported as not OK with
    ''' an Error icon, while a mismatch in [] alone is reported as a possible problem with a Warning
    ''' icon.
    ''' </summary>
    Private Sub CheckBrackets()
        Dim cMDX As String = Me.txtMdxCommand.zagrade()

        Dim pOpen As Integer = 0
        Dim pClos As Integer = 0
        Dim zOpen As Integer = 0
        Dim zClos As Integer = 0
        Dim qOpen As Integer = 0
        Dim qClos As Integer = 0

        ' Fields 0 to 5 fill the counts in order; e.g. "2;1;0;0;4;4" gives pOpen 2 and pClos 1, so
        ' only the () row shows NOT_OK and the icon is Error.
        pOpen = Integer.Parse(cMDX.Split(";"c)(0))
        pClos = Integer.Parse(cMDX.Split(";"c)(1))
        zOpen = Integer.Parse(cMDX.Split(";"c)(2))
        zClos = Integer.Parse(cMDX.Split(";"c)(3))
        qOpen = Integer.Parse(cMDX.Split(";"c)(4))
        qClos = Integer.Parse(cMDX.Split(";"c)(5))

        ' Balanced text returns silently, so the user sees a message only when some pair differs.
        If pOpen = pClos AndAlso zOpen = zClos AndAlso qOpen = qClos Then Return

        Dim s As String = ""
        Dim x As String = ""
        Dim y As String = ""
        Dim u As String = ""

        Dim pOk As String = My.Resources.CubePlayerLocalization.Z00046_OK
        Dim pNotOk As String = My.Resources.CubePlayerLocalization.Z00046_NOT_OK
        Dim pPossiblyOk As String = My.Resources.CubePlayerLocalization.Z00046_POSSIBLE_PROBLEM

        If pOpen = pClos Then
            y = pOk
        Else
            y = pNotOk
        End If
        If zOpen = zClos Then
            x = pOk
        Else
            x = pNotOk
        End If
        If qOpen = qClos Then
            u = pOk
        Else
            u = pPossiblyOk
        End If

        Dim i As MessageBoxIcon = MessageBoxIcon.Error

        If y = pOk AndAlso x = pOk AndAlso u = pOk Then
            i = MessageBoxIcon.Information
        Else
            If y = pOk AndAlso x = pOk AndAlso u = pPossiblyOk Then
                i = MessageBoxIcon.Warning
            Else

                i = MessageBoxIcon.Error
            End If
        End If

        ' Each row shows the open count, the bracket with its verdict text, then the close count,
        ' e.g. "4   [ OK ]   4".
        s = My.Resources.CubePlayerLocalization.Z00046_BRACKET_TEST & " :" & vbCrLf
        s &= vbCrLf
        s &= pOpen.ToString & "   ( " & y & " )   " & pClos.ToString & vbCrLf
        s &= vbCrLf
        s &= zOpen.ToString & "   { " & x & " }   " & zClos.ToString & vbCrLf
        s &= vbCrLf
        s &= qOpen.ToString & "   [ " & u & " ]   " & qClos.ToString & vbCrLf
        s &= vbCrLf

        MessageBox.Show(s, "CubePlayer", MessageBoxButtons.OK, i)


    End Sub

#Region " Event processing "

    ''' <summary>
    ''' Turns the text highlighted in txtMdxCommand into the parameter's default value and
    ''' occurrence number, then guesses cmbItemType from that text. The bracket check only shows a
    ''' message and never stops the rest of the handler.
    ''' </summary>
    Private Sub cmdSelect_Click(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles cmdSelect.Click

        CheckBrackets()

        UpdateSelection()

        Dim sel As String
        Dim startPosI As Integer

        ' The selection is trimmed before searching, so blanks at either end of the highlight are
        ' not part of the default value.
        sel = Trim$(txtMdxCommand.SelectedText)
        Dim i As Integer = 0
        Dim pojavaCount As Integer = 0
        ' Counts the occurrences of sel that start at or before the selection (InStr is 1-based,
        ' SelectionStart 0-based, hence the +1), giving the 1-based ordinal of the highlighted
        ' occurrence. Example: text "A+B+A" with the second A selected at SelectionStart 4: hits
        ' at 1 and 5 both count, the search from 6 returns 0, so startPosI is 2.
        While True
            i = InStr(i + 1, txtMdxCommand.Text, sel)
            If i > 0 Then
                If i <= txtMdxCommand.SelectionStart + 1 Then
                    pojavaCount += 1
                Else
                    Exit While
                End If
            Else
                Exit While
            End If
        End While

        startPosI = pojavaCount

        ' the default value is complete selected item
        txtParameterDefaultValue.Text = sel
        ' the parameter starting position
        txtParameterStartingPosition.Text = startPosI

        ' Sets up the member-property boxes for the type chosen before this click; the guess below
        ' may change the type, and if the index changes OnComboItemTypeSelectedIndexChanged runs
        ' and resets these boxes. Any other type puts the placeholder names back and disables both
        ' boxes.
        Select Case Me.cmbItemType.SelectedIndex
            Case Constants.ParamType.MEMBER_PROPERTY
                txtMemberPropertyLevelName.Enabled = True
                txtMemberPropertyName.Enabled = False
            Case Constants.ParamType.MEMBER_PROPERTY_DESCRIPTIVE
                txtMemberPropertyLevelName.Enabled = True
                txtMemberPropertyName.Enabled = True

            Case Else
                txtMemberPropertyLevelName.Text = MEMBER_PROPERTY_MISSING_LEVEL_NAME
                txtMemberPropertyName.Text = MEMBER_PROPERTY_MISSING_UNIQUE_NAME
                txtMemberPropertyLevelName.Enabled = False
                txtMemberPropertyName.Enabled = False

        End Select


        ' The checks run in order and the first match wins: a MEMBERS or CHILDREN suffix, compared
        ' without case, comes before the bracket tests, so "[Measures].Members" becomes
        ' LEVEL_MEMBERS, "[Date].[2004]" becomes CHILDREN and "[Measures].[Sales]" becomes
        ' MEASURES_HIERARCHY. Text with no "[" and neither suffix leaves the type unchanged.
        If UCase(Microsoft.VisualBasic.Strings.Right(sel, Len("MEMBERS"))) = "MEMBERS" Then
            Me.cmbItemType.SelectedIndex = Constants.ParamType.LEVEL_MEMBERS
        ElseIf UCase(Microsoft.VisualBasic.Strings.Right(sel, Len("CHILDREN"))) = "CHILDREN" Then
            Me.cmbItemType.SelectedIndex = Constants.ParamType.CHILDREN
        ElseIf sel.Contains("[") AndAlso sel.ToUpper().Contains("MEASURES") = False Then
            Me.cmbItemType.SelectedIndex = Constants.ParamType.CHILDREN
        ElseIf sel.Contains("[") AndAlso sel.ToUpper().Contains("MEASURES") Then
            Me.cmbItemType.SelectedIndex = Constants.ParamType.MEASURES_HIERARCHY
        End If

        ButtonOk.Enabled = GetStatus

        ' Brings the General page forward so the values just filled in are visible.
        Me.tabMain.SelectedTabPage = Me.tpGeneral
        Me.tabMain.SelectedPageIndex = 0
    End Sub

    Private Function convertMDX(mdx As String) As String

        Dim bParamStart As Boolean = False

        ' Only CRLF splits lines, so text with bare LF line ends is a single line and the marker
        ' is found only if the whole text starts with it.
        Dim arrMdx() As String = Split(mdx.Trim, vbCrLf)
        If arrMdx.Length < 1 Then Return mdx
        Dim line As String

        For Each line In arrMdx
            If line.StartsWith("(@CParamStart@") Then
                bParamStart = True
                Exit For
            Else
                pureMDX &= line & vbCrLf
            End If
        Next

        If bParamStart = False Then Return mdx

        Return convertMDXparams(arrMdx)

    End Function

    Private Function convertMDXparams(mdx() As String) As String

        Dim bParamStartSwitch As Boolean = False
        Dim bParamStarted As Boolean = False
        Dim bParamDefaultSwitch As Boolean = False
        Dim bParamDefaultStarted As Boolean = False
        Dim bParamEndSwitch As Boolean = False
        Dim bParamDefaultStopped As Boolean = False
        Dim bParamStopped As Boolean = False

        Dim paramTypeStr As String = ""
        Dim paramName As String = "@Param#"
        Dim paramDefault As String = ""

        Dim paramField As String = ""
        Dim paramDefaField As String = ""


        Dim line As String = ""
        Dim i, j, k, len As Integer


        len = mdx.Length - 1
        For i = 0 To len

            line = mdx(i)

            ' Only the first marker line turns processing on; a later marker line falls into the
            ' Else branch and matches neither prefix.
            If line.StartsWith("(@CParamStart@") AndAlso bParamEndSwitch = False Then
                bParamEndSwitch = True
            Else
                If bParamEndSwitch Then

                    ' FIND PARAM NAME AND SUBSTITUTIONAL VALUE
                    If line.StartsWith("@Param#") AndAlso bParamStartSwitch = False Then
                        bParamStartSwitch = True

                        bParamStarted = False
                        bParamStopped = False

                        paramTypeStr = ""

                        paramName = "@Param#"
                        ' The characters after "@Param#" up to the next "#" are appended to
                        ' paramName, and those after it up to "@" go into paramTypeStr; e.g.
                        ' "@Param#Year#String@" yields "@Param#Year" and "String". A line with no
                        ' second "#" puts the rest of the line into the name.
                        Dim poz As Integer = "@Param#".Length
                        For j = poz To line.Length - 1

                            bParamDefaultStopped = False
                            paramField = line.Chars(j)

                            If bParamStarted = False AndAlso paramField <> "#" Then
                                paramName += paramField
                            Else
                                If bParamStarted = False Then
                                    bParamStarted = True
                                Else
                                    If bParamStopped = False AndAlso (paramField <> "@" AndAlso paramField <> vbCrLf) Then
                                        paramTypeStr += paramField
                                    Else
                                        bParamStopped = True
                                        Exit For
                                    End If
                                End If
                            End If

                        Next
                    End If

                    ' Find Param Default Value
                    If line.StartsWith("@ParamDefault#") AndAlso bParamDefaultSwitch = False Then
                        bParamDefaultSwitch = True

                        paramDefault = ""

                        ' "@ParamDefault#" does not start with "@Param#", so default lines never
                        ' reach the name parser. The characters up to the first "@" form the
                        ' value, e.g. "@ParamDefault#[Date].[2004]@" gives "[Date].[2004]"; with
                        ' no "@" the rest of the line is taken.
                        Dim poz As Integer = "@ParamDefault#".Length
                        For k = poz To line.Length - 1

                            bParamDefaultStopped = False
                            bParamStarted = False
                            bParamStopped = False

                            paramField = line.Chars(k)
                            If paramField.Length < 1 Then Continue For

                            If bParamStopped = False AndAlso paramField <> "@" AndAlso paramField <> vbCrLf Then
                                paramDefault += paramField
                            Else
                                bParamStopped = True
                                Exit For
                            End If

                        Next
                    End If



                    ' ADD DEFAULT VALUE FOR SUBSTITUTION PARAMETER  
                    If bParamDefaultSwitch AndAlso bParamStartSwitch Then


                        ' Start 1 and count -1 replace every occurrence in the whole text; the
                        ' match is on plain text, so "@Param#Year" is also found inside
                        ' "@Param#YearEnd".
                        pureMDX = Replace(pureMDX, paramName, paramDefault, 1, -1)

                        ' Clearing both switches lets the next name/default pair be read.
                        bParamDefaultSwitch = False
                        bParamStartSwitch = False
                        paramDefault = ""
                        paramName = ""
                        paramTypeStr = ""

                    End If

                End If
            End If


        Next


        ' Only the lines before the marker were copied into pureMDX, so lines after it that are
        ' not parameter definitions are not part of the returned query.
        Return pureMDX

    End Function

    ''' <summary>
    ''' Runs the substitution MDX on the chosen cube, records in mvarIsMdxTested whether it returned
    ''' usable data, and reports the outcome in a message box. pureMDX and tempMDX are cleared first
    ''' because convertMDX appends to pureMDX.
    ''' </summary>
    Private Sub cmdTest_Click(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click

        pureMDX = ""
        tempMDX = ""


        ' With no server or no live connection the test ends silently, leaving mvarIsMdxTested and
        ' ButtonOk as they were.
        If mvarSelectedServer Is Nothing Then Exit Sub
        If Not (mvarSelectedServer.IsConnected) Then Exit Sub

        ' The cube is looked up again from the names in the text boxes, replacing any cube object
        ' chosen earlier; these lookups sit outside the Try.
        Dim parentDatabase As Database = mvarSelectedServer.Databases.Item(txtDatabaseName.Text)

        mvarSelectedCube = parentDatabase.Cubes.Item(txtCubeName.Text)
        If mvarSelectedCube Is Nothing Then Exit Sub

        Dim mdxResult As ADOMD.CellSet
        Dim s As String
        Try

            ' Reset before running, so a failure anywhere below leaves the query marked untested.
            mvarIsMdxTested = False

            Dim resultAxisCount As Integer
            s = ""

            tempMDX = Me.txtParameterSubstitutionMDX.Text.Trim

            tempMDX = convertMDX(tempMDX)

            mdxResult = CType(mvarSelectedCube.ExecuteCellSet(tempMDX, Nothing), ADOMD.CellSet)
            resultAxisCount = mdxResult.Axes.Count

            Dim bError As Boolean
            ' Zero axes is always an error, and the first cell's formatted value, if any, is
            ' quoted in the message; one or two axes fail only when an axis has no positions; more
            ' than two axes always fail. Example: a two-axis result with 3 columns and 0 rows
            ' fails.
            If resultAxisCount = 0 Then
                bError = True
                Dim s1 As String = ""

                If Not (mdxResult(0) Is Nothing) Then
                    If Not (mdxResult(0).FormattedValue Is Nothing) Then
                        s1 = mdxResult(0).FormattedValue
                    End If
                End If

                ' When that cell has no formatted text, s stays empty and the error box below
                ' shows no text.
                If s1 <> "" Then
                    s = My.Resources.CubePlayerLocalization.Z00001_ERROR_1 & vbCrLf
                    s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_2 & vbCrLf
                    s &= "'" & s1 & "'" & vbCrLf
                    s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_3 & vbCrLf
                    s &= " " & vbCrLf
                    s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_4
                End If

            ElseIf resultAxisCount = 1 Then

                ' The no-data text is built even when bError is False; it is shown only if the
                ' test fails.
                bError = (mdxResult.Axes(0).Positions.Count = 0)
                s = My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA
                s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA1

            ElseIf resultAxisCount = 2 Then

                bError = (mdxResult.Axes(0).Positions.Count = 0 Or mdxResult.Axes(1).Positions.Count = 0)
                s = My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA
                s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA1
            ElseIf resultAxisCount > 2 Then
                bError = True
                s = My.Resources.CubePlayerLocalization.Z00001_ERROR_MORE_THEN_TWO_AXIS
                s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA1
            End If

            ' mvarIsMdxTested is set before GetStatus is evaluated, so the OK button reflects this
            ' run; the Catch path does not evaluate it again.
            If bError = False Then mvarIsMdxTested = True

            ButtonOk.Enabled = GetStatus


        Catch ex As Exception

            ' Any exception from conversion, execution or reading the result lands here with a
            ' generic message; the exception text is not shown.
            s = My.Resources.CubePlayerLocalization.Z00001_ERROR_UNEXPECTED
            s &= My.Resources.CubePlayerLocalization.Z00001_ERROR_NO_DATA1
            mvarIsMdxTested = False

        End Try

        If mvarIsMdxTested = False Then
            MsgBox(s, MsgBoxStyle.OkOnly, My.Resources.CubePlayerLocalization.Z00001_ERROR_DATA)
        Else
            MsgBox(My.Resources.CubePlayerLocalization.Z00001_OK, MsgBoxStyle.OkOnly, "CubePlayer")
        End If

    End Sub

    ''' <summary>
    ''' Opens the server browser just under cboServers. On confirmation its server becomes
    ''' mvarServerName and is added to the server list; on cancel the combo goes back to its first
    ''' entry if it had a selection. The dialog is then closed, removed from the owned forms and
    ''' disposed.
    ''' </summary>
    Private Sub OnSelectServer()

        Dim serverName As String = String.Empty
        Dim tabY As Integer = 0
        Try
            ' If PanelAreaRect throws, tabY stays 0 and the popup sits at the tab control's own
            ' top offset.
            tabY = tabMain.PanelAreaRect.Top
        Catch ex As Exception
        End Try
        ' Screen point at the bottom-left of cboServers, adding up the offsets of the group box,
        ' the tab control and its panel area.
        Dim p As Point = PointToScreen(New Point(GroupBoxTarget.Left + cboServers.Left, tabMain.Top + tabY + GroupBoxTarget.Top + cboServers.Bottom))

        Dim dlg As DialogPopupSelectServer = New DialogPopupSelectServer(Me)
        With dlg
            .StartPosition = FormStartPosition.Manual
            .Location = p
            .ShowDialog(Me)

            ' Was the Select button pressed?
            If (.DialogOk = True) Then
                ' Yes
                If (.DomainName <> "") Then
                    serverName = .DomainName & "\" & .ServerName
                Else
                    serverName = .ServerName
                End If


                mvarServerName = .ServerName
                ' Removing and re-adding "<Browse servers>" keeps that entry after the new server
                ' before InitialiseServers is called.
                If Not (mvarStrings Is Nothing) Then
                    mvarStrings.Remove("<Browse servers>")
                    mvarStrings.Add(mvarServerName)
                    mvarStrings.Add("<Browse servers>")
                    Me.InitialiseServers()
                End If

                ' OnLabelConnect connects to mvarServerName unless the combo's selected item names
                ' a different server.
                txtServerName.Text = mvarServerName
                cboServers.Text = mvarServerName

            Else
                '  No
                If (cboServers.SelectedIndex >= 0) Then cboServers.SelectedIndex = 0
            End If

            .Close()
        End With


        Me.RemoveOwnedForm(dlg)

        dlg.Dispose()
        dlg = Nothing

    End Sub

    ''' <summary>
    ''' Shows the cube picker for the connected server just under txtCubeName. On confirmation with
    ''' a cube it stores the cube and fills the database and cube name boxes, which cmdTest_Click
    ''' reads to look the cube up again. Does nothing without a connected server; exceptions go to
    ''' Ostalo.E.
    ''' </summary>
    Private Sub OnSelectCube()
        Dim dlg As DialogPopupSelectCube
        If (mvarSelectedServer Is Nothing) Then Exit Sub
        If Not (mvarSelectedServer.IsConnected) Then Exit Sub

        ' y stays 0, so unlike OnSelectServer no panel-area offset is added.
        Dim y As Integer = 0

        Try

            Me.Cursor = Cursors.WaitCursor


            dlg = New DialogPopupSelectCube(mvarSelectedServer, Me)
            dlg.ImageList16Olap = Me.ImageList16Olap
            dlg.ImageList16 = Me.ImageList16

            dlg.InitialiseControlState()

            ' The popup is widened to at least the width of txtCubeName so it lines up with the
            ' box it drops from.
            If (dlg.Width < Me.txtCubeName.Width) Then
                dlg.Width = Me.txtCubeName.Width
            End If

            Dim p As Point = PointToScreen(New Point(GroupBoxTarget.Left + txtCubeName.Left, tabMain.Top + y + GroupBoxTarget.Top + txtCubeName.Bottom))

            With dlg

                .StartPosition = FormStartPosition.Manual
                .Location = p

                ' The wait cursor is cleared before the modal dialog opens, so it is not shown
                ' while the user chooses.
                Me.Cursor = Cursors.Default
                .ShowDialog(Me)

                If (.DialogOk) AndAlso Not (.Cube Is Nothing) Then
                    ' Yes
                    mvarSelectedCube = .Cube
                    Me.txtDatabaseName.Text = mvarSelectedCube.Database.Name
                    Me.txtCubeName.Text = mvarSelectedCube.Name

                    ' Give them something to look at
                    Me.Cursor = Cursors.Default

                End If


                Me.Cursor = Cursors.Default


                .Close()

            End With     'dlg

            Me.RemoveOwnedForm(dlg)

            dlg.Dispose()
            dlg = Nothing

        Catch ex As Exception
            Ostalo.E(ex)
        End Try


    End Sub

    Private Sub OnButtonSearchServer(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearchServer.Click
        OnSelectServer()

    End Sub

    ''' <summary>
    ''' Resetting here restores the cursor when OnSelectCube caught an exception after setting the
    ''' wait cursor.
    ''' </summary>
    Private Sub OnButtonSelectCube(ByVal MySender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectCube.Click
        OnSelectCube()

        Me.Cursor = Cursors.Default


    End Sub

    ''' <summary>
    ''' Connects to mvarServerName, first replacing it with the combo's selected item when the two
    ''' differ ignoring case, and builds a new Server object for each attempt. Nothing happens if no
    ''' name is set or it is empty.
    ''' </summary>
    Private Sub OnLabelConnect(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelConnect.Click

        If mvarServerName Is Nothing Then Exit Sub

        If cboServers.SelectedItem IsNot Nothing Then
            If cboServers.SelectedItem.ToString.ToLower <> mvarServerName.ToLower Then
                mvarServerName = cboServers.SelectedItem.ToString
            End If
        End If

        If mvarServerName.Length <= 0 Then Exit Sub

        Dim passWord As String = String.Empty
        Try

            Me.Cursor = Cursors.WaitCursor

            ' mvarSelectedServer is replaced before connecting, so after a failed attempt it is
            ' set but not connected, and OnSelectCube and cmdTest_Click then stop at their
            ' IsConnected check.
            mvarSelectedServer = New Server(mvarParent.Client.InteropAdomdServerClient, _
                                            Me.mvarServerName, _
                                            "", Me.mvarServerName, "", Now, "0", OlapOriginTypeEnum.MultiDimensionOnlineAnalyticsProcessor, "", "", "", "")

            Dim errInfo As VirtualErrorInfoBase = Nothing

            ' Connects with an empty password; a failure that leaves errInfo as Nothing shows no
            ' message.
            If (mvarParent.Client.InteropAdomdServerClient.ConnectToServer(mvarSelectedServer, passWord, errInfo)) Then
                txtServerName.Text = mvarServerName
            Else
                If Not (errInfo Is Nothing) Then
                    Me.Cursor = Cursors.Default
                    MessageBox.Show(errInfo.Description, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If


            ' The OK button state is recomputed whether the connection succeeded, failed or threw.
            ButtonOk.Enabled = GetStatus
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ButtonOk.Enabled = GetStatus
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Only the six comparison functions listed take a criteria value, so TextBoxCriteria is
    ''' enabled just for those tags. Items is read at SelectedIndex, so an item must be selected.
    ''' </summary>
    Private Sub OnComboFunctionSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxFunction.SelectedIndexChanged

        Dim tItm As ComboItem = DirectCast(ComboBoxFunction.Items(ComboBoxFunction.SelectedIndex), ComboItem)

        Select Case tItm.Tag
            Case "Begins", "Ends", "Contains", "Equal", "Less", "Greater"
                TextBoxCriteria.Enabled = True
            Case Else
                TextBoxCriteria.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Enables the fields the chosen parameter type needs and, for the two member-property types,
    ''' checks the level name and explains what is missing. Skipped while mvarFirstPass is set.
    ''' </summary>
    Private Sub OnComboItemTypeSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbItemType.SelectedIndexChanged

        If mvarFirstPass Then Exit Sub

        Dim s As String = ""

        '  Based on the type of object selected values will come up
        '  When on combo item change, not at the beginning !!!!! 
        txtMemberPropertyLevelName.Enabled = False
        ' All three inputs are disabled first, so any type not handled below leaves them disabled.
        txtMemberPropertyName.Enabled = False
        cmbParameterDatatype.Enabled = False


        ' A cleared selection of -1 leaves the fields disabled and does not recompute the OK
        ' button.
        If Me.cmbItemType.SelectedIndex >= 0 Then
            Select Case Me.cmbItemType.SelectedIndex

                Case Constants.ParamType.MEMBER_PROPERTY

                    txtMemberPropertyLevelName.Enabled = True

                    ' An existing mvarQueryParameter overwrites both member-property boxes with
                    ' its stored names each time this type is chosen.
                    If Not (mvarQueryParameter Is Nothing) Then
                        Me.txtMemberPropertyLevelName.Text = mvarQueryParameter.MdxParameterMemberPropertyLevelName
                        Me.txtMemberPropertyName.Text = mvarQueryParameter.MdxParameterMemberPropertyUniqueName
                    End If


                    ' A blank name or the placeholder gets the short message; a name for which
                    ' CountTokens finds no TOKEN_MEMBER_SEPARATOR gets the longer one. Either way
                    ' the box is reset to the placeholder, and a name that passes shows nothing.
                    If Trim$(txtMemberPropertyLevelName.Text) = "" Or Trim$(txtMemberPropertyLevelName.Text) = MEMBER_PROPERTY_MISSING_LEVEL_NAME Then
                        s = My.Resources.CubePlayerLocalization.Z00001_MP & vbCrLf
                        s &= My.Resources.CubePlayerLocalization.Z00001_MP1 & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP11 & vbCrLf
                        s &= " " & vbCrLf
                        txtMemberPropertyLevelName.Text = DialogCreateQueryParameter.MEMBER_PROPERTY_MISSING_LEVEL_NAME

                    ElseIf CountTokens(Trim$(txtMemberPropertyLevelName.Text), DialogCreateQueryParameter.TOKEN_MEMBER_SEPARATOR) = 0 Then
                        s = My.Resources.CubePlayerLocalization.Z00001_MP & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP1 & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP11 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP2 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP21 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP211
                        s &= " " & vbCrLf

                        txtMemberPropertyLevelName.Text = DialogCreateQueryParameter.MEMBER_PROPERTY_MISSING_LEVEL_NAME

                    End If

                    If s <> "" Then
                        Dim btn As MessageBoxButtons = MessageBoxButtons.OK
                        MessageBox.Show(s, My.Resources.CubePlayerLocalization.Z00001_ADDITIONAL_INFO_REQUIRED, btn, MessageBoxIcon.Information)
                    End If

                ' Same checks as MEMBER_PROPERTY, but the property name box is enabled as well.
                Case Constants.ParamType.MEMBER_PROPERTY_DESCRIPTIVE

                    txtMemberPropertyLevelName.Enabled = True
                    txtMemberPropertyName.Enabled = True

                    If Not (mvarQueryParameter Is Nothing) Then
                        Me.txtMemberPropertyLevelName.Text = mvarQueryParameter.MdxParameterMemberPropertyLevelName
                        Me.txtMemberPropertyName.Text = mvarQueryParameter.MdxParameterMemberPropertyUniqueName
                    End If


                    If Trim$(txtMemberPropertyLevelName.Text) = "" Or Trim$(txtMemberPropertyLevelName.Text) = MEMBER_PROPERTY_MISSING_LEVEL_NAME Then
                        s = My.Resources.CubePlayerLocalization.Z00001_MP & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP1 & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP11 & vbCrLf
                        s &= " " & vbCrLf
                        txtMemberPropertyLevelName.Text = DialogCreateQueryParameter.MEMBER_PROPERTY_MISSING_LEVEL_NAME
                    ElseIf CountTokens(Trim$(txtMemberPropertyLevelName.Text), DialogCreateQueryParameter.TOKEN_MEMBER_SEPARATOR) = 0 Then
                        s = My.Resources.CubePlayerLocalization.Z00001_MP & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP1 & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP11 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP2 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP21 & vbCrLf
                        s &= " " & vbCrLf
                        s = s & My.Resources.CubePlayerLocalization.Z00001_MP211
                        s &= " " & vbCrLf
                        txtMemberPropertyLevelName.Text = DialogCreateQueryParameter.MEMBER_PROPERTY_MISSING_LEVEL_NAME
                    End If

                    If s <> "" Then
                        Dim btn As MessageBoxButtons = MessageBoxButtons.OK
                        MessageBox.Show(s, My.Resources.CubePlayerLocalization.Z00001_ADDITIONAL_INFO_REQUIRED, btn, MessageBoxIcon.Information)
                    End If


                ' Only this type enables the datatype choice.
                Case Constants.ParamType.MUCH_MORE

                    cmbParameterDatatype.Enabled = True

            End Select

            ButtonOk.Enabled = GetStatus

        End If


    End Sub

#End Region

#Region " User control variables "

#End Region

End Class
