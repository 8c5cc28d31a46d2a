' A control that shows subtotals for a query result in its own grid, placed under a header title.
' A caller passes a source grid and either a QueryTableResult or a QueryStaticResult to
' ExecuteSubtotals. That result then fills GridQueryResults from the source grid and is given the
' fixed row and column count fields, which RowCount and ColumnCount subtract. Recalculate runs on
' layout and whenever ShowHeaders changes, and stretches the grid over mvarPanelRect.
Imports System.ComponentModel
Imports GarroTix.UTILITY
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerSubTotalSource
    Inherits SuperHeaderControl
    Implements ILocalization

#Region " Windows Form Designer "

    ''' <summary>
    ''' Clears both stored results and sets both fixed counts to zero after designer setup, so
    ''' RowCount and ColumnCount equal the raw grid counts until subtotals are first run.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        mvarQueryTableResult = Nothing
        mvarQueryStaticResult = Nothing

        mvarFixedColumnCount = 0
        mvarFixedRowCount = 0

    End Sub

#End Region

#Region " Designer Variables "

#End Region

#Region " Public Properties "
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    ''' <summary>
    ''' Each ExecuteSubtotals overload sets only one of these two fields, so after calls of both
    ''' kinds both can hold a result at once.
    ''' </summary>
    Private mvarQueryTableResult As QueryTableResult
    Private mvarQueryStaticResult As QueryStaticResult
    ''' <summary>
    ''' Both counts are passed into ShowQueryResultsSubTotals and mark the leading rows and columns
    ''' that RowCount and ColumnCount leave out.
    ''' </summary>
    Private mvarFixedColumnCount As Int32
    Private mvarFixedRowCount As Int32

    Public ReadOnly Property QueryTableResult() As QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
    End Property
    Public ReadOnly Property QueryStaticResult() As QueryStaticResult
        Get
            Return mvarQueryStaticResult
        End Get
    End Property

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Lays out again only on a real change, so setting the same value twice does no extra
            ' work.
            If Not mvarShowHeaders = Value Then
                mvarShowHeaders = Value
                Recalculate(True)
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    Public Overridable ReadOnly Property SuperHeader() As SuperHeader
        Get
            Return SHTitle
        End Get
    End Property

    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property
    Public ReadOnly Property FixedColumnCount() As Int32
        Get
            Return mvarFixedColumnCount
        End Get
    End Property
    Public ReadOnly Property FixedRowCount() As Int32
        Get
            Return mvarFixedRowCount
        End Get
    End Property
    Public ReadOnly Property RowCount() As Int32
        Get
            ' For example, a grid of 12 rows with 2 fixed rows reports 10.
            Return GridQueryResults.Rows.Count - mvarFixedRowCount
        End Get
    End Property
    Public ReadOnly Property ColumnCount() As Int32
        Get
            Return GridQueryResults.Cols.Count - mvarFixedColumnCount
        End Get
    End Property


#End Region

    Protected mvarSelectedLanguage As LanguageEnum = LanguageEnum.Unknown
    Protected mvarCulture As System.Globalization.CultureInfo

#Region "Recalculate"
    ''' <summary>
    ''' The MyShowHeaders argument is ignored and the stored flag is passed to the base instead, so
    ''' header visibility always follows the ShowHeaders property.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        ' Skips grid placement while the grid has not been created yet.
        If GridQueryResults Is Nothing Then Exit Sub
        ' Runs after the base pass, so the grid takes mvarPanelRect as it stands once the base
        ' call is done.
        GridQueryResults.Location = New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
        GridQueryResults.Size = New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)

    End Sub
#End Region

    Public Overridable Sub ResetLocalization() Implements ILocalization.ResetLocalization
        ' Nothing here depends on language, so there is nothing to reset, and SelectedLanguage
        ' only stores its value.
        Exit Sub
    End Sub

    Public Overridable Property SelectedLanguage() As LanguageEnum Implements ILocalization.SelectedLanguage
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            mvarSelectedLanguage = Value
        End Set
    End Property


    Friend Sub InitialiseControlState()
        ' If the image list has no image at that index, the exception is swallowed and the title
        ' keeps no image.
        Try
            If ImageList16 IsNot Nothing Then
                SHTitle.Image = ImageList16.Images(156)
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region " Public Event Search "

    Public Overridable Sub ExecuteSubtotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                            ByRef MyQueryResult As QueryTableResult)
        ' The result is stored before rendering, so the QueryTableResult property returns it even
        ' if ShowQueryResultsSubTotals throws.
        mvarQueryTableResult = MyQueryResult
        MyQueryResult.ShowQueryResultsSubTotals( _
                        MyGridControl, _
                        GridQueryResults, _
                        mvarFixedColumnCount, _
                        mvarFixedRowCount)
    End Sub
    Public Overridable Sub ExecuteSubtotals(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                            ByRef MyQueryResult As QueryStaticResult)
        ' Same order as the table overload: the result is stored first and QueryStaticResult
        ' returns it even if rendering fails.
        mvarQueryStaticResult = MyQueryResult
        MyQueryResult.ShowQueryResultsSubTotals( _
                        MyGridControl, _
                        GridQueryResults, _
                        mvarFixedColumnCount, _
                        mvarFixedRowCount)
    End Sub

#End Region

End Class
End Namespace
