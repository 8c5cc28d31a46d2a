' Part of the main form. It turns the ribbon's Pareto and standard-deviation toggles into settings
' on the active document's query results, and it forwards the print and page-setup menu commands
' to the active document. The StDev click handler picks a branch by the active form's exact type
' name and switches graph settings off. It then checks that a graph source with a selected measure
' and a table source exist, and either refuses the mode when DoWeHavePairs is set or calls
' StDevClicked. The ParetoClicked and StDevClicked overloads keep the two modes exclusive across
' the ribbon toggles, the style keys, the result object and each member of QueryGraph2DAllMembers.
' Both the refusal and the normal path end with OnMenuGraph2DReset and SetGraph2DSettings(True),
' and the file also declares a small disposable holder of gradient colours, two delegate types and
' two enums.
#Region " Imports "

Option Strict On
Option Explicit On

Imports GarroTix.Authentication
Imports GarroTix.Exceptions
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Collections
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ADOMD
Imports GarroTix.Connectors.MSOlap80.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdQueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdDimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdServerSource
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Orion.Core
Imports C1.Win.C1Excel
Imports GarroTix.Utility.Ostalo
Imports GarroTix.Orion
Imports GarroTix.Controls.MSOlap80
Imports C1.Win.C1Input
Imports GarroTix.Forms.MSOlap80

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region " Class Declarations "

        ''' <summary>
        ''' Holds ten colours for a ribbon gradient, two for each of five parts: inside top, inside
        ''' bottom, fill top, fill bottom and border. It only stores them. Every field starts as
        ''' Color.Empty, and Dispose puts them back to that value.
        ''' </summary>
        Private Class RibbonGradientColors
            Implements IDisposable

            ''' <summary>
            ''' The 1 and 2 colours of each part are separate fields and nothing ties them together,
            ''' so one may be set while the other is still Color.Empty.
            ''' </summary>
            Private mvarInsideTop1 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarInsideTop2 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarInsideBottom1 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarInsideBottom2 As System.Drawing.Color = System.Drawing.Color.Empty


            Private mvarFillTop1 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarFillTop2 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarFillBottom1 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarFillBottom2 As System.Drawing.Color = System.Drawing.Color.Empty


            Private mvarBorder1 As System.Drawing.Color = System.Drawing.Color.Empty
            Private mvarBorder2 As System.Drawing.Color = System.Drawing.Color.Empty

            ''' <summary>
            ''' Leaves all ten colours as Color.Empty; callers fill them in through the properties
            ''' afterwards.
            ''' </summary>
            Public Sub New()
                ' MyBase.New
            End Sub

            ''' <summary>
            ''' Copies each argument into its field. Color is a structure, so the values are copied,
            ''' and later changes to the caller's variables don't reach this object.
            ''' </summary>
            Public Sub New(ByVal MyInsideTop1 As System.Drawing.Color, _
                           ByVal MyInsideTop2 As System.Drawing.Color, _
                           ByVal MyInsideBottom1 As System.Drawing.Color, _
                           ByVal MyInsideBottom2 As System.Drawing.Color, _
                           ByVal MyFillTop1 As System.Drawing.Color, _
                           ByVal MyFillTop2 As System.Drawing.Color, _
                           ByVal MyFillBottom1 As System.Drawing.Color, _
                           ByVal MyFillBottom2 As System.Drawing.Color, _
                           ByVal MyBorder1 As System.Drawing.Color, _
                           ByVal MyBorder2 As System.Drawing.Color)

                ' InsideTop
                ' --------------------------------
                mvarInsideTop1 = MyInsideTop1
                mvarInsideTop2 = MyInsideTop2
                ' InsideBottom
                ' --------------------------------
                mvarInsideBottom1 = MyInsideBottom1
                mvarInsideBottom2 = MyInsideBottom2

                ' FillTop
                ' --------------------------------
                mvarFillTop1 = MyFillTop1
                mvarFillTop2 = MyFillTop2
                ' FillBottom
                ' --------------------------------
                mvarFillBottom1 = MyFillBottom1
                mvarFillBottom2 = MyFillBottom2

                ' Border
                ' --------------------------------
                mvarBorder1 = MyBorder1
                mvarBorder2 = MyBorder2
            End Sub

            ''' <summary>
            ''' Like the other nine properties, a plain get and set with no check of disposedValue.
            ''' The colours can still be read and written after Dispose; a read then gives
            ''' Color.Empty until the value is set again.
            ''' </summary>
            Public Property InsideTop1() As System.Drawing.Color
                Get
                    Return mvarInsideTop1
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarInsideTop1 = value
                End Set
            End Property

            Public Property InsideTop2() As System.Drawing.Color
                Get
                    Return mvarInsideTop2
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarInsideTop2 = value
                End Set
            End Property


            Public Property InsideBottom1() As System.Drawing.Color
                Get
                    Return mvarInsideBottom1
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarInsideBottom1 = value
                End Set
            End Property

            Public Property InsideBottom2() As System.Drawing.Color
                Get
                    Return mvarInsideBottom2
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarInsideBottom2 = value
                End Set
            End Property

            Public Property FillTop1() As System.Drawing.Color
                Get
                    Return mvarFillTop1
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarFillTop1 = value
                End Set
            End Property

            Public Property FillTop2() As System.Drawing.Color
                Get
                    Return mvarFillTop2
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarFillTop2 = value
                End Set
            End Property


            Public Property FillBottom1() As System.Drawing.Color
                Get
                    Return mvarFillBottom1
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarFillBottom1 = value
                End Set
            End Property

            Public Property FillBottom2() As System.Drawing.Color
                Get
                    Return mvarFillBottom2
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarFillBottom2 = value
                End Set
            End Property


            Public Property Border1() As System.Drawing.Color
                Get
                    Return mvarBorder1
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarBorder1 = value
                End Set
            End Property

            Public Property Border2() As System.Drawing.Color
                Get
                    Return mvarBorder2
                End Get
                Set(ByVal value As System.Drawing.Color)
                    mvarBorder2 = value
                End Set
            End Property


            ''' <summary>
            ''' Makes a second Dispose call skip the reset, since the flag is set after the first
            ''' call whatever disposing was.
            ''' </summary>
            Private disposedValue As Boolean = False        ' To detect redundant calls
            ' IDisposable
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not Me.disposedValue Then
                    If disposing Then
                        Try
                            ' Resetting to Color.Empty makes a disposed object read the same as
                            ' one built with the parameterless constructor.
                            MyClass.mvarInsideTop1 = System.Drawing.Color.Empty
                            MyClass.mvarInsideTop2 = System.Drawing.Color.Empty
                            MyClass.mvarInsideBottom1 = System.Drawing.Color.Empty
                            MyClass.mvarInsideBottom2 = System.Drawing.Color.Empty


                            MyClass.mvarFillTop1 = System.Drawing.Color.Empty
                            MyClass.mvarFillTop2 = System.Drawing.Color.Empty
                            MyClass.mvarFillBottom1 = System.Drawing.Color.Empty
                            MyClass.mvarFillBottom2 = System.Drawing.Color.Empty


                            MyClass.mvarBorder1 = System.Drawing.Color.Empty
                            MyClass.mvarBorder2 = System.Drawing.Color.Empty

                        Catch ex As Exception
                            ' probably something failed to get created
                        End Try
                    End If
                End If
                ' Set outside both checks, so a call with disposing False also counts as done,
                ' although it reset nothing.
                Me.disposedValue = True
            End Sub
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Public Sub Dispose() Implements IDisposable.Dispose
                ' Runs the cleanup with disposing True, then tells the garbage collector not to
                ' run a finalizer for this object, as in the standard dispose pattern.
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub


        End Class

        ''' <summary>
        ''' Callback shape that receives a whole array of command strings in a single call.
        ''' </summary>
        Public Delegate Sub ExecuteCommandDelagate(ByVal commands() As String)

        ''' <summary>
        ''' Callback shape that receives one query string.
        ''' </summary>
        Public Delegate Sub ExecuteRemoteDelagate(ByVal query As String)

        ''' <summary>
        ''' No values are given, so they count up from zero in the order listed: Unknown is 0 and
        ''' WorkspaceExplorer is 5. A variable of this type that is never assigned reads as Unknown,
        ''' and reordering or inserting members changes the numbers for any code that stores them as
        ''' integers.
        ''' </summary>
        Public Enum Subsytem

            Unknown
            DashboardGenerator
            DynamicGenerator
            StaticGenerator
            HelpGenerator
            WorkspaceExplorer

        End Enum

        ''' <summary>
        ''' NothingToRecover is 0, so it is also the value of an unassigned variable of this type;
        ''' Done is 1 and DoneByReloadContent is 2.
        ''' </summary>
        Private Enum WorkspaceRecovery

            NothingToRecover
            Done
            DoneByReloadContent

        End Enum

