Imports System.ComponentModel
Namespace Controls.ControlBase
''' <summary>
''' One page of a SuperTabControl. The page is itself the content panel unless Control is set, in
''' which case that control is shown instead. DrawBounds is the tab's rectangle on the owning
''' control; changes that need a new layout are reported through PropertyChangeEvent with the
''' ids that SuperTabStandard.OnPagePropertyChanged reads (11 title, 12 control, 13 image,
''' 14 selected, 15 start focus).
''' </summary>
<ToolboxItem(False), DesignTimeVisible(False)> _
Public Class SuperTabPage
    Inherits SuperPanelTop

    Public Delegate Sub PropertyChangeDelegate(ByVal MyPage As SuperTabPage, ByVal MyProperty As Integer, ByVal MyOldValue As Object)
    Public Event PropertyChangeEvent As PropertyChangeDelegate

    Protected mvarTitle As String = "Page"
    Protected mvarControl As Control
    Protected mvarStartFocus As Control
    Protected mvarSelected As Boolean
    Protected mvarShown As Boolean
    Protected mvarPageIsVisible As Boolean = True
    Protected mvarToolTip As String = ""

    Public Sub New()
        MyBase.New()
        mvarImageIndex = -1
    End Sub

    Public Sub New(ByVal MyTitle As String)
        Me.New()
        mvarTitle = MyTitle
    End Sub

    Public Sub New(ByVal MyTitle As String, ByVal MyControl As Control)
        Me.New(MyTitle)
        mvarControl = MyControl
    End Sub

    Protected Sub RaisePropertyChange(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        RaiseEvent PropertyChangeEvent(Me, MyProperty, MyOldValue)
    End Sub

    <Category("SuperTabPage")> _
    Public Property Title() As String
        Get
            Return mvarTitle
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Value = ""
            If mvarTitle <> Value Then
                Dim oldValue As String = mvarTitle
                mvarTitle = Value
                RaisePropertyChange(11, oldValue)
            End If
        End Set
    End Property

    <Category("SuperTabPage"), DefaultValue(GetType(Control), Nothing)> _
    Public Property Control() As Control
        Get
            Return mvarControl
        End Get
        Set(ByVal Value As Control)
            If Not mvarControl Is Value Then
                Dim oldValue As Control = mvarControl
                mvarControl = Value
                RaisePropertyChange(12, oldValue)
            End If
        End Set
    End Property

    Public Overrides Property ImageIndex() As Integer
        Get
            Return MyBase.ImageIndex
        End Get
        Set(ByVal Value As Integer)
            If MyBase.ImageIndex <> Value Then
                Dim oldValue As Integer = MyBase.ImageIndex
                MyBase.ImageIndex = Value
                RaisePropertyChange(13, oldValue)
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public Property Selected() As Boolean
        Get
            Return mvarSelected
        End Get
        Set(ByVal Value As Boolean)
            If mvarSelected <> Value Then
                mvarSelected = Value
                RaisePropertyChange(14, Not Value)
            End If
        End Set
    End Property

    <Browsable(False), DefaultValue(GetType(Control), Nothing)> _
    Public Property StartFocus() As Control
        Get
            Return mvarStartFocus
        End Get
        Set(ByVal Value As Control)
            If Not mvarStartFocus Is Value Then
                Dim oldValue As Control = mvarStartFocus
                mvarStartFocus = Value
                RaisePropertyChange(15, oldValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whether the page content has been shown once since it was placed on the control.
    ''' </summary>
    <Browsable(False)> _
    Public Property Shown() As Boolean
        Get
            Return mvarShown
        End Get
        Set(ByVal Value As Boolean)
            mvarShown = Value
        End Set
    End Property

    ''' <summary>
    ''' Whether the navigator look draws the page as a full bar; it is drawn as a small button otherwise.
    ''' </summary>
    <Category("SuperTabPage"), DefaultValue(True)> _
    Public Property PageIsVisible() As Boolean
        Get
            Return mvarPageIsVisible
        End Get
        Set(ByVal Value As Boolean)
            If mvarPageIsVisible <> Value Then
                mvarPageIsVisible = Value
                RaisePropertyChange(13, Not Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The text shown when the mouse rests on the page's tab.
    ''' </summary>
    <Category("SuperTabPage"), DefaultValue("")> _
    Public Property ToolTip() As String
        Get
            Return mvarToolTip
        End Get
        Set(ByVal Value As String)
            mvarToolTip = If(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' A tab shows an image when the page has an index into the owning control's image list.
    ''' </summary>
    Public Function HasImage() As Boolean
        Return ImageIndex > -1
    End Function

    Public Overrides Function ToString() As String
        Return mvarTitle
    End Function

End Class

''' <summary>
''' The pages of a SuperTabControl, in tab order. The owning control hooks the events to place,
''' select and remove the pages.
''' </summary>
Public Class SuperTabPageCollection
    Inherits CollectionBase

    Public Event Clearing As SuperPageCollectionClear
    Public Event Cleared As SuperPageCollectionClear
    Public Event Inserting As SuperPageCollectionChange
    Public Event Inserted As SuperPageCollectionChange
    Public Event Removing As SuperPageCollectionChange
    Public Event Removed As SuperPageCollectionChange

    Public Function Add(ByVal MyPage As SuperTabPage) As Integer
        Insert(List.Count, MyPage)
        Return List.Count - 1
    End Function

    Public Sub AddRange(ByVal MyPages() As SuperTabPage)
        For Each page As SuperTabPage In MyPages
            Add(page)
        Next
    End Sub

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
        List.Insert(MyIndex, MyPage)
    End Sub

    Public Sub Remove(ByVal MyPage As SuperTabPage)
        If List.Contains(MyPage) Then List.Remove(MyPage)
    End Sub

    Public Function Contains(ByVal MyPage As SuperTabPage) As Boolean
        Return List.Contains(MyPage)
    End Function

    Public Function IndexOf(ByVal MyPage As SuperTabPage) As Integer
        Return List.IndexOf(MyPage)
    End Function

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As SuperTabPage
        Get
            Return CType(List(MyIndex), SuperTabPage)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyTitle As String) As SuperTabPage
        Get
            For Each page As SuperTabPage In List
                If page.Title = MyTitle Then Return page
            Next
            Return Nothing
        End Get
    End Property

    Protected Overrides Sub OnClear()
        RaiseEvent Clearing()
    End Sub

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsert(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserting(index, CType(value, SuperTabPage))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserted(index, CType(value, SuperTabPage))
    End Sub

    Protected Overrides Sub OnRemove(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removing(index, CType(value, SuperTabPage))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removed(index, CType(value, SuperTabPage))
    End Sub

End Class
End Namespace
