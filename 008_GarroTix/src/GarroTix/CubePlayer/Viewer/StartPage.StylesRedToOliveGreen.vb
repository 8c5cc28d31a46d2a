' Applies one of five fixed colour themes to the start page's dimension tree, one Friend Sub per
' theme, each following the same sequence of steps with its own values. Each method writes style
' text into the first CDATA child of the XML nodes held in mvarHeaderNode and mvarBodyNode,
' restyles the main panel's SuperNodes by their SuperNodeType, saves with SaveConnection,
' SaveWorkspace and SaveReport, and calls RecordChanges. It then activates the start page if it is
' hidden, gives PanelTop and MainPanel the same text written to the header and body XML, and
' redraws. Style travels everywhere as semicolon-terminated Key:Value text handed to ParseString
' or stored as CDATA. The two XML fields and the DCStartPage reached through FormMain.MainForm are
' shared by all five methods, so whichever theme method runs last decides what is stored and
' shown.
Imports System.Xml
Imports Cydalio.SuperLibrary.Controls.DimensionTree

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class StartPage

#Region "Tree's nodes' attributes"
#End Region
#Region "Adding the Red theme's function"

        ''' <summary>
        ''' Applies the Red theme. The steps run in a fixed order: rewrite the header and body XML
        ''' text, restyle every tree node by type, save connection, workspace and report, record the
        ''' change, show the start page if it is hidden, restyle the two panels, then redraw. An
        ''' exception at any step ends the method with a message, and the steps after it do not
        ''' run. The XML text can therefore already be changed while the saves have not happened.
        ''' </summary>
        Friend Sub SetAsRed()
            ' The Try covers every step, so any exception thrown here or inside the called save,
            ' record, activate, parse or redraw methods reaches the single Catch at the end
            ' instead of the caller.
            Try

                ' The header rewrite requires four conditions, tested from the outside in: the
                ' field is set, its ChildNodes list exists, the list has at least one entry, and
                ' that entry is a CDATA section. Each test reads only a member of an object the
                ' previous test showed to exist. Nested Ifs are used because VB's And evaluates
                ' both sides, and And in one condition could read ChildNodes of Nothing. If any
                ' test fails, the header XML keeps its old text and the method moves on to the
                ' body without any message.
                If Not mvarHeaderNode Is Nothing Then
                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                            ' This compares the exact runtime type rather than using TypeOf, and
                            ' only child 0 is looked at. If a text or whitespace node comes before
                            ' the CDATA section, the check fails and nothing is written, even
                            ' though a CDATA section follows.
                            If mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' Assigning Value replaces the whole CDATA content, so any key
                                ' that was in the old text but is not in this one is gone
                                ' afterwards. The header text holds eight keys: font family, size,
                                ' style and unit, two back colours, fore colour and gradient mode.
                                ' PanelTop.ParseString later receives exactly the same string,
                                ' which keeps the stored header and the live header in agreement;
                                ' a change to one of the two strings has to be copied to the
                                ' other.
                                CType(mvarHeaderNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:113;" + _
                               "BackColor2:12040191;" + _
                               "ForeColor:16777215;" + _
                               "GradientMode:ForwardDiagonal;"
                            End If
                        End If
                    End If
                End If

                ' The body node passes the same four nested checks as the header, with the same
                ' silent skip when one fails. Its text has no font keys, only the two back
                ' colours, the gradient mode and SuperNodeSize.
                If Not mvarBodyNode Is Nothing Then
                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                        If mvarBodyNode.ChildNodes.Count > 0 Then
                            If mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The string matches, character for character, the one
                                ' MainPanel.ParseString receives near the end of the method.
                                CType(mvarBodyNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "BackColor1:113;" + _
                               "BackColor2:13290239;" + _
                               "GradientMode:BackwardDiagonal;" + _
                               "SuperNodeSize:NodeSizeMedium;"
                            End If
                        End If
                    End If
                End If
                ' Every SuperNode in every SuperLevel of the main panel is restyled in place. A
                ' level whose SuperNodes is Nothing or empty is passed over. When the panel has no
                ' levels, the whole loop is skipped and the method goes straight to the saves.
                If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                    Dim mvarSuperLevel As SuperLevel
                    For Each mvarSuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If Not mvarSuperLevel.SuperNodes Is Nothing Then
                            If mvarSuperLevel.SuperNodes.Count > 0 Then
                                Dim mvarSuperNode As SuperNode
                                For Each mvarSuperNode In mvarSuperLevel.SuperNodes
                                    ' The style depends on SuperNodeType alone. With no Case Else,
                                    ' a node whose type is not one of the six listed keeps
                                    ' whatever style it had. The six strings form three pairs that
                                    ' are identical except that their two back colours are
                                    ' swapped: Level and Member, Property and NamedSet, Hierarchy
                                    ' and Dimension. For example, a LevelNode gets BackColor1 102
                                    ' and BackColor2 202, and a MemberNode gets 202 then 102.
                                    Select Case mvarSuperNode.SuperNodeType
                                        Case SuperNodeTypeEnum.LevelNode
                                            ' Every node string carries the same nine keys: font
                                            ' family, size, style and unit, two back colours, fore
                                            ' colour, border colour and gradient mode.
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:102;" + _
                                           "BackColor2:202;" + _
                                           "ForeColor:16777215;" + _
                                           "BorderColor:8454143;" + _
                                           "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.MemberNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:202;" + _
                                           "BackColor2:102;" + _
                                           "ForeColor:16777215;" + _
                                           "BorderColor:8454143;" + _
                                           "GradientMode:BackwardDiagonal;")
                                        ' Besides their back colours, Property and NamedSet nodes
                                        ' also differ from the other four types in text and
                                        ' border: ForeColor 0 and BorderColor 62194, where the
                                        ' Level, Member, Hierarchy and Dimension strings use
                                        ' 16777215 and 8454143.
                                        Case SuperNodeTypeEnum.PropertyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:11922941;" + _
                                           "BackColor2:15527167;" + _
                                           "ForeColor:0;" + _
                                           "BorderColor:62194;" + _
                                           "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.NamedSetNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:15527167;" + _
                                           "BackColor2:11922941;" + _
                                           "ForeColor:0;" + _
                                           "BorderColor:62194;" + _
                                           "GradientMode:BackwardDiagonal;")
                                        ' Hierarchy gets BackColor1 136 and BackColor2 255, and
                                        ' the Dimension case below reverses them.
                                        Case SuperNodeTypeEnum.HierarchyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:136;" + _
                                           "BackColor2:255;" + _
                                           "ForeColor:16777215;" + _
                                           "BorderColor:8454143;" + _
                                           "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.DimensionNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                           "FontSize:8;" + _
                                           "FontStyle:Bold;" + _
                                           "GraphicsUnit:Point;" + _
                                           "BackColor1:255;" + _
                                           "BackColor2:136;" + _
                                           "ForeColor:16777215;" + _
                                           "BorderColor:8454143;" + _
                                           "GradientMode:BackwardDiagonal;")
                                    End Select
                                Next
                            End If
                        End If
                    Next
                End If
                ' The saves run only after the header XML, the body XML and every node have taken
                ' the new style. They run in the order connection, workspace, report, each with
                ' False, and RecordChanges follows with True. What those flags select is decided
                ' inside those methods.
                SaveConnection(False)
                SaveWorkspace(False)
                SaveReport(False)
                RecordChanges(True)
                ' Activate is called only when IsHidden is True, so a start page that is already
                ' shown is not activated again. This comes before the two panels are restyled and
                ' the tree is redrawn.
                If FormMain.MainForm.DCStartPage.IsHidden = True Then
                    FormMain.MainForm.DCStartPage.Activate()
                End If
                ' The header panel gets the same text that went into the header CDATA above,
                ' gradient mode ForwardDiagonal included. This is the only theme string in the
                ' method that uses that mode.
                FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:113;" + _
                               "BackColor2:12040191;" + _
                               "ForeColor:16777215;" + _
                               "GradientMode:ForwardDiagonal;")
                ' The main panel gets the body text, including SuperNodeSize:NodeSizeMedium, which
                ' none of the node strings set.
                FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:113;" + _
                                                  "BackColor2:13290239;" + _
                                                  "GradientMode:BackwardDiagonal;" + _
                                                  "SuperNodeSize:NodeSizeMedium;")
                ' Redraw is the last call, so it runs after the node styles and both panel styles
                ' of this method have all been applied.
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
                ' Only the exception's message is shown, with the exclamation icon. The method
                ' then returns normally, so the caller cannot tell a failed theme change from a
                ' completed one.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

#End Region
#Region "Adding the Violet theme's function"
        ''' <summary>
        ''' Applies the Violet theme through the same steps and in the same order as SetAsRed, with
        ''' its own values. The header and body share the back colours 3342438 and 14465535, and
        ''' both use the BackwardDiagonal gradient.
        ''' </summary>
        Friend Sub SetAsViolet()
            ' As in SetAsRed, the first exception ends the method with a message. XML text and
            ' node styles already changed stay changed, and the saves and redraw after the failing
            ' step do not run.
            Try

                ' The header is rewritten only when the field, its ChildNodes, a first child and a
                ' CDATA type for that child are all present. The nesting keeps each check from
                ' touching Nothing.
                If Not mvarHeaderNode Is Nothing Then
                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                            If mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The PanelTop call near the end passes this exact string, so the
                                ' saved header and the drawn header match.
                                CType(mvarHeaderNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:3342438;" + _
                               "BackColor2:14465535;" + _
                               "ForeColor:16777215;" + _
                               "GradientMode:BackwardDiagonal;"
                            End If
                        End If
                    End If
                End If

                If Not mvarBodyNode Is Nothing Then
                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                        If mvarBodyNode.ChildNodes.Count > 0 Then
                            If mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The body text uses the same two back colours as the header, in
                                ' the same order, and is repeated verbatim for MainPanel below.
                                CType(mvarBodyNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "BackColor1:3342438;" + _
                               "BackColor2:14465535;" + _
                               "GradientMode:BackwardDiagonal;" + _
                               "SuperNodeSize:NodeSizeMedium;"
                            End If
                        End If
                    End If
                End If
                ' Each node in each level is restyled. Empty or missing node lists are skipped,
                ' and an empty level list skips the loop entirely.
                If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                    Dim mvarSuperLevel As SuperLevel
                    For Each mvarSuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If Not mvarSuperLevel.SuperNodes Is Nothing Then
                            If mvarSuperLevel.SuperNodes.Count > 0 Then
                                Dim mvarSuperNode As SuperNode
                                For Each mvarSuperNode In mvarSuperLevel.SuperNodes
                                    ' Node types other than the six cases keep their old style.
                                    ' Level and Member swap the back colours 0 and 4194432, with
                                    ' fore colour 16777215 and border 8454143 for both.
                                    Select Case mvarSuperNode.SuperNodeType
                                        Case SuperNodeTypeEnum.LevelNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                               "FontSize:8,25;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:0;" + _
                               "BackColor2:4194432;" + _
                               "ForeColor:16777215;" + _
                               "BorderColor:8454143;" + _
                               "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.MemberNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8,25;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:4194432;" + _
                              "BackColor2:0;" + _
                              "ForeColor:16777215;" + _
                              "BorderColor:8454143;" + _
                              "GradientMode:BackwardDiagonal;")
                                        ' Property and NamedSet swap 16762111 and 4194432. Both
                                        ' use ForeColor 2162687 and BorderColor 16777215, which no
                                        ' other node type in this theme uses.
                                        Case SuperNodeTypeEnum.PropertyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16762111;" + _
                              "BackColor2:4194432;" + _
                              "ForeColor:2162687;" + _
                              "BorderColor:16777215;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.NamedSetNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:4194432;" + _
                              "BackColor2:16762111;" + _
                              "ForeColor:2162687;" + _
                              "BorderColor:16777215;" + _
                              "GradientMode:BackwardDiagonal;")
                                        ' Hierarchy and Dimension swap 4194432 and 7078105, with
                                        ' the same fore and border colours as Level and Member.
                                        Case SuperNodeTypeEnum.HierarchyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:4194432;" + _
                              "BackColor2:7078105;" + _
                              "ForeColor:16777215;" + _
                              "BorderColor:8454143;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.DimensionNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:7078105;" + _
                              "BackColor2:4194432;" + _
                              "ForeColor:16777215;" + _
                              "BorderColor:8454143;" + _
                              "GradientMode:BackwardDiagonal;")
                                    End Select
                                Next
                            End If
                        End If
                    Next
                End If
                ' The saves, then RecordChanges, follow the same order and flags as in SetAsRed,
                ' and they run only after the XML and node styles above have all been set.
                SaveConnection(False)
                SaveWorkspace(False)
                SaveReport(False)
                RecordChanges(True)
                ' The page is activated only when it is hidden, and that happens before the panel
                ' styles and the redraw.
                If FormMain.MainForm.DCStartPage.IsHidden = True Then
                    FormMain.MainForm.DCStartPage.Activate()
                End If
                ' Identical to the header CDATA text written at the top of this method.
                FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:3342438;" + _
                               "BackColor2:14465535;" + _
                               "ForeColor:16777215;" + _
                               "GradientMode:BackwardDiagonal;")
                ' Identical to the body CDATA text, so the stored body style and the main panel
                ' match.
                FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:3342438;" + _
                                                  "BackColor2:14465535;" + _
                                                  "GradientMode:BackwardDiagonal;" + _
                                                  "SuperNodeSize:NodeSizeMedium;")
                ' The redraw comes after every style this method sets.
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
                ' Reports the failure by message only, and the caller sees a normal return.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub

