' Wraps a report-server folder and turns its server listing into typed catalog entries. Both the
' name lookup and the CatalogItems property ask the Server for the children at this folder's Path.
' They map each listed item type to a CatalogItem subclass, and anything unmatched becomes
' Unknown. Each child gets a copy of the raw record and this folder's Server, so it can make
' further queries of its own. Errors from either member are shown in a message box rather than
' passed to the caller.
Imports System.Windows.Forms

Public Class Folder
    Inherits CatalogItem


    Dim mvarCatalogItems As CatalogItems

    ''' <summary>
    ''' Rebuilds wrapper objects from a fresh listing on every call and returns the first child
    ''' whose name matches MyName ignoring case, so "sales" finds "Sales". It returns Nothing when
    ''' no child matches, when the folder is empty, or after an error has been displayed. Nothing is
    ''' cached here, unlike CatalogItems.
    ''' </summary>
    Public Function GetCatalogItemByName(ByVal MyName As String) As CatalogItem

        Dim ci As CatalogItem = Nothing

        Try
            Dim mChildren() As ReportingServices2005.CatalogItem = Server.ListChildren(CatalogItem.Path, False)

            Dim child As ReportingServices2005.CatalogItem
            For Each child In mChildren

                Select Case child.Type

                    Case ReportingServices2005.ItemTypeEnum.DataSource
                        ci = New DataSource
                    Case ReportingServices2005.ItemTypeEnum.Folder
                        ci = New Folder
                    Case ReportingServices2005.ItemTypeEnum.LinkedReport
                        ci = New LinkedReport
                    Case ReportingServices2005.ItemTypeEnum.Model
                        ci = New Model
                    Case ReportingServices2005.ItemTypeEnum.Report
                        ci = New Report
                    Case ReportingServices2005.ItemTypeEnum.Resource
                        ci = New Resource
                    Case Else
                        ci = New Unknown
                End Select

                ' The raw record must be set before Name is read below, because Name reads from
                ' it.
                ci.CatalogItem = child
                ci.Server = Server

                If ci.Name.ToUpper().Equals(MyName.ToUpper()) Then
                    Return ci
                End If

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Nothing

    End Function


    ''' <summary>
    ''' Lazily built child collection whose Parent is this folder. It is filled from the server only
    ''' while it holds zero items. An empty folder is therefore listed again on each access, while a
    ''' filled one keeps its first snapshot and will not show later server changes.
    ''' </summary>
    Public ReadOnly Property CatalogItems() As CatalogItems
        Get

            If mvarCatalogItems Is Nothing Then
                mvarCatalogItems = New CatalogItems
                mvarCatalogItems.Parent = Me
            End If

            Try
                If mvarCatalogItems.Count = 0 Then
                    Dim mChildren() As ReportingServices2005.CatalogItem = Server.ListChildren(CatalogItem.Path, False)

                    Dim child As ReportingServices2005.CatalogItem
                    For Each child In mChildren

                        Dim ci As CatalogItem

                        Select Case child.Type

                            Case ReportingServices2005.ItemTypeEnum.DataSource
                                ci = New DataSource
                            Case ReportingServices2005.ItemTypeEnum.Folder
                                ci = New Folder
                            Case ReportingServices2005.ItemTypeEnum.LinkedReport
                                ci = New LinkedReport
                            Case ReportingServices2005.ItemTypeEnum.Model
                                ci = New Model
                            Case ReportingServices2005.ItemTypeEnum.Report
                                ci = New Report
                            Case ReportingServices2005.ItemTypeEnum.Resource
                                ci = New Resource
                            Case Else
                                ci = New Unknown
                        End Select

                        ci.CatalogItem = child
                        ci.Server = Server
                        ' Children are added in the order the server listed them.
                        mvarCatalogItems.Add(ci)

                    Next
                End If
            Catch ex As Exception
                ' On failure the collection is still returned, holding whatever children were
                ' added before the error.
                MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            Return mvarCatalogItems

        End Get
    End Property


End Class
