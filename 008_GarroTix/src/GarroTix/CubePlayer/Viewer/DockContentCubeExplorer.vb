' Shows one SuperTabStandard control filling this dock content and answers F1 with a help topic.
' The topic depends on the type of the docking manager's active document form and on the tab's
' selected page. ViewItem replaces whatever is hosted. OnMeKeyDown reads Controls(0), so it only
' finds a help topic after ViewItem has added a tab. KeyPreview lets the form see F1 before the
' hosted tab control consumes it.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.SmallViews
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Sources
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.Miscellaneous
Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.Recyclers
Imports GarroTix.CubePlayer.Features

Namespace GarroTix.CubePlayer.Viewer
Public Class DockContentCubeExplorer

    Public Sub New()
        MyBase.New()

        'This call is used by the Windows Form Designer.
        InitializeComponent()

        ' Without this the form's KeyDown would not fire while focus sits inside the hosted tab,
        ' and OnMeKeyDown could not catch F1 there.
        KeyPreview = True

    End Sub

    ''' <summary>
    ''' Clearing first keeps at most one hosted control, so Controls(0) in the F1 handler is the tab
    ''' passed here. Passing Nothing leaves the content empty, and F1 then stops at the Count check.
    ''' The ByRef argument is never reassigned.
    ''' </summary>
    Friend Sub ViewItem(ByRef MySource As GarroTix.Controls.ControlBase.SuperTabStandard)

        Me.Controls.Clear()

        If MySource Is Nothing Then
            Return
        End If

        ' Fill docking plus BringToFront makes the tab cover the whole client area and sit on top
        ' of the z-order.
        MySource.Dock = DockStyle.Fill


        Me.Controls.Add(MySource)
        MySource.BringToFront()

    End Sub

    ''' <summary>
    ''' Only F1 does anything. Each missing piece of context ends the handler silently, and any
    ''' exception raised while choosing or opening the help topic is caught and dropped, so the key
    ''' press never throws out of the handler.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'F1 key
        If e.KeyCode = Keys.F1 Then
            Try

                If Me.Controls Is Nothing Then
                    Return
                End If

                If Me.Controls.Count <= 0 Then
                    Return
                End If

                ' The help context comes from the active document window, not from this panel, so
                ' the topic follows whichever document the user last activated.
                If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
                    Return
                End If

                ' A form with no Tag gets no help, even though the Tag value itself is not read
                ' afterwards.
                If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
                    Return
                End If

                'case of Query designer Source
                If Me.Controls(0).GetType Is GetType(GarroTix.Controls.ControlBase.SuperTabStandard) Then
                    If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then

                        Dim superTab As GarroTix.Controls.ControlBase.SuperTabStandard = Me.Controls(0)

                        If superTab.SuperTabPages Is Nothing Then
                            Return
                        End If

                        If superTab.SuperTabPages.Count <= 0 Then
                            Return
                        End If

                        ' For the query designer, the page order is row, column, filter, result
                        ' preview, graph preview, MDX command. For example, index 3 opens the
                        ' result preview topic. An index outside 0 to 5, such as -1 with no
                        ' selection, matches no case and shows nothing.
                        Select Case superTab.SelectedPageIndex

                            Case 0
                                'ROW DATA
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_RWDATAP, FormMain.MainForm.SelectedLanguage)
                                Exit Select

                            Case 1
                                'COLUMN DATA
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_COLDATA, FormMain.MainForm.SelectedLanguage)
                                Exit Select

                            Case 2
                                'FILTER DATA
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_FILTERDATA, FormMain.MainForm.SelectedLanguage)
                                Exit Select

                            Case 3
                                'QUERY RESULT PREVIEW
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_RESULTPREVIEW, FormMain.MainForm.SelectedLanguage)
                                Exit Select

                            Case 4
                                'QUERY RESULT GRAPH PREVIEW
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_RECULTGRAPHPRVW, FormMain.MainForm.SelectedLanguage)
                                Exit Select

                            Case 5
                                'MDX Command
                                Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_MDXCOMMAND, FormMain.MainForm.SelectedLanguage)
                                Exit Select
                        End Select

                    Else
                        'Mdx Query
                        If Me.Controls(0).GetType Is GetType(GarroTix.Controls.ControlBase.SuperTabStandard) Then
                            ' The MDX query source uses its own page order, so the same index
                            ' opens a different topic. For example, index 0 is the MDX command
                            ' page here, while in the designer that page is index 5.
                            If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then

                                Dim superTab As GarroTix.Controls.ControlBase.SuperTabStandard = Me.Controls(0)

                                If superTab.SuperTabPages Is Nothing Then
                                    Return
                                End If

                                If superTab.SuperTabPages.Count <= 0 Then
                                    Return
                                End If

                                ' Only indices 0 to 3 map to topics here. Any higher index opens
                                ' no help.
                                Select Case superTab.SelectedPageIndex

                                    Case 0
                                        'MDX Command
                                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_MDXCOMMAND, FormMain.MainForm.SelectedLanguage)
                                        Exit Select

                                    Case 1
                                        'QUERY RESULT PREVIEW
                                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_RESULTPREVIEW, FormMain.MainForm.SelectedLanguage)
                                        Exit Select

                                    Case 2
                                        'QUERY RESULT GRAPH PREVIEW
                                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_RECULTGRAPHPRVW, FormMain.MainForm.SelectedLanguage)
                                        Exit Select

                                    Case 3
                                        'MDX QUERY RESULTS
                                        Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Constants.HTMLHelp.Mappings.IDH_CPQUERY_MDXRESULTS, FormMain.MainForm.SelectedLanguage)
                                        Exit Select

                                End Select

                            End If
                        End If
                    End If
                End If

            Catch ex As System.Exception

            End Try
        End If

    End Sub

End Class
End Namespace