#End Region
#Region "Adding the White theme's function"
        ''' <summary>
        ''' Applies the White theme with the same steps as SetAsRed. It is the only theme here that
        ''' uses the Vertical gradient for header and body. The header's two back colours are the
        ''' body's in reverse order: 16777215 then 12632256 for the header, 12632256 then 16777215
        ''' for the body.
        ''' </summary>
        Friend Sub SetAsWhite()
            ' Any exception ends the method at the failing step with a message. Changes made
            ' before that step are kept.
            Try

                ' The same four nested checks guard the header rewrite. If one fails, the header
                ' XML is left untouched without notice.
                If Not mvarHeaderNode Is Nothing Then
                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                            If mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The header text sets ForeColor 0 and GradientMode Vertical, and
                                ' PanelTop receives the same string later.
                                CType(mvarHeaderNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:16777215;" + _
                               "BackColor2:12632256;" + _
                               "ForeColor:0;" + _
                               "GradientMode:Vertical;"
                            End If
                        End If
                    End If
                End If

                ' The body node is guarded the same way as the header.
                If Not mvarBodyNode Is Nothing Then
                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                        If mvarBodyNode.ChildNodes.Count > 0 Then
                            If mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The body puts 12632256 first, the reverse of the header's order,
                                ' and MainPanel receives this same text.
                                CType(mvarBodyNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "BackColor1:12632256;" + _
                               "BackColor2:16777215;" + _
                               "GradientMode:Vertical;" + _
                               "SuperNodeSize:NodeSizeMedium;"
                            End If
                        End If
                    End If
                End If
                ' All nodes of all levels are visited, and levels with missing or empty node lists
                ' are skipped.
                If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                    Dim mvarSuperLevel As SuperLevel
                    For Each mvarSuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If Not mvarSuperLevel.SuperNodes Is Nothing Then
                            If mvarSuperLevel.SuperNodes.Count > 0 Then
                                Dim mvarSuperNode As SuperNode
                                For Each mvarSuperNode In mvarSuperLevel.SuperNodes
                                    ' All six cases here pass the same string, with both back
                                    ' colours 16777215, ForeColor 0 and BorderColor 0. The Select
                                    ' therefore only decides whether a node is restyled at all. A
                                    ' node of any other type still keeps its previous style.
                                    Select Case mvarSuperNode.SuperNodeType
                                        Case SuperNodeTypeEnum.LevelNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                               "FontSize:8;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:16777215;" + _
                               "BackColor2:16777215;" + _
                               "ForeColor:0;" + _
                               "BorderColor:0;" + _
                               "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.MemberNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16777215;" + _
                              "BackColor2:16777215;" + _
                              "ForeColor:0;" + _
                              "BorderColor:0;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.PropertyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16777215;" + _
                              "BackColor2:16777215;" + _
                              "ForeColor:0;" + _
                              "BorderColor:0;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.NamedSetNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16777215;" + _
                              "BackColor2:16777215;" + _
                              "ForeColor:0;" + _
                              "BorderColor:0;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.HierarchyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16777215;" + _
                              "BackColor2:16777215;" + _
                              "ForeColor:0;" + _
                              "BorderColor:0;" + _
                              "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.DimensionNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                              "FontSize:8;" + _
                              "FontStyle:Bold;" + _
                              "GraphicsUnit:Point;" + _
                              "BackColor1:16777215;" + _
                              "BackColor2:16777215;" + _
                              "ForeColor:0;" + _
                              "BorderColor:0;" + _
                              "GradientMode:BackwardDiagonal;")
                                    End Select
                                Next
                            End If
                        End If
                    Next
                End If
                ' Connection, workspace and report are saved with False, then RecordChanges with
                ' True, after all restyling, as in the other themes.
                SaveConnection(False)
                SaveWorkspace(False)
                SaveReport(False)
                RecordChanges(True)
                ' Activation happens only for a hidden page and precedes the panel restyle.
                If FormMain.MainForm.DCStartPage.IsHidden = True Then
                    FormMain.MainForm.DCStartPage.Activate()
                End If
                ' Matches the header CDATA text exactly.
                FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:16777215;" + _
                               "BackColor2:12632256;" + _
                               "ForeColor:0;" + _
                               "GradientMode:Vertical;")
                ' Matches the body CDATA text exactly.
                FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:12632256;" + _
                                                  "BackColor2:16777215;" + _
                                                  "GradientMode:Vertical;" + _
                                                  "SuperNodeSize:NodeSizeMedium;")
                ' Redrawn once all node and panel styles of this method are set.
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
                ' The message is shown and the method returns normally.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub
