' A popup form that lists the service instances found on one server and lets the user pick one.
' The constructor builds two service filters, and InitailiseConnectionsState must then be called
' to set the localized texts and fill the list. A mouse press on an item records it as the
' selection and enables OK. OK closes the form with DialogOk set to True, while Cancel closes it
' with DialogOk False. After the form closes, the caller reads DialogOk and InstanceName.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports Microsoft.Win32
Imports System.Data.Sql


Imports GarroTix.Common.Network

Imports System.Collections.Generic


Namespace Dialogs.MSOlap80.InteropAdomd

Public Class DialogPopupInstances
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Only the mouse-down hit test sets this. Nothing means no choice, so InstanceName returns an
    ''' empty string.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem = Nothing

    Private Const PRIMARY_SERVICE_NAME As String = "MSSQLServerOLAPService"
    Private Const SECONDARY_SERVICE_NAME As String = "MSOLAP"
    ''' <summary>
    ''' Later code reads items 0 and 1 by index, so the primary filter must be added before the
    ''' secondary one.
    ''' </summary>
    Private mvarNetworkServiceFilters As GarroTix.Common.Network.NetworkServiceFilters
    Private mvarDialogOk As Boolean

    Public Sub New()
        MyBase.New()
        Call InitializeComponent()
        mvarNetworkServiceFilters = New GarroTix.Common.Network.NetworkServiceFilters()
        Dim mvarFilterPrimary As _
            New GarroTix.Common.Network.NetworkServiceFilter(True, PRIMARY_SERVICE_NAME, True, "$")
        mvarNetworkServiceFilters.Add(mvarFilterPrimary)
        Dim mvarFilterSecondary As _
            New GarroTix.Common.Network.NetworkServiceFilter(True, SECONDARY_SERVICE_NAME, True, "$")
        mvarNetworkServiceFilters.Add(mvarFilterSecondary)
        Try
            ' The single column takes 95% of the list's width. For example, a 410-pixel list gives
            ' 389.5, which is rounded to 390 when the Double is stored in the Integer width.
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width * 0.95
        Catch mvarExceptionAnyExceptionTypeAllowed As Exception
        End Try
    End Sub 'New

    Friend Sub InitailiseConnectionsState(ByVal MyDomainName As String, ByVal MyServerName As String)
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_INSTANCES_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_INSTANCES_TITLE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            ButtonOk.Image = ImageList16.Images.Item(168)
            ButtonCancel.Image = ImageList16.Images.Item(169)
            '
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
            ' ----------------------------------------------------
            Dim mvarFilterPrimary As New GarroTix.Common.Network.NetworkServiceFilter( _
                mvarNetworkServiceFilters.Item(0).CurrentDomainOnly, _
                PRIMARY_SERVICE_NAME, False, "$")
            Dim mvarFilterSecondary As New GarroTix.Common.Network.NetworkServiceFilter( _
                mvarNetworkServiceFilters.Item(1).CurrentDomainOnly, _
                SECONDARY_SERVICE_NAME, False, "$")
            ' ----------------------------------------------------
            Dim ciServerInfo As New GarroTix.Common.Network.ServerInfo(MyDomainName, MyServerName)
            ' Fresh filters are built for the lookup. They copy only CurrentDomainOnly from the
            ' constructor's filters and pass False as the third argument instead of True.
            Dim Members As Microsoft.VisualBasic.Collection = _
                GarroTix.Common.Network.Helper.GetServiceInstances(ciServerInfo, mvarFilterPrimary, mvarFilterSecondary)
            Dim mvarListOfAnalysisServices As New List(Of String)
            ' When the lookup finds nothing, the SQL Server browser enumeration is used instead.
            ' It keeps rows whose ServerName (column 0) matches MyServerName, ignoring case, and
            ' whose Version (column 3) does not start with "8", then lists their InstanceName
            ' (column 1).
            If Members Is Nothing OrElse Members.Count < 1 Then
                Dim enumerator As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
                Dim dataTable As DataTable = enumerator.GetDataSources()
                Dim drw As DataRow
                For Each drw In dataTable.Rows
                    If drw(0).ToString().ToLower() = MyServerName.ToLower() Then
                        If Not drw(3).ToString().StartsWith("8", StringComparison.Ordinal) Then mvarListOfAnalysisServices.Add(drw(1).ToString)
                    End If
                Next
                Dim mvarInstance As String
                For Each mvarInstance In mvarListOfAnalysisServices
                    Me.ListViewControl.Items.Add(mvarInstance)
                Next
                ' Leaving here means the list shows only the enumerator's results and never mixes
                ' them with the service lookup.
                Exit Sub
            End If
            If Members Is Nothing Then
                Exit Sub
            End If
            If Members.Count <= 0 Then
                Exit Sub
            End If
            '
            Dim mvarListViewItem As ListViewItem
            ' A Visual Basic Collection is 1-based, so the loop runs from 1 to Count. With three
            ' members it adds items 1, 2 and 3.
            For mvarIndex As Integer = 1 To Members.Count Step 1
                mvarListViewItem = Me.ListViewControl.Items.Add(CStr(Members.Item(mvarIndex)))
            Next
        Catch GeneralException As Exception
        End Try 'GeneralException
    End Sub

    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Gives the text of the list item that was clicked. This holds whether the dialog was accepted
    ''' or cancelled, so callers should check DialogOk first.
    ''' </summary>
    Public ReadOnly Property InstanceName() As String
        Get
            If mvarSelectedListItem Is Nothing Then
                Return String.Empty
            End If
            Return mvarSelectedListItem.Text
        End Get
    End Property

    Private Sub OnListViewControlResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            Me.ListViewControl.Columns(0).Width = Me.ListViewControl.Width * 0.95
        Catch mvarExceptionAnyExceptionTypeAllowed As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every press clears the selection and disables OK before the hit test. Clicking empty space
    ''' therefore deselects, and OK stays disabled until a press lands on an item.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Me.ButtonOk.Enabled = False
        mvarSelectedListItem = Nothing
        If Me.ListViewControl.Items Is Nothing Then
            Exit Sub
        End If
        If Me.ListViewControl.Items.Count <= 0 Then
            Exit Sub
        End If
        '
        mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y, Me.ListViewControl)
        If mvarSelectedListItem Is Nothing Then
            Exit Sub
        End If
        Me.ButtonOk.Enabled = Not (mvarSelectedListItem Is Nothing)
    End Sub

    ''' <summary>
    ''' The item from GetItemAt is returned only if the point also lies inside its Bounds rectangle.
    ''' Otherwise Nothing is returned, which the caller treats as no selection.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As System.Windows.Forms.ListView) As System.Windows.Forms.ListViewItem
        Dim mvarListViewItem As System.Windows.Forms.ListViewItem = MyListView.GetItemAt(x, y)
        If Not mvarListViewItem Is Nothing Then
            Dim mvarPoint As New Drawing.Point
            mvarPoint.X = x
            mvarPoint.Y = y
            If mvarListViewItem.Bounds.Contains(mvarPoint) Then
                Return mvarListViewItem
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets DialogOk to False explicitly, so a caller sees False even if the form is reused after
    ''' an earlier OK.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            Me.mvarDialogOk = False
            Me.Close()
        Catch mvarExceptionAnyExceptionTypeAllowed As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With no selection, OK does nothing and the form stays open. This guards the case where the
    ''' button is enabled without a prior mouse press.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Try
            If mvarSelectedListItem Is Nothing Then
                Exit Sub
            End If
            '
            Me.mvarDialogOk = True
            Me.Close()
        Catch mvarExceptionAnyExceptionTypeAllowed As Exception
        End Try
    End Sub

End Class 'DialogPopupInstances

End Namespace
