' Exports items into catalogs through two modal dialogs: DialogExportToCatalog for the standard
' catalog and DialogExportToMasterCatalog for the master catalog. The file-based methods take the
' suggested item name from the file name without its extension. The object-based methods
' (measures, members, sets, styles, graph settings) take it from the object. Every method then
' fills the dialog's type, name and location, shows it modally over this form, detaches and
' disposes it, and discards any exception. Each target location is read from
' MainForm.CPConfiguration at call time, under a separate setting per item type and per catalog.
#Region "Imports"

Imports System.IO

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants

Imports MA = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

#End Region

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region "Public Declarations"

#End Region

#Region "Export Items"

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportDyndocToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' All the file-based standard-catalog exports share this flow. Derive a bare name, pass
        ' the full path to the dialog, set the export type and configured folder, show it modally,
        ' then clean up. Any exception in the block ends the method without being rethrown, so
        ' callers get no failure signal.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            ' FileInfo.Name already excludes the directory, so this step rarely changes anything.
            ' For example, Name "Sales.v1.dyndoc" with Extension ".dyndoc" passes through
            ' unchanged.
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            ' Removes both backslash and forward-slash separators so ItemName cannot carry a path
            ' fragment into the dialog.
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            ' Replace removes every occurrence of the extension, not just the trailing one, so
            ' "Plan.xml.xml" becomes "Plan". With an empty Extension, Replace returns the string
            ' unchanged, so a file with no extension keeps its full name.
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            ' The dialog receives the full path for the item's content. The name and location
            ' below only pre-fill what the user sees.
            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.DynDoc
            NewDialog.ItemName = MyFileName
            ' Read at each call, so a configuration change takes effect on the next export without
            ' reopening this form.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogDynDoc
            ' Modal and owned by this form. The properties must be set before this call, because
            ' it blocks until the dialog closes.
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            ' Detaches the dialog from this form before Dispose, so the owner keeps no reference
            ' to a disposed form.
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportDashboardToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' Same steps as the dynamic-document export. Only the ExportType value and the configured
        ' catalog folder differ, and these two must stay paired.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            ' For "Q1.dash" with Extension ".dash", the name becomes "Q1". A name that also
            ' contains ".dash" elsewhere loses that part too.
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            ' The export type tells the dialog how to treat the file. It must match the folder
            ' chosen below, or the item lands under the wrong catalog section.
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.Dashboard
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogDashboard
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportControlPanelToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' Control-panel export with the same name derivation and dialog lifecycle as the other
        ' file-based methods.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.ControlPanel
            NewDialog.ItemName = MyFileName
            ' Control panels have their own standard-catalog folder setting, separate from
            ' dashboards and documents.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogControlPanel
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportStaticReportToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' Static-report export. The file's full path goes to the dialog, and the user confirms
        ' name and location there.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.StaticReport
            NewDialog.ItemName = MyFileName
            ' The static-report folder comes from its own configuration entry.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogStaticReport
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportDesignerToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' Designer files follow the same path, differing only in export type and folder.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.Designer
            NewDialog.ItemName = MyFileName
            ' The designer folder is taken from configuration just before the dialog opens.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogDesigner
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportABCToCatalog(ByRef MyFileInfo As IO.FileInfo)
        ' ABC files use the same name stripping and dialog handling as the other file exports.
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToCatalog(MyFileInfo.FullName)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.ABC
            NewDialog.ItemName = MyFileName
            ' The location comes from the CataLogABC setting. Changing that setting moves where
            ' new ABC exports are suggested.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogABC
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportMeasureToCatalog(ByRef MyItem As MA.Measure)
        ' Object-based export: the measure itself goes to the dialog instead of a file path, so no
        ' name derivation is needed.
        Try
            '---Select path---
            Dim MyFileName As String
            ' MemberCaption is the measure's display caption, so the suggested catalog name is
            ' what the user sees in the cube, not an internal name.
            MyFileName = MyItem.MemberCaption

            ' This constructor overload takes the measure object, and the dialog works from it
            ' rather than from a file on disk.
            Dim NewDialog As New DialogExportToCatalog(MyItem)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.Measure
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogMeasures
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportMemberToCatalog(ByRef MyItem As MA.LocalCalculatedMember)
        ' Exports a local calculated member. The object goes to the dialog and its Name becomes
        ' the suggested item name.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.Name

            Dim NewDialog As New DialogExportToCatalog(MyItem)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.Member
            NewDialog.ItemName = MyFileName
            ' Members have their own catalog folder, separate from measures.
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogMembers
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportLocalSetToCatalog(ByRef MyItem As MA.LocalCalculatedSet)
        ' Exports a local calculated set, handled like members but with the LocalSet type and
        ' folder.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.Name

            Dim NewDialog As New DialogExportToCatalog(MyItem)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.LocalSet
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogLocalSets
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportNamedSetToCatalog(ByRef MyItem As MA.NamedSet)
        ' Exports a named set. The suggested name comes from the set's Name and the location from
        ' the named-sets setting.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.Name()

            Dim NewDialog As New DialogExportToCatalog(MyItem)
            NewDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.NamedSet
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.CataLogNamedSets
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportGraphStyleToCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema)
        ' Exports a graph color schema. These objects expose ItemName, which supplies the
        ' suggested catalog name.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.ItemName()

            Dim newDialog As New DialogExportToCatalog(MyItem)
            newDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.GraphStyle
            newDialog.ItemName = MyFileName
            ' The graph-style folder comes from the CataLogGraph setting.
            newDialog.ItemLocation = MainForm.CPConfiguration.CataLogGraph
            newDialog.ShowDialog(Me)
            If newDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(newDialog)
            newDialog.Dispose()
            newDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportTableStyleToCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting)
        ' Exports a table setting, which goes to its own table-style folder.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.ItemName()

            Dim newDialog As New DialogExportToCatalog(MyItem)
            newDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.TableStyle
            newDialog.ItemName = MyFileName
            newDialog.ItemLocation = MainForm.CPConfiguration.CataLogTableStyle
            newDialog.ShowDialog(Me)
            If newDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(newDialog)
            newDialog.Dispose()
            newDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Export item to standard catalog
    ''' </summary>
    Friend Sub ExportGraphSettingToCatalog(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting)
        ' Exports a 2D graph setting. Its folder setting, CataLogGraphSetting, differs from the
        ' graph-style folder.
        Try
            '---Select path---
            Dim MyFileName As String
            MyFileName = MyItem.ItemName()

            Dim newDialog As New DialogExportToCatalog(MyItem)
            newDialog.ExportType = DialogExportToCatalog.ExportTypeEnum.GraphSetting
            newDialog.ItemName = MyFileName
            newDialog.ItemLocation = MainForm.CPConfiguration.CataLogGraphSetting
            newDialog.ShowDialog(Me)
            If newDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(newDialog)
            newDialog.Dispose()
            newDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Export Items to MasterCatalog"

    ''' <summary>
    ''' Master-catalog export for a dynamic document. The dialog gets the path, the FileInfo and the
    ''' item type together. The name is stripped of its extension as in the standard-catalog
    ''' exports.
    ''' </summary>
    Friend Sub ExportDyndocToMasterCatalog(ByRef MyFileInfo As IO.FileInfo)
        Try
            '---Select path---
            Dim MyFileDirectoryName, MyFileName As String
            MyFileDirectoryName = ""
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            ' The item type is passed here and set again through ExportType below. Both must name
            ' the same type, or the dialog may build and label the item differently.
            Dim newDialog As New DialogExportToMasterCatalog(MyFileInfo.FullName, MyFileInfo, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.DynDoc)
            newDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.DynDoc
            newDialog.ItemName = MyFileName
            ' Master-catalog locations come from MasterCataLog* settings, which are separate from
            ' the standard CataLog* ones.
            newDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogDynDoc
            newDialog.ShowDialog(Me)
            If newDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(newDialog)
            newDialog.Dispose()
            newDialog = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Dashboard export to the master catalog. Only the item type and the MasterCataLogDashboard
    ''' folder differ from the dynamic-document version.
    ''' </summary>
    Friend Sub ExportDashboardToMasterCatalog(ByRef MyFileInfo As IO.FileInfo)
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            ' The constructor type and the ExportType below are both Dashboard; keep them in step
            ' when editing.
            Dim newDialog As New DialogExportToMasterCatalog(MyFileInfo.FullName, MyFileInfo, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Dashboard)
            newDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Dashboard
            newDialog.ItemName = MyFileName
            newDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogDashboard
            newDialog.ShowDialog(Me)
            If newDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(newDialog)
            newDialog.Dispose()
            newDialog = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Static reports to the master catalog, using the same name derivation and lifecycle as the
    ''' other file-based methods.
    ''' </summary>
    Friend Sub ExportStaticReportToMasterCatalog(ByRef MyFileInfo As IO.FileInfo)
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToMasterCatalog(MyFileInfo.FullName, MyFileInfo, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.StaticReport)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.StaticReport
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogStaticReport
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Designer files to the master catalog. The name, type and location are all set before the
    ''' modal call below.
    ''' </summary>
    Friend Sub ExportDesignerToMasterCatalog(ByRef MyFileInfo As IO.FileInfo)
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            Dim NewDialog As New DialogExportToMasterCatalog(MyFileInfo.FullName, MyFileInfo, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Designer)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Designer
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogDesigner


            ' Blocks until the user closes the dialog. Cleanup follows only after that.
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' ABC files to the master catalog. For "Costs.abc" the suggested name is "Costs".
    ''' </summary>
    Friend Sub ExportABCToMasterCatalog(ByRef MyFileInfo As IO.FileInfo)
        Dim i As Integer = 0
        Try
            '---Select path---
            Dim MyFileDirName, MyFileName As String
            MyFileName = ""
            MyFileName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyFileName = Replace(MyFileName, "\", "")
            MyFileName = Replace(MyFileName, "/", "")
            MyFileName = Replace(MyFileName, MyFileInfo.Extension, "")

            ' The FileInfo goes to the dialog alongside its full path and the ABC item type.
            Dim NewDialog As New DialogExportToMasterCatalog(MyFileInfo.FullName, MyFileInfo, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.ABC)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.ABC
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogABC
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Measure export to the master catalog. The constructor takes only the measure, so ExportType
    ''' below is the only place the item type is set.
    ''' </summary>
    Friend Sub ExportMeasureToMasterCatalog(ByRef MyItem As MA.Measure)
        Try
            Dim MyFileName As String
            ' As with the standard catalog, the suggested name is the measure's display caption.
            MyFileName = MyItem.MemberCaption

            Dim NewDialog As New DialogExportToMasterCatalog(MyItem)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Measure
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogMeasures
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Local calculated member to the master catalog, named by its Name property.
    ''' </summary>
    Friend Sub ExportMemberToMasterCatalog(ByRef MyItem As MA.LocalCalculatedMember)
        Try
            Dim MyFileName As String
            MyFileName = MyItem.Name

            Dim NewDialog As New DialogExportToMasterCatalog(MyItem)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.Member
            NewDialog.ItemName = MyFileName
            ' Uses the master-catalog members folder, not the standard CataLogMembers setting.
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogMembers
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Local calculated set to the master catalog. The type and folder are set through properties
    ''' before the dialog opens.
    ''' </summary>
    Friend Sub ExportLocalSetToMasterCatalog(ByRef MyItem As MA.LocalCalculatedSet)
        Try
            Dim MyFileName As String
            MyFileName = MyItem.Name

            Dim NewDialog As New DialogExportToMasterCatalog(MyItem)
            NewDialog.ExportType = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.LocalSet
            NewDialog.ItemName = MyFileName
            NewDialog.ItemLocation = MainForm.CPConfiguration.MasterCataLogLocalSets
            NewDialog.ShowDialog(Me)
            If NewDialog.DialogOk = True Then
            End If
            RemoveOwnedForm(NewDialog)
            NewDialog.Dispose()
            NewDialog = Nothing

        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
End Namespace
