' Opens a modal properties dialog for one object from the connection, solution, repository or
' server model, with overloads that differ only in parameter type. Every overload follows the same
' order: return at once when the item is Nothing, create a new DialogProperties, pass the item to
' the dialog's own ShowProperty, show it modally, then close and dispose it once the modal call
' returns. A fresh dialog is built on each call, so no state is shared between calls or kept in
' this class. Only the Connection overload names the main form as owner, and only the Connection
' and Level overloads call FocusEnsure on the main form.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.StartUp.library
Imports GarroTix.CubePlayer.StartUp
Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Holds only Shared methods and no fields, so callers use ShowProperties.ShowProperty(item)
''' without creating an instance; being Friend, it is reachable only from its own assembly.
''' </summary>
Friend Class ShowProperties

    ''' <summary>
    ''' The overload is chosen at compile time from the argument's declared type, so a variable
    ''' typed as Object or as an unrelated type will not reach this one. MyItem is ByRef, yet this
    ''' method never assigns it.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)
        ' A Nothing item opens no dialog and the call returns silently, with no error reaching the
        ' caller.
        If MyItem Is Nothing Then
            Exit Sub
        End If
        Dim Dp As New DialogProperties
        ' Loads the item into the dialog before it is shown, because ShowDialog blocks and the
        ' dialog must already hold its content when it appears.
        Dp.ShowProperty(MyItem)
        ' Passing the main form as owner keeps the dialog above it; the call blocks until the user
        ' closes the dialog.
        Dp.ShowDialog(FormMain.MainForm)
        ' These two steps run after the modal call has returned but before Close, so the dialog is
        ' pushed back and the main form's FocusEnsure runs while the dialog object still exists.
        Dp.SendToBack()
        FormMain.MainForm.FocusEnsure()
        Dp.Close()
        ' A WinForms dialog shown with ShowDialog is not disposed when it closes, so this explicit
        ' Dispose releases it; skipping it would leave one undisposed dialog behind per call.
        Dp.Dispose()
        ' Clearing the local keeps any later code in this method from touching the disposed
        ' dialog.
        Dp = Nothing
    End Sub

#Region "Solutions"
    ''' <summary>
    ''' In the solution-model overloads ShowDialog gets no owner, so WinForms uses whichever window
    ''' is active at that moment, and focus is not handed back to the main form afterwards.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        ' Close after the modal call, then Dispose, is the teardown every overload repeats; any
        ' change to this sequence has to be made in each overload separately.
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    ''' <summary>
    ''' The type name is unqualified and resolved through the Imports at the top; if two imported
    ''' namespaces ever define CPCatalogFile, the name becomes ambiguous and this overload stops
    ''' compiling.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As CPCatalogFile)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub

#Region "Repository"
    ''' <summary>
    ''' The repository overloads sit nested inside the Solutions region; regions only group code and
    ''' do not change behaviour.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As LocalRepositoryFile)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As CPRepositoryFile)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    ''' <summary>
    ''' Adding a new item type needs both an overload here and a matching ShowProperty on
    ''' DialogProperties, otherwise the Dp.ShowProperty call will not resolve to an overload for
    ''' that type.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As CPExistingFile)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
#End Region
#End Region

#Region "Server"
    ''' <summary>
    ''' Each server overload names its fully qualified Server type, so the parameter type stays
    ''' fixed whatever the imported namespaces also define.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        ' Calls the main form's FocusEnsure after the modal call returns, as the Connection
        ' overload does, but without naming an owner or sending the dialog back first.
        FormMain.MainForm.FocusEnsure()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    ''' <summary>
    ''' CPInnerQuery, CPLevel and CPMember each have their own overload next to Level and Member; a
    ''' call binds to whichever one matches the argument's declared type.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
    ''' <summary>
    ''' As with every overload, nothing is returned, so whatever the user does in the dialog is not
    ''' reported back to the caller by this method.
    ''' </summary>
    Public Shared Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        If MyItem Is Nothing Then
            Exit Sub
        End If

        Dim Dp As New DialogProperties
        Dp.ShowProperty(MyItem)
        Dp.ShowDialog()
        Dp.Close()
        Dp.Dispose()
        Dp = Nothing
    End Sub
#End Region

End Class
End Namespace