#End Region

#Region " Handles "

#Region " Pareto "

        ''' <summary>
        ''' Applies the Pareto toggle's state to a query table source. Worked case with the toggle
        ''' pressed: DoWeHavePareto becomes True and the result's Pareto becomes True. Each member
        ''' gets IsPareto True and IsStDev False, and then the StDev toggle is released and
        ''' DoWeHaveStDev is written False. With the toggle released, only the Pareto values become
        ''' False.
        ''' </summary>
        Private Sub ParetoClicked(ByRef CPTS As CubePlayerResultsTableSource)
            Try
                ' A failure at any step, such as an InvalidCastException from this CType or a
                ' Nothing member collection in the loop, goes to the Catch and stops the remaining
                ' steps. Writes made before the failure stay in place.
                CType(CPTS, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHavePareto", RibbonToggleButtonPareto.Pressed)
                CType(CPTS, CubePlayerTableSource).QueryTableResult.Pareto = RibbonToggleButtonPareto.Pressed
                ' An empty collection skips the loop, but the style key and the result flag above
                ' are still written.
                For Each mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In CType(CPTS, CubePlayerTableSource).QueryTableResult.QueryGraph2DAllMembers
                    mymember.IsPareto = RibbonToggleButtonPareto.Pressed
                    ' Pressing Pareto clears StDev on each member in the same pass, which keeps
                    ' the two modes exclusive member by member.
                    If RibbonToggleButtonPareto.Pressed Then mymember.IsStDev = False
                Next
                ' The StDev toggle is released only after the loop, so the loop's reads of the
                ' Pareto toggle are not affected by it.
                If RibbonToggleButtonPareto.Pressed Then
                    RibbonToggleButtonStDev.Pressed = False
                    CType(CPTS, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveStDev", False)
                End If
            Catch ex As Exception
                E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same steps as the table overload, but on the static report's QueryStaticResult. The
        ''' compiler picks this overload when the argument's declared type is
        ''' CubePlayerStaticReportTableSource.
        ''' </summary>
        Private Sub ParetoClicked(ByRef CPTS As CubePlayerStaticReportTableSource)
            Try
                CType(CPTS, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePareto", RibbonToggleButtonPareto.Pressed)
                CType(CPTS, CubePlayerStaticReportBaseSource).QueryStaticResult.Pareto = RibbonToggleButtonPareto.Pressed
                For Each mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In CType(CPTS, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryGraph2DAllMembers
                    mymember.IsPareto = RibbonToggleButtonPareto.Pressed
                    If RibbonToggleButtonPareto.Pressed Then mymember.IsStDev = False
                Next
                If RibbonToggleButtonPareto.Pressed Then
                    RibbonToggleButtonStDev.Pressed = False
                    CType(CPTS, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveStDev", False)
                End If
            Catch ex As Exception
                E(ex)
            End Try
        End Sub

#End Region

#Region " StDev "

        ''' <summary>
        ''' Mirror of ParetoClicked for standard deviation. When pressed, DoWeHaveStDev and the
        ''' result's StDev become True, each member gets IsStDev True and IsPareto False, and the
        ''' Pareto toggle and DoWeHavePareto are turned off. When released, only the StDev values
        ''' become False.
        ''' </summary>
        Private Sub StDevClicked(ByRef CPTS As CubePlayerResultsTableSource)
            Try
                CType(CPTS, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHaveStDev", RibbonToggleButtonStDev.Pressed)
                CType(CPTS, CubePlayerTableSource).QueryTableResult.StDev = RibbonToggleButtonStDev.Pressed
                For Each mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In CType(CPTS, CubePlayerTableSource).QueryTableResult.QueryGraph2DAllMembers
                    mymember.IsStDev = RibbonToggleButtonStDev.Pressed
                    If RibbonToggleButtonStDev.Pressed Then mymember.IsPareto = False
                Next
                ' Only a press turns Pareto off. A release leaves the Pareto toggle and its style
                ' key as they were.
                If RibbonToggleButtonStDev.Pressed Then
                    RibbonToggleButtonPareto.Pressed = False
                    CType(CPTS, CubePlayerTableSource).IQueryTableStyle.SetValue("DoWeHavePareto", False)
                End If
            Catch ex As Exception
                E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Static report version of the same steps, writing to QueryStaticResult instead of
        ''' QueryTableResult.
        ''' </summary>
        Private Sub StDevClicked(ByRef CPTS As CubePlayerStaticReportTableSource)
            Try
                CType(CPTS, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHaveStDev", RibbonToggleButtonStDev.Pressed)
                CType(CPTS, CubePlayerStaticReportBaseSource).QueryStaticResult.StDev = RibbonToggleButtonStDev.Pressed
                For Each mymember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In CType(CPTS, CubePlayerStaticReportBaseSource).QueryStaticResult.QueryGraph2DAllMembers
                    mymember.IsStDev = RibbonToggleButtonStDev.Pressed
                    If RibbonToggleButtonStDev.Pressed Then mymember.IsPareto = False
                Next
                If RibbonToggleButtonStDev.Pressed Then
                    RibbonToggleButtonPareto.Pressed = False
                    CType(CPTS, CubePlayerStaticReportBaseSource).IQueryTableStyle.SetValue("DoWeHavePareto", False)
                End If
            Catch ex As Exception
                E(ex)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Handler for the StDev ribbon toggle. It does nothing when no document is active or the
        ''' active form has no Tag. Otherwise it switches graph settings off, runs the branch for
        ''' the form's type and switches them back on.
        ''' </summary>
        Private Sub RibbonToggleButtonStDev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonToggleButtonStDev.Click
            Dim AllYouHave As Decimal = 0
            Dim ErrorMessage As String = ""
            Dim DoWeHaveRows As Boolean = False
            Dim DoWeHaveMeasures As Boolean = False
            Dim DoWeHaveSliced As Boolean = False
            Dim DoWeHaveStaticReport As Boolean = False
            Dim DoWeHaveMatrix As Boolean = False
            Dim DoWeHaveColumns As Boolean = False
            If DockingManager.ActiveDocument Is Nothing Then
                'do nothing...
            Else
                ' This exit comes before SetGraph2DSettings(False), so an untagged document leaves
                ' graph settings untouched and nothing has to be switched back on.
                If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

                ' Stays off during the change. The refusal paths and the end of the method call
                ' SetGraph2DSettings(True) again, unless an exception escapes the Try blocks.
                Me.SetGraph2DSettings(False)
                ' Matched by full type name, so only these five exact classes are handled. A
                ' subclass or any other form matches no case and goes straight to the reset and
                ' SetGraph2DSettings(True) with no change to StDev.
                Select Case DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        ' These guards sit outside the Try. With no graph source or no selected
                        ' measure, the case is skipped silently and the toggle state is copied
                        ' nowhere.
                        If Not CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                                Try
                                    With CType(DockingManager.ActiveDocument, FormQueryDashboardSource)
                                        If Not .CubePlayerResultsTableSource Is Nothing Then
                                            ' DoWeHavePairs is read right after GraphSetTypes runs
                                            ' on this table source; when it is True, the StDev
                                            ' mode is refused instead of applied.
                                            GraphSetTypes(.CubePlayerResultsTableSource)
                                            If DoWeHavePairs Then
                                                ' Shows the warning and releases the StDev toggle
                                                ' before the graph reset that follows.
                                                ErrorMessagesGraphs("StDev", "")
                                                ' Before returning, the colour reset and
                                                ' SetGraph2DSettings(True) run here as they do below,
                                                ' so the graph settings are switched back on.
                                                ' ErrorMessagesGraphs has already un-pressed
                                                ' the StDev toggle.
                                                OnMenuGraph2DReset(Me, Nothing)
                                                SetGraph2DSettings(True)
                                                Exit Sub
                                            Else
                                                ' StDevClicked wraps its own steps in a Try, so
                                                ' errors inside it go to its own handler rather than
                                                ' to the Catch here.
                                                StDevClicked(.CubePlayerResultsTableSource)
                                            End If
                                        End If
                                    End With
                                Catch ex As Exception
                                    ' The message names the form kind. The case then ends, and
                                    ' control falls through to the reset and
                                    ' SetGraph2DSettings(True) below.
                                    MessageBox.Show("Graph2DPairMeasures - Dashbaord", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        '
                        ' graph settings - fix for the crash on change of colors.
                        ' ----------------------------------------------------------------------------
                        ' i need to set those setting back
                        ' the other part is the in the designer it self
                        '
                        If Not CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                                Try
                                    With CType(DockingManager.ActiveDocument, FormQueryDesignerSource)
                                        If Not .QueryTableResult Is Nothing Then
                                            GraphSetTypes(.CubePlayerResultsTableSource)
                                            If DoWeHavePairs Then
                                                ErrorMessagesGraphs("StDev", "")
                                                OnMenuGraph2DReset(Me, Nothing)
                                                SetGraph2DSettings(True)
                                                Exit Sub
                                            Else
                                                StDevClicked(.CubePlayerResultsTableSource)
                                            End If
                                        End If
                                    End With
                                Catch ex As Exception
                                    MessageBox.Show("Graph2DPairMeasures - Designer", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        If Not CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            If Not CType(CType(DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then
                                Try
                                    With CType(DockingManager.ActiveDocument, FormQueryResultsSource)
                                        If Not .QueryTableResult Is Nothing Then
                                            GraphSetTypes(.CubePlayerResultsTableSource)
                                            If DoWeHavePairs Then
                                                ErrorMessagesGraphs("StDev", "")
                                                OnMenuGraph2DReset(Me, Nothing)
                                                SetGraph2DSettings(True)
                                                Exit Sub
                                            Else
                                                StDevClicked(.CubePlayerResultsTableSource)
                                            End If
                                        End If
                                    End With

                                Catch ex As Exception
                                    MessageBox.Show("Graph2DPairMeasures - Query", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            ' For the static report forms, SelectedMeasure is read straight from
                            ' the graph source, without the cast to CubePlayerGraph2DSource used
                            ' in the other cases.
                            If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                                Try
                                    With CType(DockingManager.ActiveDocument, FormQueryStaticReportSingleSource)
                                        If Not .CubePlayerResultsTableSource Is Nothing Then
                                            GraphSetTypes(.CubePlayerResultsTableSource)
                                            If DoWeHavePairs Then
                                                ErrorMessagesGraphs("StDev", "")
                                                OnMenuGraph2DReset(Me, Nothing)
                                                SetGraph2DSettings(True)
                                                Exit Sub
                                            Else
                                                ' Which StDevClicked overload runs depends on the
                                                ' declared type of this form's
                                                ' CubePlayerResultsTableSource property.
                                                StDevClicked(.CubePlayerResultsTableSource)
                                            End If
                                        End If
                                    End With
                                Catch ex As Exception
                                    MessageBox.Show("Graph2DPairMeasures - StaticSingle", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                        End If
                    ' Same sequence as the single static report; only the form type and the error
                    ' text differ.
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            If Not CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.SelectedMeasure Is Nothing Then
                                Try
                                    With CType(DockingManager.ActiveDocument, FormQueryStaticReportMultiSource)
                                        If Not .CubePlayerResultsTableSource Is Nothing Then
                                            GraphSetTypes(.CubePlayerResultsTableSource)
                                            If DoWeHavePairs Then
                                                ErrorMessagesGraphs("StDev", "")
                                                OnMenuGraph2DReset(Me, Nothing)
                                                SetGraph2DSettings(True)
                                                Exit Sub
                                            Else
                                                StDevClicked(.CubePlayerResultsTableSource)
                                            End If
                                        End If
                                    End With
                                Catch ex As Exception
                                    MessageBox.Show("Graph2DPairMeasures - StaticMultiple", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End Try
                            End If
                        End If

                End Select

                ' If graph settings are changed then reset the graph color
                OnMenuGraph2DReset(Me, Nothing)

                ' Switches graph settings back on after any case, including a case that matched
                ' but changed nothing.
                SetGraph2DSettings(True)
            End If
        End Sub

#End Region

#Region "Helper functions"

        ''' <summary>
        ''' Shows the warning for a refused graph mode and releases the matching ribbon toggle, so
        ''' the button no longer shows as pressed. StDev releases the StDev toggle and Pareto
        ''' releases the Pareto toggle; any other Messagetype shows nothing and changes nothing.
        ''' </summary>
        Private Sub ErrorMessagesGraphs(ByVal Messagetype As String, ByVal GraphType As String)
            Select Case Messagetype
                Case "StDev"
                    ' Both cases show the same localized resource text with a period appended;
                    ' only the toggle that is released differs.
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00148_PARETO & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Runs only after the user closes the message box, since MessageBox.Show
                    ' blocks until then.
                    RibbonToggleButtonStDev.Pressed = False
                Case "Pareto"
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00148_PARETO & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    RibbonToggleButtonPareto.Pressed = False
            End Select
        End Sub

#End Region

#Region " Print "

        ''' <summary>
        ''' Prints the active document through its own print handler, as the Print command does for
        ''' the documents IsPrintDocumentEnabled lists; the ABC designer names its handler
        ''' OnPrintDocument.
        ''' </summary>
        Private Sub OnMenuFilePrintDocument(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFilePrintDocument.Click
            ' OnPrintDocument is tried only when the first forward returns False, so a document
            ' whose OnPrint is reached is not printed a second time.
            If Not ForwardToActiveDocument("OnPrint", Nothing, EventArgs.Empty) Then
                ForwardToActiveDocument("OnPrintDocument", Nothing, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Opens the active document's print preview, whose tool bar holds the page setup; a print
        ''' preview document is left as it is, since it shows that tool bar already.
        ''' </summary>
        Private Sub OnMenuFilePageSetup(ByVal sender As Object, ByVal e As EventArgs) Handles MenuFilePageSetup.Click
            ' The Boolean result is not checked here, so no fallback name is tried, unlike the
            ' print command.
            ForwardToActiveDocument("OnPrintSetup", Nothing, EventArgs.Empty)
        End Sub

#End Region

    End Class

End Namespace
