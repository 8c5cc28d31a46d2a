' Switches the start page between colour themes and empties it, by sending fixed style text made
' of Key:Value; pairs to stored XML nodes and to live panel controls. Each theme method writes
' header and body text into the first CDATA child of the mvarHeaderNode and mvarBodyNode fields,
' then restyles every node in the main panel according to its SuperNodeType. It then calls
' SaveConnection, SaveWorkspace, SaveReport and RecordChanges, activates the page if it is hidden,
' styles PanelTop and MainPanel, and redraws once. The two clear methods call ClearPage, then run
' the same save, record and redraw steps. All methods reach the live page through
' FormMain.MainForm.DCStartPage.
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports System.Xml


Namespace GarroTix.CubePlayer.Viewer

Partial Public Class StartPage

#Region "Constants"






#End Region

#Region "Themes"

    ''' <summary>
    ''' Applies the silver theme in a fixed order. First the stored header and body text, then each
    ''' node by type, then the saves and the change record, then the live header and panel, and
    ''' finally one redraw. Any exception jumps to the Catch, which shows its message and ends the method.
    ''' Steps already done stay applied and later ones are skipped. For example, if a save throws,
    ''' the nodes are recoloured but PanelTop and MainPanel keep their old look and nothing is
    ''' redrawn.
    ''' </summary>
    Friend Sub SetAsSilver()
        Try
            ' The header text is rewritten only when four guards pass in turn: the field is set,
            ' its ChildNodes list exists, the list is not empty, and the first child is a CDATA
            ' section. If any guard fails, the stored header keeps its old text and no message
            ' appears. The node loop, the saves and the live header styling below still run, so
            ' the stored header and the shown header can then differ.
            If Not Me.mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If Me.mvarHeaderNode.ChildNodes.Count > 0 Then
                        ' GetType Is GetType compares exact runtime types, and only child 0 is
                        ' ever examined. A text or whitespace node placed before the CDATA section
                        ' therefore fails this check, even if a CDATA section follows it, and the
                        ' header is left as it was.
                        If Me.mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            ' The value is a chain of Key:Value pairs, each ending in a semicolon.
                            ' It matches the PanelTop string further down character for character,
                            ' and that match is what keeps the stored header and the live header
                            ' alike after the theme. Any change to one copy needs the same change
                            ' in the other.
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;" & _
                                                                                                                            "FontSize:14;" & _
                                                                                                                            "FontStyle:Bold;" & _
                                                                                                                            "GraphicsUnit:Point;" & _
                                                                                                                            "BackColor1:11382189;" & _
                                                                                                                            "BackColor2:16777215;" & _
                                                                                                                            "ForeColor:-2147483641;" & _
                                                                                                                            "GradientMode:BackwardDiagonal;"
                        End If
                    End If
                End If
            End If
            ' The body node gets the same four guards as the header. Its text has no font keys,
            ' only two back colours, the gradient mode and SuperNodeSize, and it repeats the
            ' MainPanel string written near the end of the method.
            If Not Me.mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If Me.mvarBodyNode.ChildNodes.Count > 0 Then
                        If Me.mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:11382189;" & _
                                                                                                                            "BackColor2:16777215;" & _
                                                                                                                            "GradientMode:BackwardDiagonal;" & _
                                                                                                                            "SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            ' The stored nodes above are fields of Me, but the live panel is reached through
            ' FormMain.MainForm.DCStartPage. SuperLevels itself is not tested for Nothing. If it
            ' were Nothing, reading Count would throw, the Catch would show the message, and only
            ' the stored header and body text would have changed.
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                ' Levels are walked in collection order and each node is restyled in place. The
                ' loop body only calls ParseString on each node; it adds and removes nothing
                ' itself.
                For Each mvarItemLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    ' A level whose SuperNodes is Nothing or empty is skipped. A page that has
                    ' levels but no nodes therefore still reaches the saves, the live panel
                    ' styling and the redraw.
                    If Not mvarItemLevel.SuperNodes Is Nothing Then
                        If mvarItemLevel.SuperNodes.Count > 0 Then
                            For Each mvarItem As SuperNode In mvarItemLevel.SuperNodes
                                ' Only six node types have a case here. There is no Case Else, so
                                ' a node of any other SuperNodeType falls through End Select and
                                ' keeps its current look.
                                Select Case mvarItem.SuperNodeType
                                    ' Each group style and its member style swap the two back
                                    ' colours. The connection group runs from 5855577 to 16777215,
                                    ' and a connection runs from 16777215 to 5855577. Both use the
                                    ' same BackwardDiagonal mode, so a member's gradient reads
                                    ' reversed against its group. All six types share Tahoma 8
                                    ' bold and border 65535.
                                    Case SuperNodeTypeEnum.cpConnectionGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                        "FontSize:8;" & _
                                                        "FontStyle:Bold;" & _
                                                        "GraphicsUnit:Point;" & _
                                                        "BackColor1:5855577;" & _
                                                        "BackColor2:16777215;" & _
                                                        "ForeColor:16777215;" & _
                                                        "BorderColor:65535;" & _
                                                        "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpConnection
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:16777215;" & _
                                                      "BackColor2:5855577;" & _
                                                      "ForeColor:16777215;" & _
                                                      "BorderColor:65535;" & _
                                                      "GradientMode:BackwardDiagonal;")

                                    ' The workspace pair follows the same swap with 14408667: the
                                    ' group ends at it and the workspace starts at it. Both use
                                    ' ForeColor 0, while the connection pair above uses 16777215.
                                    Case SuperNodeTypeEnum.cpWorkspaceGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:16777215;" & _
                                                       "BackColor2:14408667;" & _
                                                       "ForeColor:0;" & _
                                                       "BorderColor:65535;" & _
                                                       "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpWorkspace
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:14408667;" & _
                                                      "BackColor2:16777215;" & _
                                                      "ForeColor:0;" & _
                                                      "BorderColor:65535;" & _
                                                      "GradientMode:BackwardDiagonal;")

                                    ' The report pair repeats the swap with 9408399. The group
                                    ' starts at it and the report ends at it, and both keep
                                    ' ForeColor 0 like the workspace pair.
                                    Case SuperNodeTypeEnum.cpReportGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:9408399;" & _
                                                       "BackColor2:16777215;" & _
                                                       "ForeColor:0;" & _
                                                       "BorderColor:65535;" & _
                                                       "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpReport
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                     "FontSize:8;" & _
                                                     "FontStyle:Bold;" & _
                                                     "GraphicsUnit:Point;" & _
                                                     "BackColor1:16777215;" & _
                                                     "BackColor2:9408399;" & _
                                                     "ForeColor:0;" & _
                                                     "BorderColor:65535;" & _
                                                     "GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' Each save gets False and runs only after every node in the loop has its new style,
            ' so any panel state these calls read already carries the theme. If one of them
            ' throws, RecordChanges, activation, the live header and panel styling and the redraw
            ' are all skipped.
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            ' Every theme method passes True here. Only ClearControlPanel and
            ' ClearControlPanel_Moj let the caller choose this value.
            Call RecordChanges(True)
            ' Activation comes before PanelTop and MainPanel are restyled. A hidden page is
            ' therefore brought up first, and the final Redraw follows on it.
            If FormMain.MainForm.DCStartPage.IsHidden Then FormMain.MainForm.DCStartPage.Activate()
            ' The live header gets the same text that was written to the stored header CDATA at
            ' the top of the method.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" & _
                                                                        "FontSize:14;" & _
                                                                        "FontStyle:Bold;" & _
                                                                        "GraphicsUnit:Point;" & _
                                                                        "BackColor1:11382189;" & _
                                                                        "BackColor2:16777215;" & _
                                                                        "ForeColor:-2147483641;" & _
                                                                        "GradientMode:BackwardDiagonal;")
            ' MainPanel gets the body text, including SuperNodeSize:NodeSizeMedium, which every
            ' theme in this file sets to the same value.
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:11382189;" & _
                                                                        "BackColor2:16777215;" & _
                                                                        "GradientMode:BackwardDiagonal;" & _
                                                                        "SuperNodeSize:NodeSizeMedium;")
            ' Redraw is called once, after the node loop and both panel ParseString calls. The
            ' loop itself calls no Redraw.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            ' Only the exception's Message is shown. The box is modal, and the Sub returns
            ' normally once it is closed, so a caller cannot tell from the call that the theme
            ' stopped part way.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the yellow theme, with the same steps in the same order as SetAsSilver and the same
    ''' message and stop on any exception. The header gradient here is ForwardDiagonal, while the body
    ''' and all nodes use BackwardDiagonal.
    ''' </summary>
    Friend Sub SetAsYellow()
        Try
            ' This is the same guarded write as in SetAsSilver. The yellow header differs in its
            ' two back colours, its ForeColor of 0 and its gradient mode.
            If Not Me.mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If Me.mvarHeaderNode.ChildNodes.Count > 0 Then
                        If Me.mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;" & _
                                                                                                                            "FontSize:14;" & _
                                                                                                                            "FontStyle:Bold;" & _
                                                                                                                            "GraphicsUnit:Point;" & _
                                                                                                                            "BackColor1:8585215;" & _
                                                                                                                            "BackColor2:15132390;" & _
                                                                                                                            "ForeColor:0;" & _
                                                                                                                            "GradientMode:ForwardDiagonal;"
                        End If
                    End If
                End If
            End If
            ' The body back colours run from 12189695 to 8454143, and the same pair goes to
            ' MainPanel at the end. 8454143 reappears as the border of both connection types
            ' below.
            If Not Me.mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If Me.mvarBodyNode.ChildNodes.Count > 0 Then
                        If Me.mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:12189695;" & _
                                                                                                                            "BackColor2:8454143;" & _
                                                                                                                            "GradientMode:BackwardDiagonal;" & _
                                                                                                                            "SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each mvarItemLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not mvarItemLevel.SuperNodes Is Nothing Then
                        If mvarItemLevel.SuperNodes.Count > 0 Then
                            For Each mvarItem As SuperNode In mvarItemLevel.SuperNodes
                                Select Case mvarItem.SuperNodeType
                                    ' The connection group runs from 4194432 to 0, and a
                                    ' connection reverses the two. Both use ForeColor 16777215 and
                                    ' border 8454143.
                                    Case SuperNodeTypeEnum.cpConnectionGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                        "FontSize:8;" & _
                                                        "FontStyle:Bold;" & _
                                                        "GraphicsUnit:Point;" & _
                                                        "BackColor1:4194432;" & _
                                                        "BackColor2:0;" & _
                                                        "ForeColor:16777215;" & _
                                                        "BorderColor:8454143;" & _
                                                        "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpConnection
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:0;" & _
                                                      "BackColor2:4194432;" & _
                                                      "ForeColor:16777215;" & _
                                                      "BorderColor:8454143;" & _
                                                      "GradientMode:BackwardDiagonal;")

                                    ' The workspace pair swaps 20123 and 1158898 between group and
                                    ' member. Both use ForeColor 16777215 and border 65535, the
                                    ' border the silver theme gives every node type.
                                    Case SuperNodeTypeEnum.cpWorkspaceGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:20123;" & _
                                                       "BackColor2:1158898;" & _
                                                       "ForeColor:16777215;" & _
                                                       "BorderColor:65535;" & _
                                                       "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpWorkspace
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:1158898;" & _
                                                      "BackColor2:20123;" & _
                                                      "ForeColor:16777215;" & _
                                                      "BorderColor:65535;" & _
                                                      "GradientMode:BackwardDiagonal;")

                                    ' The report pair passes the text 8,25 as FontSize, where the
                                    ' other four types pass 8. Its back colours 8454143 and
                                    ' 16777215 swap between group and report, and both use border
                                    ' 32896 and ForeColor 0.
                                    Case SuperNodeTypeEnum.cpReportGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8,25;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:8454143;" & _
                                                       "BackColor2:16777215;" & _
                                                       "ForeColor:0;" & _
                                                       "BorderColor:32896;" & _
                                                       "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpReport
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                     "FontSize:8,25;" & _
                                                     "FontStyle:Bold;" & _
                                                     "GraphicsUnit:Point;" & _
                                                     "BackColor1:16777215;" & _
                                                     "BackColor2:8454143;" & _
                                                     "ForeColor:0;" & _
                                                     "BorderColor:32896;" & _
                                                     "GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' This is the same save, record and activate sequence as in SetAsSilver. If any of
            ' these throws, the yellow node styles and stored text remain, but PanelTop and
            ' MainPanel keep their previous look.
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            Call RecordChanges(True)
            If FormMain.MainForm.DCStartPage.IsHidden Then FormMain.MainForm.DCStartPage.Activate()
            ' This text matches the stored header text above, including the ForwardDiagonal mode.
            ' Both copies must change together.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" & _
                                                                        "FontSize:14;" & _
                                                                        "FontStyle:Bold;" & _
                                                                        "GraphicsUnit:Point;" & _
                                                                        "BackColor1:8585215;" & _
                                                                        "BackColor2:15132390;" & _
                                                                        "ForeColor:0;" & _
                                                                        "GradientMode:ForwardDiagonal;")
            ' The live body mirrors the stored body text written earlier in this method.
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:12189695;" & _
                                                                        "BackColor2:8454143;" & _
                                                                        "GradientMode:BackwardDiagonal;" & _
                                                                        "SuperNodeSize:NodeSizeMedium;")
            ' This single redraw shows the node, header and panel changes made above.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            ' As in the other themes, the message is shown and the Sub returns normally, with
            ' earlier steps kept.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the page with ClearPage, then saves connections, workspaces and reports, calls
    ''' RecordChanges with the caller's flag (True by default), and redraws. Unlike the themes, it
    ''' does not activate a hidden start page and does not touch the header or body style text. Any
    ''' exception shows its message and ends the method, and the steps already done stay applied.
    ''' </summary>
    Friend Sub ClearControlPanel(Optional ByVal MyRecordChange As Boolean = True)
        Try
            ' ClearPage runs first, so the saves and RecordChanges come after the page is emptied.
            ' If ClearPage throws, nothing is saved or recorded and there is no redraw.
            Me.ClearPage()
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            ' The caller's flag is passed straight through. A plain call with no argument passes
            ' True, the same value the theme methods always use.
            Call RecordChanges(MyRecordChange)
            ' No IsHidden check or Activate comes before this redraw, so the redraw is requested
            ' even when the start page is hidden.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same six steps as ClearControlPanel, in the same order and with the same Catch, and
    ''' takes the same optional flag with the same default of True. The two bodies are separate
    ''' copies, so an edit to one does not reach the other.
    ''' </summary>
    Friend Sub ClearControlPanel_Moj(Optional ByVal MyRecordChange As Boolean = True)
        Try
            Me.ClearPage()
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            ' The caller's flag goes through unchanged, exactly as in ClearControlPanel.
            Call RecordChanges(MyRecordChange)
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the black skin using the same guarded header and body writes, node loop, saves,
    ''' RecordChanges(True), activation, live styling and single redraw as the other themes. Any
    ''' exception shows its message and ends the method, and earlier steps stay applied. Unlike the
    ''' other themes, every one of the six node types receives identical style text.
    ''' </summary>
    Friend Sub SetAsBlackSkin()
        Try
            ' Header BackColor1 and BackColor2 are both 3026478, so the gradient runs between two
            ' equal colours. The header ForeColor 16694136 is also the body's second back colour.
            If Not Me.mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If Me.mvarHeaderNode.ChildNodes.Count > 0 Then
                        If Me.mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;" & _
                                                                                                                            "FontSize:14;" & _
                                                                                                                            "FontStyle:Bold;" & _
                                                                                                                            "GraphicsUnit:Point;" & _
                                                                                                                            "BackColor1:3026478;" & _
                                                                                                                            "BackColor2:3026478;" & _
                                                                                                                            "ForeColor:16694136;" & _
                                                                                                                            "GradientMode:BackwardDiagonal;"
                        End If
                    End If
                End If
            End If
            ' The body runs from 6118749 to 16694136. This text is repeated for MainPanel at the
            ' end of the method.
            If Not Me.mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If Me.mvarBodyNode.ChildNodes.Count > 0 Then
                        If Me.mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:6118749;" & _
                                                                                                                            "BackColor2:16694136;" & _
                                                                                                                            "GradientMode:BackwardDiagonal;" & _
                                                                                                                            "SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each mvarItemLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not mvarItemLevel.SuperNodes Is Nothing Then
                        If mvarItemLevel.SuperNodes.Count > 0 Then
                            For Each mvarItem As SuperNode In mvarItemLevel.SuperNodes
                                ' All six cases pass the same text: back colours and border are
                                ' all 4144959, ForeColor is 16694659 and GradientMode is None.
                                ' Because each type keeps its own case, one type can be given a
                                ' distinct look by editing only that case. Removing a case would
                                ' leave that type with whatever style it had before.
                                Select Case mvarItem.SuperNodeType
                                    Case SuperNodeTypeEnum.cpConnectionGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                        "FontSize:8;" & _
                                                        "FontStyle:Bold;" & _
                                                        "GraphicsUnit:Point;" & _
                                                        "BackColor1:4144959;" & _
                                                        "BackColor2:4144959;" & _
                                                        "ForeColor:16694659;" & _
                                                        "BorderColor:4144959;" & _
                                                        "GradientMode:None;")

                                    Case SuperNodeTypeEnum.cpConnection
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:4144959;" & _
                                                      "BackColor2:4144959;" & _
                                                      "ForeColor:16694659;" & _
                                                      "BorderColor:4144959;" & _
                                                      "GradientMode:None;")

                                    Case SuperNodeTypeEnum.cpWorkspaceGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:4144959;" & _
                                                       "BackColor2:4144959;" & _
                                                       "ForeColor:16694659;" & _
                                                       "BorderColor:4144959;" & _
                                                       "GradientMode:None;")

                                    Case SuperNodeTypeEnum.cpWorkspace
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                      "FontSize:8;" & _
                                                      "FontStyle:Bold;" & _
                                                      "GraphicsUnit:Point;" & _
                                                      "BackColor1:4144959;" & _
                                                      "BackColor2:4144959;" & _
                                                      "ForeColor:16694659;" & _
                                                      "BorderColor:4144959;" & _
                                                      "GradientMode:None;")

                                    Case SuperNodeTypeEnum.cpReportGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:4144959;" & _
                                                       "BackColor2:4144959;" & _
                                                       "ForeColor:16694659;" & _
                                                       "BorderColor:4144959;" & _
                                                       "GradientMode:None;")

                                    Case SuperNodeTypeEnum.cpReport
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                     "FontSize:8;" & _
                                                     "FontStyle:Bold;" & _
                                                     "GraphicsUnit:Point;" & _
                                                     "BackColor1:4144959;" & _
                                                     "BackColor2:4144959;" & _
                                                     "ForeColor:16694659;" & _
                                                     "BorderColor:4144959;" & _
                                                     "GradientMode:None;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' The saves run after the uniform node style has been applied. A failure here leaves
            ' the nodes dark, but PanelTop and MainPanel keep their old look.
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            Call RecordChanges(True)
            ' The check and activation come before the live header and body are styled, in the
            ' same order as in the other themes.
            If FormMain.MainForm.DCStartPage.IsHidden Then FormMain.MainForm.DCStartPage.Activate()
            ' This text is identical to the stored header string above, with equal back colours
            ' and BackwardDiagonal.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" & _
                                                                        "FontSize:14;" & _
                                                                        "FontStyle:Bold;" & _
                                                                        "GraphicsUnit:Point;" & _
                                                                        "BackColor1:3026478;" & _
                                                                        "BackColor2:3026478;" & _
                                                                        "ForeColor:16694136;" & _
                                                                        "GradientMode:BackwardDiagonal;")
            ' The live body repeats the stored body text from the top of the method.
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:6118749;" & _
                                                                        "BackColor2:16694136;" & _
                                                                        "GradientMode:BackwardDiagonal;" & _
                                                                        "SuperNodeSize:NodeSizeMedium;")
            ' One redraw shows all of the skin's changes together.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            ' The message is shown and the Sub returns normally, with any changes already made
            ' left in place.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the blue skin, with the same steps, order and stop with a message on exceptions as the other
    ''' themes. Its node styles come from the CP_ constants at the top of the class rather than
    ''' inline strings.
    ''' </summary>
    Friend Sub SetAsBlueSkin()
        Try
            ' The header uses a Horizontal gradient from 16311512 to 16567729 with ForeColor
            ' 8738874. 16311512 is also the body's second back colour below.
            If Not Me.mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If Me.mvarHeaderNode.ChildNodes.Count > 0 Then
                        If Me.mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;" & _
                                                                                                                            "FontSize:14;" & _
                                                                                                                            "FontStyle:Bold;" & _
                                                                                                                            "GraphicsUnit:Point;" & _
                                                                                                                            "BackColor1:16311512;" & _
                                                                                                                            "BackColor2:16567729;" & _
                                                                                                                            "ForeColor:8738874;" & _
                                                                                                                            "GradientMode:Horizontal;"
                        End If
                    End If
                End If
            End If
            ' The body runs from 15778214 to 16311512 with a Vertical gradient, unlike the
            ' header's Horizontal one.
            If Not Me.mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If Me.mvarBodyNode.ChildNodes.Count > 0 Then
                        If Me.mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:15778214;" & _
                                                                                                                            "BackColor2:16311512;" & _
                                                                                                                            "GradientMode:Vertical;" & _
                                                                                                                            "SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each mvarItemLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not mvarItemLevel.SuperNodes Is Nothing Then
                        If mvarItemLevel.SuperNodes.Count > 0 Then
                            For Each mvarItem As SuperNode In mvarItemLevel.SuperNodes
                                ' Each of the six types maps to its own constant, whose text goes
                                ' to ParseString as it is. Editing a constant changes only this
                                ' skin, since the other methods use inline strings. A type outside
                                ' these six keeps its previous style.
                                Select Case mvarItem.SuperNodeType
                                    Case SuperNodeTypeEnum.cpConnectionGroup
                                        mvarItem.ParseString(CP_CONNECTION_GROUP_STYLE)

                                    Case SuperNodeTypeEnum.cpConnection
                                        mvarItem.ParseString(CP_CONNECTION_STYLE)

                                    Case SuperNodeTypeEnum.cpWorkspaceGroup
                                        mvarItem.ParseString(CP_WORKSPACE_GROUP_STYLE)

                                    Case SuperNodeTypeEnum.cpWorkspace
                                        mvarItem.ParseString(CP_WORKSPACE_STYLE)

                                    Case SuperNodeTypeEnum.cpReportGroup
                                        mvarItem.ParseString(CP_REPORT_GROUP_STYLE)

                                    Case SuperNodeTypeEnum.cpReport
                                        mvarItem.ParseString(CP_REPORT_STYLE)
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' The saves follow the node loop, in the same order and with the same False argument
            ' as in every other method here.
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            Call RecordChanges(True)
            ' As elsewhere, activation comes before the live header and body are styled.
            If FormMain.MainForm.DCStartPage.IsHidden Then FormMain.MainForm.DCStartPage.Activate()
            ' This text matches the stored header text written at the start of this method.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" & _
                                                                        "FontSize:14;" & _
                                                                        "FontStyle:Bold;" & _
                                                                        "GraphicsUnit:Point;" & _
                                                                        "BackColor1:16311512;" & _
                                                                        "BackColor2:16567729;" & _
                                                                        "ForeColor:8738874;" & _
                                                                        "GradientMode:Horizontal;")
            ' This text matches the stored body text written at the start of this method.
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:15778214;" & _
                                                                        "BackColor2:16311512;" & _
                                                                        "GradientMode:Vertical;" & _
                                                                        "SuperNodeSize:NodeSizeMedium;")
            ' One final redraw, as in the other themes.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            ' The message is shown and the method ends, leaving earlier steps applied.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the silver skin, which is separate from SetAsSilver. It uses a header font of 16
    ''' instead of 14, a vertical header gradient and a horizontal body gradient. The steps, order
    ''' and stop with a message on exceptions match the other themes.
    ''' </summary>
    Friend Sub SetAsSilverSkin()
        Try
            ' The first header back colour, 11382189, is the same as in SetAsSilver, but the
            ' second colour and the ForeColor 7697781 differ.
            If Not Me.mvarHeaderNode Is Nothing Then
                If Not mvarHeaderNode.ChildNodes Is Nothing Then
                    If Me.mvarHeaderNode.ChildNodes.Count > 0 Then
                        If Me.mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarHeaderNode.ChildNodes(0), XmlCDataSection).Value = "FontFamily:Trebuchet MS;" & _
                                                                                                                            "FontSize:16;" & _
                                                                                                                            "FontStyle:Bold;" & _
                                                                                                                            "GraphicsUnit:Point;" & _
                                                                                                                            "BackColor1:11382189;" & _
                                                                                                                            "BackColor2:16775922;" & _
                                                                                                                            "ForeColor:7697781;" & _
                                                                                                                            "GradientMode:Vertical;"
                        End If
                    End If
                End If
            End If
            ' The body runs from 13881287 to 12632256. The same text goes to MainPanel at the end.
            If Not Me.mvarBodyNode Is Nothing Then
                If Not mvarBodyNode.ChildNodes Is Nothing Then
                    If Me.mvarBodyNode.ChildNodes.Count > 0 Then
                        If Me.mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                            CType(mvarBodyNode.ChildNodes(0), XmlCDataSection).Value = "BackColor1:13881287;" & _
                                                                                                                            "BackColor2:12632256;" & _
                                                                                                                            "GradientMode:Horizontal;" & _
                                                                                                                            "SuperNodeSize:NodeSizeMedium;"
                        End If
                    End If
                End If
            End If
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                For Each mvarItemLevel As SuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                    If Not mvarItemLevel.SuperNodes Is Nothing Then
                        If mvarItemLevel.SuperNodes.Count > 0 Then
                            For Each mvarItem As SuperNode In mvarItemLevel.SuperNodes
                                ' The report group copies the connection member's colours, from
                                ' 16775922 to 12171705. The report copies the connection group's
                                ' colours, from 12171705 to 16775922. So in this skin the report
                                ' pair is ordered the opposite way to the connection pair, and all
                                ' four share ForeColor 0 and border 14671839.
                                Select Case mvarItem.SuperNodeType
                                    Case SuperNodeTypeEnum.cpConnectionGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                        "FontSize:8;" & _
                                                        "FontStyle:Bold;" & _
                                                        "GraphicsUnit:Point;" & _
                                                        "BackColor1:12171705;" & _
                                                        "BackColor2:16775922;" & _
                                                        "ForeColor:0;" & _
                                                        "BorderColor:14671839;" & _
                                                        "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpConnection
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:16775922;" & _
                                                       "BackColor2:12171705;" & _
                                                       "ForeColor:0;" & _
                                                       "BorderColor:14671839;" & _
                                                       "GradientMode:BackwardDiagonal;")

                                    ' The workspace pair swaps 16777215 and 13882065 between group
                                    ' and member. Its border equals 13882065, and its ForeColor
                                    ' 7697781 matches the header's ForeColor.
                                    Case SuperNodeTypeEnum.cpWorkspaceGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                        "FontSize:8;" & _
                                                        "FontStyle:Bold;" & _
                                                        "GraphicsUnit:Point;" & _
                                                        "BackColor1:16777215;" & _
                                                        "BackColor2:13882065;" & _
                                                        "ForeColor:7697781;" & _
                                                        "BorderColor:13882065;" & _
                                                        "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpWorkspace
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                          "FontSize:8;" & _
                                                          "FontStyle:Bold;" & _
                                                          "GraphicsUnit:Point;" & _
                                                          "BackColor1:13882065;" & _
                                                          "BackColor2:16777215;" & _
                                                          "ForeColor:7697781;" & _
                                                          "BorderColor:13882065;" & _
                                                          "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpReportGroup
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                          "FontSize:8;" & _
                                                          "FontStyle:Bold;" & _
                                                          "GraphicsUnit:Point;" & _
                                                          "BackColor1:16775922;" & _
                                                          "BackColor2:12171705;" & _
                                                          "ForeColor:0;" & _
                                                          "BorderColor:14671839;" & _
                                                          "GradientMode:BackwardDiagonal;")

                                    Case SuperNodeTypeEnum.cpReport
                                        mvarItem.ParseString("FontFamily:Tahoma;" & _
                                                       "FontSize:8;" & _
                                                       "FontStyle:Bold;" & _
                                                       "GraphicsUnit:Point;" & _
                                                       "BackColor1:12171705;" & _
                                                       "BackColor2:16775922;" & _
                                                       "ForeColor:0;" & _
                                                       "BorderColor:14671839;" & _
                                                       "GradientMode:BackwardDiagonal;")
                                End Select
                            Next
                        End If
                    End If
                Next
            End If
            ' The saves run after every listed node type has taken the silver skin style.
            Call SaveConnection(False)
            Call SaveWorkspace(False)
            Call SaveReport(False)
            Call RecordChanges(True)
            ' Activation comes before the live header and body are styled, as in the other themes.
            If FormMain.MainForm.DCStartPage.IsHidden Then FormMain.MainForm.DCStartPage.Activate()
            ' This matches the stored header text above, with font size 16 and a Vertical
            ' gradient.
            FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" & _
                                                                        "FontSize:16;" & _
                                                                        "FontStyle:Bold;" & _
                                                                        "GraphicsUnit:Point;" & _
                                                                        "BackColor1:11382189;" & _
                                                                        "BackColor2:16775922;" & _
                                                                        "ForeColor:7697781;" & _
                                                                        "GradientMode:Vertical;")
            ' This matches the stored body text above, with a Horizontal gradient.
            FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:13881287;" & _
                                                                        "BackColor2:12632256;" & _
                                                                        "GradientMode:Horizontal;" & _
                                                                        "SuperNodeSize:NodeSizeMedium;")
            ' One redraw shows the whole skin at once.
            FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
        Catch ex As System.Exception
            ' As in every method in this file, only the message is shown, and the steps before the
            ' failure stay applied.
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
