' Opens a modal property dialog for one OLAP query-context item (cube, dimension, hierarchy,
' level, member, measure, named set, local calculated member or set, or inner query). The Object
' overload finds the item's exact runtime type and hands it to the matching typed overload. Each
' typed overload builds a fresh DialogShowProperties with the optional image list, fills it, shows
' it modally and then releases it. All methods are Shared and keep no state between calls.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Public Class ShowProperty

    ''' <summary>
    ''' Entry point for callers that hold the item only as Object; an object of any type not listed
    ''' below is ignored without error or dialog.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyData As Object, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        ' This guard is needed because MyData.GetType would throw on Nothing.
        If MyData Is Nothing Then Exit Sub
        Dim isShowing As Boolean = True
        ' Select Case True runs the first Case whose comparison is True. Each comparison is an
        ' exact type match, so a subclass of Cube, for example, matches no Case and nothing is
        ' shown.
        Select Case isShowing
            Case MyData.GetType Is GetType(Cube)
                Dim mycube As Cube = CType(MyData, Cube)
                ' mycube is declared as Cube, so this call binds to the Cube overload rather than
                ' back to the Object overload, and the routing never recurses.
                ShowProperty(mycube, MyImagelist)
            Case MyData.GetType Is GetType(Dimension)
                Dim mydim As Dimension = CType(MyData, Dimension)
                ShowProperty(mydim, MyImagelist)
            Case MyData.GetType Is GetType(Heirarchy)
                Dim myHeirarchy As Heirarchy = CType(MyData, Heirarchy)
                ShowProperty(myHeirarchy, MyImagelist)
            Case MyData.GetType Is GetType(Level)
                Dim mylevel As Level = CType(MyData, Level)
                ShowProperty(mylevel, MyImagelist)
            Case MyData.GetType Is GetType(Member)
                Dim myMember As Member = CType(MyData, Member)
                ShowProperty(myMember, MyImagelist)
            Case MyData.GetType Is GetType(Measure)
                Dim myMeasure As Measure = CType(MyData, Measure)
                ShowProperty(myMeasure, MyImagelist)
            Case MyData.GetType Is GetType(NamedSet)
                Dim mySet As NamedSet = CType(MyData, NamedSet)
                ShowProperty(mySet, MyImagelist)
            Case MyData.GetType Is GetType(LocalCalculatedMember)
                Dim myLocalCalculatedMember As LocalCalculatedMember = CType(MyData, LocalCalculatedMember)
                ShowProperty(myLocalCalculatedMember, MyImagelist)
            Case MyData.GetType Is GetType(LocalCalculatedSet)
                Dim myLocalCalculatedSet As LocalCalculatedSet = CType(MyData, LocalCalculatedSet)
                ShowProperty(myLocalCalculatedSet, MyImagelist)
            Case MyData.GetType Is GetType(CPInnerQuery)
                Dim myInnerQuery As CPInnerQuery = CType(MyData, CPInnerQuery)
                ShowProperty(myInnerQuery, MyImagelist)
        End Select
    End Sub

    ''' <summary>
    ''' Handles an inner query; the body is the same as in every typed overload below.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As CPInnerQuery, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        ' A Nothing item returns before any dialog is created.
        If MyItem Is Nothing Then Exit Sub
        ' The image list, or Nothing when the caller omits it, goes to the dialog's constructor
        ' before anything else is set up.
        Dim diagProp As New DialogShowProperties(MyImagelist)
        ' Button icons and item content are set before ShowDialog, because ShowDialog blocks until
        ' the user closes the dialog.
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        ' Close and Dispose run only after the modal call returns, so each call creates and
        ' releases its own dialog instance.
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub

    ''' <summary>
    ''' Typed overload for a cube; it shows the same dialog sequence as the inner-query overload.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Cube, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a dimension.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Dimension, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a hierarchy; the type name Heirarchy is used as it stands.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Heirarchy, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a level.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Level, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a member.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Member, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a measure.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As Measure, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a named set.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As NamedSet, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a local calculated member.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As LocalCalculatedMember, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub
    ''' <summary>
    ''' Typed overload for a local calculated set; like the others, it does nothing when the item is
    ''' Nothing.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As LocalCalculatedSet, Optional ByRef MyImagelist As System.Windows.Forms.ImageList = Nothing)
        If MyItem Is Nothing Then Exit Sub
        Dim diagProp As New DialogShowProperties(MyImagelist)
        diagProp.ShowButtonIcons()
        diagProp.ShowProperty(MyItem)
        diagProp.ShowDialog()
        diagProp.Close()
        diagProp.Dispose()
        diagProp = Nothing
    End Sub


End Class
End Namespace