#End Region
#Region "Adding the Brown theme's function"
        ''' <summary>
        ''' Applies the Brown theme with the same steps as SetAsRed. Header and body share
        ''' BackColor1 16512 and BackColor2 16777215. The header's ForeColor is written as the
        ''' negative integer text -2147483641 and passed unchanged to PanelTop.
        ''' </summary>
        Friend Sub SetAsBrown()
            ' The first exception stops the remaining steps and shows its message. Any XML or node
            ' change made before it remains.
            Try

                ' Same four nested guards as the other themes: field, ChildNodes, a first child,
                ' CDATA type.
                If Not mvarHeaderNode Is Nothing Then
                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                            If mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The same string reaches PanelTop.ParseString near the end.
                                CType(mvarHeaderNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:16512;" + _
                               "BackColor2:16777215;" + _
                               "ForeColor:-2147483641;" + _
                               "GradientMode:BackwardDiagonal;"
                            End If
                        End If
                    End If
                End If

                If Not mvarBodyNode Is Nothing Then
                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                        If mvarBodyNode.ChildNodes.Count > 0 Then
                            If mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' The same string reaches MainPanel.ParseString near the end.
                                CType(mvarBodyNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "BackColor1:16512;" + _
                               "BackColor2:16777215;" + _
                               "GradientMode:BackwardDiagonal;" + _
                               "SuperNodeSize:NodeSizeMedium;"
                            End If
                        End If
                    End If
                End If
                ' Every node in every non-empty level is restyled, and an empty level list skips
                ' the loop.
                If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                    Dim mvarSuperLevel As SuperLevel
                    For Each mvarSuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If Not mvarSuperLevel.SuperNodes Is Nothing Then
                            If mvarSuperLevel.SuperNodes.Count > 0 Then
                                Dim mvarSuperNode As SuperNode
                                For Each mvarSuperNode In mvarSuperLevel.SuperNodes
                                    ' Node types not named below keep their style. All six strings
                                    ' here use BorderColor 65535.
                                    Select Case mvarSuperNode.SuperNodeType
                                        ' Level and Member swap the back colours 20123 and
                                        ' 1158898, with fore colour 16777215.
                                        Case SuperNodeTypeEnum.LevelNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:20123;" + _
                                                                      "BackColor2:1158898;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.MemberNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:1158898;" + _
                                                                      "BackColor2:20123;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        ' Property and NamedSet swap 16512 and 12582911 and also
                                        ' use fore colour 16777215.
                                        Case SuperNodeTypeEnum.PropertyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:16512;" + _
                                                                      "BackColor2:12582911;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.NamedSetNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:12582911;" + _
                                                                      "BackColor2:16512;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        ' Unlike the Red, Violet and Olive Green themes, Hierarchy
                                        ' and Dimension get identical strings here, 23479 then
                                        ' 16777215 with ForeColor 0, so the two types look the
                                        ' same in this theme.
                                        Case SuperNodeTypeEnum.HierarchyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:23479;" + _
                                                                      "BackColor2:16777215;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.DimensionNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:23479;" + _
                                                                      "BackColor2:16777215;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                    End Select
                                Next
                            End If
                        End If
                    Next
                End If
                ' The saves and RecordChanges run in the same order with the same flags as in
                ' SetAsRed.
                SaveConnection(False)
                SaveWorkspace(False)
                SaveReport(False)
                RecordChanges(True)
                ' Activation only for a hidden page, before the panel styles are applied.
                If FormMain.MainForm.DCStartPage.IsHidden = True Then
                    FormMain.MainForm.DCStartPage.Activate()
                End If
                ' Identical to the header CDATA text, including the negative ForeColor.
                FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:16512;" + _
                               "BackColor2:16777215;" + _
                               "ForeColor:-2147483641;" + _
                               "GradientMode:BackwardDiagonal;")
                ' Identical to the body CDATA text.
                FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:16512;" + _
                                                  "BackColor2:16777215;" + _
                                                  "GradientMode:BackwardDiagonal;" + _
                                                  "SuperNodeSize:NodeSizeMedium;")
                ' The final redraw after all styles of this method are set.
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
                ' The message is shown and control returns to the caller normally.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End Sub
#End Region
#Region "Adding the Olive Green theme's function"
        ''' <summary>
        ''' Applies the Olive Green theme with the same steps as SetAsRed. It is the only theme here
        ''' whose header and body begin with different colours: the header uses BackColor1 35980 and
        ''' the body 32896, while both end with 16777215.
        ''' </summary>
        Friend Sub SetAsOliveGreen()
            ' As in the other themes, an exception ends the method with its message, after
            ' whatever changes already happened.
            Try

                ' The header CDATA is rewritten only when all four nested checks pass, and is
                ' otherwise left alone.
                If Not mvarHeaderNode Is Nothing Then
                    If Not mvarHeaderNode.ChildNodes Is Nothing Then
                        If mvarHeaderNode.ChildNodes.Count > 0 Then
                            If mvarHeaderNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' PanelTop receives this exact text later, including BackColor1
                                ' 35980 and the negative ForeColor value.
                                CType(mvarHeaderNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "FontFamily:Trebuchet MS;" + _
                               "FontSize:14;" + _
                               "FontStyle:Bold;" + _
                               "GraphicsUnit:Point;" + _
                               "BackColor1:35980;" + _
                               "BackColor2:16777215;" + _
                               "ForeColor:-2147483641;" + _
                               "GradientMode:BackwardDiagonal;"
                            End If
                        End If
                    End If
                End If

                If Not mvarBodyNode Is Nothing Then
                    If Not mvarBodyNode.ChildNodes Is Nothing Then
                        If mvarBodyNode.ChildNodes.Count > 0 Then
                            If mvarBodyNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                ' MainPanel receives this exact text later, with BackColor1 32896.
                                CType(mvarBodyNode.ChildNodes(0), System.Xml.XmlCDataSection).Value = "BackColor1:32896;" + _
                               "BackColor2:16777215;" + _
                               "GradientMode:BackwardDiagonal;" + _
                               "SuperNodeSize:NodeSizeMedium;"
                            End If
                        End If
                    End If
                End If
                ' Every node in every level with a non-empty node list is restyled, and no levels
                ' means no node work.
                If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count > 0 Then
                    Dim mvarSuperLevel As SuperLevel
                    For Each mvarSuperLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                        If Not mvarSuperLevel.SuperNodes Is Nothing Then
                            If mvarSuperLevel.SuperNodes.Count > 0 Then
                                Dim mvarSuperNode As SuperNode
                                For Each mvarSuperNode In mvarSuperLevel.SuperNodes
                                    ' Node types outside the six cases keep their old style. All
                                    ' six strings use BorderColor 65535.
                                    Select Case mvarSuperNode.SuperNodeType

                                        Case SuperNodeTypeEnum.LevelNode
                                            ' Level gets 5614250 then 2642257, and Member below
                                            ' gets the reverse, both with ForeColor 16777215.
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:5614250;" + _
                                                                      "BackColor2:2642257;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.MemberNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:2642257;" + _
                                                                      "BackColor2:5614250;" + _
                                                                      "ForeColor:16777215;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        ' Property and NamedSet swap 4227200 and 11796479 and use
                                        ' ForeColor 0.
                                        Case SuperNodeTypeEnum.PropertyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:4227200;" + _
                                                                      "BackColor2:11796479;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.NamedSetNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:11796479;" + _
                                                                      "BackColor2:4227200;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        ' Hierarchy gets 489570 then 16777215, and Dimension below
                                        ' gets the reverse, both with ForeColor 0.
                                        Case SuperNodeTypeEnum.HierarchyNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:489570;" + _
                                                                      "BackColor2:16777215;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")
                                        Case SuperNodeTypeEnum.DimensionNode
                                            mvarSuperNode.ParseString("FontFamily:Tahoma;" + _
                                                                      "FontSize:8;" + _
                                                                      "FontStyle:Bold;" + _
                                                                      "GraphicsUnit:Point;" + _
                                                                      "BackColor1:16777215;" + _
                                                                      "BackColor2:489570;" + _
                                                                      "ForeColor:0;" + _
                                                                      "BorderColor:65535;" + _
                                                                      "GradientMode:BackwardDiagonal;")

                                    End Select
                                Next
                            End If
                        End If
                    Next
                End If
                ' Same save order and flags as the other themes, and only after all restyling is
                ' done.
                SaveConnection(False)
                SaveWorkspace(False)
                SaveReport(False)
                RecordChanges(True)
                ' The page is activated only when hidden, before the two panels are restyled.
                If FormMain.MainForm.DCStartPage.IsHidden = True Then
                    FormMain.MainForm.DCStartPage.Activate()
                End If
                ' Matches the header CDATA text, so the header's first colour is 35980 here too.
                FormMain.MainForm.DCStartPage.PanelTop.ParseString("FontFamily:Trebuchet MS;" + _
                                                 "FontSize:14;" + _
                                                 "FontStyle:Bold;" + _
                                                 "GraphicsUnit:Point;" + _
                                                 "BackColor1:35980;" + _
                                                 "BackColor2:16777215;" + _
                                                 "ForeColor:-2147483641;" + _
                                                 "GradientMode:BackwardDiagonal;")
                ' Matches the body CDATA text, so the main panel's first colour is 32896, not the
                ' header's 35980.
                FormMain.MainForm.DCStartPage.MainPanel.ParseString("BackColor1:32896;" + _
                                                  "BackColor2:16777215;" + _
                                                  "GradientMode:BackwardDiagonal;" + _
                                                  "SuperNodeSize:NodeSizeMedium;")
                ' The redraw follows every style this method sets.
                FormMain.MainForm.DCStartPage.MainPanel.Redraw(True)
            Catch ex As Exception
                ' Only the message is reported, and the method returns normally.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try

        End Sub
#End Region
    End Class
End Namespace
