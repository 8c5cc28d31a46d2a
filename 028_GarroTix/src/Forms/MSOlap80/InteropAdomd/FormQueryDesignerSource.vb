' Declares the fields that make up a query designer form built on FormQueryResultsSource, and
' holds the designer-generated setup and teardown for it. Its members hold tab page indexes,
' dimension and data source panes, an editor, two function selectors, and a tab control with its
' pages. Dispose releases every non-null pane and control, setting each field to Nothing, and then
' disposes the designer component container. InitializeComponent sets the main panel background
' colour, font-based scaling, a 425 by 425 client size, and docks the form as a document.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd

#End Region

Namespace Forms.MSOlap80.InteropAdomd
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class FormQueryDesignerSource
        Inherits FormQueryResultsSource


        ''' <summary>
        ''' Tab page positions in the dimension browser, numbered from 0 to 4; member properties sit
        ''' at index 0 and standard dimensions at the highest index.
        ''' </summary>
        Protected Const TAB_PAGE_STANDARD_DIMENSION As Integer = 4
        Protected Const TAB_PAGE_TIME_DIMENSION As Integer = 3
        Protected Const TAB_PAGE_MEASURES As Integer = 2
        Protected Const TAB_PAGE_NAMED_SETS As Integer = 1
        Protected Const TAB_PAGE_MEMBER_PROPERTIES As Integer = 0

        Protected mvarQueryDesigner As QueryDesigner

#Region "Container Sources"
        ''' <summary>
        ''' Because these fields are declared WithEvents, any handlers attached through Handles
        ''' clauses follow the field, so setting a field to Nothing in Dispose also detaches them.
        ''' </summary>
        Protected WithEvents mvarStandardDimensionSource As QueryDesignerDimensionSource
        Protected WithEvents mvarTimeDimensionSource As QueryDesignerDimensionSource
        Protected WithEvents mvarMeasureDimensionSource As QueryDesignerDimensionSource
        Protected WithEvents mvarKPIDimensionSource As QueryDesignerDimensionSource
        Protected WithEvents mvarNamedSetDimensionSource As QueryDesignerDimensionSource
        Protected WithEvents mvarMemberPropertyDimensionSource As QueryDesignerMemberPropertySource


        ''' <summary>
        ''' The row, column, measure and filter panes share one type and are told apart only by
        ''' which field holds them.
        ''' </summary>
        Protected WithEvents mvarRowDataSource As QueryDesignerDataSource
        Protected WithEvents mvarColumnDataSource As QueryDesignerDataSource
        Protected WithEvents mvarMeasureDataSource As QueryDesignerDataSource
        Protected WithEvents mvarFilterDataSource As QueryDesignerDataSource

        Protected WithEvents mvarMemberPropertyDataSource As QueryDesignerMemberPropertyDataSource

        Protected WithEvents mvarQueryEditorSource As QueryDesignerEditorSource
        Protected WithEvents mvarQueryRowFunctionSelector As QueryDesignerFunctionSelector
        Protected WithEvents mvarQueryColumnFunctionSelector As QueryDesignerFunctionSelector
#End Region

#Region "Tabs"

        ''' <summary>
        ''' These pages are not disposed one by one in Dispose; only the tab control in
        ''' mvarTabDimensionBrowser is.
        ''' </summary>
        Protected mvarPageStandardDimensions As SuperTabPage
        Protected mvarPageTimeDimensions As SuperTabPage
        Protected mvarPageMeasures As SuperTabPage
        Protected mvarPageKPIs As SuperTabPage
        Protected mvarPageNamedSets As SuperTabPage
        Protected mvarPageMemberProperties As SuperTabPage

        Protected WithEvents mvarTabDimensionBrowser As SuperTabStandard
#End Region

        Protected mvarRecordChanges As Boolean


#Region "Local Cubes Parameters"

#End Region

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes sure the base form is disposed even if disposing one of the
            ' panes throws.
            Try
                ' Managed children are released only on an explicit Dispose call, not on the
                ' finalizer path where disposing is False.
                If disposing Then
                    ' Every field is checked for Nothing first, because a pane may never have been
                    ' created, and is cleared afterwards so that a second Dispose call skips it.
                    If Not mvarStandardDimensionSource Is Nothing Then
                        mvarStandardDimensionSource.Dispose()
                        mvarStandardDimensionSource = Nothing
                    End If

                    If Not mvarTimeDimensionSource Is Nothing Then
                        mvarTimeDimensionSource.Dispose()
                        mvarTimeDimensionSource = Nothing
                    End If

                    If Not mvarMeasureDimensionSource Is Nothing Then
                        mvarMeasureDimensionSource.Dispose()
                        mvarMeasureDimensionSource = Nothing
                    End If

                    If Not mvarKPIDimensionSource Is Nothing Then
                        mvarKPIDimensionSource.Dispose()
                        mvarKPIDimensionSource = Nothing
                    End If

                    If Not mvarNamedSetDimensionSource Is Nothing Then
                        mvarNamedSetDimensionSource.Dispose()
                        mvarNamedSetDimensionSource = Nothing
                    End If

                    If Not mvarMemberPropertyDimensionSource Is Nothing Then
                        mvarMemberPropertyDimensionSource.Dispose()
                        mvarMemberPropertyDimensionSource = Nothing
                    End If

                    ' The tab control is disposed after all the dimension source panes and before
                    ' the data source panes.
                    If Not mvarTabDimensionBrowser Is Nothing Then
                        mvarTabDimensionBrowser.Dispose()
                        mvarTabDimensionBrowser = Nothing
                    End If

                    If Not mvarRowDataSource Is Nothing Then
                        mvarRowDataSource.Dispose()
                        mvarRowDataSource = Nothing
                    End If

                    If Not mvarColumnDataSource Is Nothing Then
                        mvarColumnDataSource.Dispose()
                        mvarColumnDataSource = Nothing
                    End If

                    If Not mvarMeasureDataSource Is Nothing Then
                        mvarMeasureDataSource.Dispose()
                        mvarMeasureDataSource = Nothing
                    End If

                    If Not mvarFilterDataSource Is Nothing Then
                        mvarFilterDataSource.Dispose()
                        mvarFilterDataSource = Nothing
                    End If

                    ' The row function selector is released before the member property data pane,
                    ' while the column function selector comes after it.
                    If Not mvarQueryRowFunctionSelector Is Nothing Then
                        mvarQueryRowFunctionSelector.Dispose()
                        mvarQueryRowFunctionSelector = Nothing
                    End If

                    If Not mvarMemberPropertyDataSource Is Nothing Then
                        mvarMemberPropertyDataSource.Dispose()
                        mvarMemberPropertyDataSource = Nothing
                    End If

                    If Not mvarQueryColumnFunctionSelector Is Nothing Then
                        mvarQueryColumnFunctionSelector.Dispose()
                        mvarQueryColumnFunctionSelector = Nothing
                    End If

                    If Not mvarQueryEditorSource Is Nothing Then
                        mvarQueryEditorSource.Dispose()
                        mvarQueryEditorSource = Nothing
                    End If

                    ' Only disposes the designer component container, which the form owns; the
                    ' field is not cleared, unlike the pane fields above.
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                ' Runs whether disposing is True or False and whether or not a child Dispose
                ' failed, so the base class always gets its own cleanup.
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'MainPanelViewer
            '
            Me.MainPanelViewer.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
            '
            'FormQueryDesignerSource
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(425, 425)
            Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
            Me.Name = "FormQueryDesignerSource"
            Me.ShowHint = GarroTix.DockingManager.DockState.Document
            CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
