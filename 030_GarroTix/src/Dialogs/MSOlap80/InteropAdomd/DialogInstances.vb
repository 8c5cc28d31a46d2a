' Lists the instances of two OLAP services found on a given server and lets the user pick one. The
' constructor stores one filter for each service name. InitailiseConnectionsState must then be
' called to fill the list; it builds fresh filters from the stored ones and adds each instance
' name the helper returns. A mouse click chooses the selected item, which enables OK. After the
' dialog hides, the caller reads InstanceName.
Option Explicit On
Option Strict On

Imports GarroTix.Common.Network


Namespace Dialogs.MSOlap80.InteropAdomd
Partial Public Class DialogInstances
    Inherits GarroTix.Forms.FormBase.DialogBaseNoTab

#Region "Object Variable"
    ''' <summary>
    ''' This is the only selection state. It is set solely by a mouse-down hit test. OK is refused
    ''' while it is Nothing, and InstanceName then returns an empty string.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
#End Region

    Private Const PRIMARY_SERVICE_NAME As String = "MSSQLServerOLAPService"
    Private Const SECONDARY_SERVICE_NAME As String = "MSOLAP"
    ''' <summary>
    ''' The primary filter sits at index 0 and the secondary at index 1, in the order the
    ''' constructor adds them. InitailiseConnectionsState reads them by those positions.
    ''' </summary>
    Private mvarNetworkServiceFilters As NetworkServiceFilters

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mvarSelectedListItem = Nothing

        mvarNetworkServiceFilters = New NetworkServiceFilters()
        Dim primeryFilter As NetworkServiceFilter = New NetworkServiceFilter(True, PRIMARY_SERVICE_NAME, True, "$")
        mvarNetworkServiceFilters.Add(primeryFilter)
        Dim secondaryFilter As NetworkServiceFilter = New NetworkServiceFilter(True, SECONDARY_SERVICE_NAME, True, "$")
        mvarNetworkServiceFilters.Add(secondaryFilter)
    End Sub
#End Region

    Public Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization

    End Sub

    Public Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
        Get
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
        End Set
    End Property

    Friend Sub InitailiseConnectionsState(ByVal MyDomainName As String, ByVal MyServerName As String)
        ' Each call builds new filters and copies only CurrentDomainOnly from the stored ones. It
        ' passes False where the constructor passed True, and the stored filters stay unchanged.
        Dim mPrimeryFilter As NetworkServiceFilter = New NetworkServiceFilter(mvarNetworkServiceFilters(0).CurrentDomainOnly, PRIMARY_SERVICE_NAME, False, "$")
        Dim mSecondaryFilter As NetworkServiceFilter = New NetworkServiceFilter(mvarNetworkServiceFilters(1).CurrentDomainOnly, SECONDARY_SERVICE_NAME, False, "$")
        Dim myServerInfo As ServerInfo = New ServerInfo(MyDomainName, MyServerName)

        ' A Nothing or empty result returns early and leaves the list as it was.
        Dim myNewEnumerations As Collection = Helper.GetServiceInstances(myServerInfo, mPrimeryFilter, mSecondaryFilter)

        If myNewEnumerations Is Nothing Then Return
        If myNewEnumerations.Count <= 0 Then Return

        Dim _i_index As Integer
        ' A VB Collection is 1-based, hence 1 To Count. Existing list items are never cleared, so
        ' a second call appends after the earlier results.
        For _i_index = 1 To myNewEnumerations.Count
            Dim listViewItem As System.Windows.Forms.ListViewItem = Me.ListViewControl.Items.Add(CStr(myNewEnumerations.Item(_i_index)))
        Next _i_index
    End Sub

    Public ReadOnly Property InstanceName() As String
        Get
            If mvarSelectedListItem Is Nothing Then Return String.Empty
            Return mvarSelectedListItem.Text
        End Get
    End Property

#Region "Overridable Events"
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' The form is hidden rather than closed, so the caller can still read the result and
        ' InstanceName.
        mvarDialogOk = False
        Me.Hide()
    End Sub
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Without a selection the click is ignored and the dialog stays open.
        If mvarSelectedListItem Is Nothing Then Return
        mvarDialogOk = True
        Me.Hide()
    End Sub
#End Region

#Region "Control Events"
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' The single column is stretched to the control's width. An exception, such as when
            ' the list has no column yet, is swallowed.
            Me.ListViewControl.Columns.Item(0).Width = Me.ListViewControl.Width
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ' Every click first clears the selection and disables OK, so a click on empty space
        ' deselects.
        Me.cmdOK.ButtonEnabled = False
        Me.mvarSelectedListItem = Nothing
        If Me.ListViewControl.Items Is Nothing Then Return
        If Me.ListViewControl.Items.Count <= 0 Then Return
        Me.mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y, Me.ListViewControl)
        If Me.mvarSelectedListItem Is Nothing Then Return
        ' Reaching this line means an item was hit, so OK is enabled.
        Me.cmdOK.ButtonEnabled = (Me.mvarSelectedListItem IsNot Nothing)
    End Sub


    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As System.Windows.Forms.ListView) As System.Windows.Forms.ListViewItem
        ' GetItemAt finds the item under the point. The Bounds check then requires the point to
        ' lie inside that item's bounds as well, and otherwise the method returns Nothing.
        Dim myListViewItem As System.Windows.Forms.ListViewItem = MyListView.GetItemAt(x, y)
        If (Not myListViewItem Is Nothing) Then
            Dim myPoint As New System.Drawing.Point
            myPoint.X = x
            myPoint.Y = y
            Dim _rc As System.Drawing.Rectangle = myListViewItem.Bounds
            If (_rc.Contains(myPoint)) Then
                Return myListViewItem
            End If
        End If

        Return Nothing
    End Function
#End Region

End Class
End Namespace
