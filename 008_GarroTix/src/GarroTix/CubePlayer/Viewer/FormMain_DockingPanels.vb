' Two routines hand query editors to the rest of the application. CreateQueryFileFromDesigner
' builds a query XML document from a QueryDesigner's server, database, cube and MDX, saves it to
' disk, loads it back as a QueryEditor and registers it with the solution. SaveDrillThroughEditor
' snapshots the drill-through form's editor and overwrites it with a generated drillthrough
' command, results mode, exceptions and comments. It then passes the editor to the dynamic
' document explorer and writes the snapshot back. That order matters because the same editor
' object is changed and then restored.
Option Explicit On
Imports System.Xml
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Forms
Imports GarroTix.ReportingServices
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.CubePlayer.Editors
Imports GarroTix.CubePlayer.Applications
Imports GarroTix.Common.WinForms.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Toolbox
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase

#Region "Editors"
#Region "Q U E R Y"

    ''' <summary>
    ''' Returns the registered editor, or Nothing when the saved file is invalid, registration fails
    ''' or any exception occurs. MyErrorInfo is only filled by RegisterEditorQuery.
    ''' </summary>
    Private Function CreateQueryFileFromDesigner(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase, ByVal qd As QueryDesigner) As QueryEditor
        Try
            Dim MyNewDocument As New CubePlayerXmlDocument()
            Dim MyCubeDocument As XmlElement
            Dim MyQueryCommand As XmlElement
            Dim MyCData As XmlCDataSection
            Dim xeMyNewRoot As XmlElement

            ' The declaration is inserted before the root after the root is appended, because
            ' InsertBefore needs the root to be a child of the document already.
            Dim xmlNewDeclaration As XmlDeclaration = MyNewDocument.CreateXmlDeclaration("1.0", "UTF-16", "")
            xeMyNewRoot = MyNewDocument.CreateElement("QueryEditor")
            xeMyNewRoot.SetAttribute("name", MyItemName)
            xeMyNewRoot.SetAttribute("description", "")
            MyNewDocument.AppendChild(xeMyNewRoot)
            MyNewDocument.InsertBefore(xmlNewDeclaration, xeMyNewRoot)

            ' One variable is reused for the Server, Database and Cube elements. Each is appended
            ' before the next is created, so reassigning the variable loses nothing.
            MyCubeDocument = MyNewDocument.CreateElement("Server")
            MyCubeDocument.SetAttribute("name", qd.ServerName)
            xeMyNewRoot.AppendChild(MyCubeDocument)
            MyCubeDocument = MyNewDocument.CreateElement("Database")
            MyCubeDocument.SetAttribute("name", qd.DatabaseName)
            xeMyNewRoot.AppendChild(MyCubeDocument)
            MyCubeDocument = MyNewDocument.CreateElement("Cube")
            MyCubeDocument.SetAttribute("name", qd.CubeName)
            xeMyNewRoot.AppendChild(MyCubeDocument)

            MyQueryCommand = MyNewDocument.CreateElement("QueryCommand")
            xeMyNewRoot.AppendChild(MyQueryCommand)
            ' A CDATA section stores the MDX text verbatim, so characters such as & and < are not
            ' turned into entities.
            MyCData = MyNewDocument.CreateCDataSection(qd.MdxCommand)
            MyQueryCommand.AppendChild(MyCData)
            ' Four empty sections complete the document skeleton that the QueryEditor constructor
            ' later reads back from the file.
            xeMyNewRoot.AppendChild(MyNewDocument.CreateElement("QueryInternalQueries"))
            xeMyNewRoot.AppendChild(MyNewDocument.CreateElement("QueryParameters"))
            xeMyNewRoot.AppendChild(MyNewDocument.CreateElement("QueryLayouts"))
            xeMyNewRoot.AppendChild(MyNewDocument.CreateElement("QueryProperties"))

            ' Append is False, so an existing file with this name is overwritten.
            Dim sMyFilename As New System.IO.StreamWriter(MyFilename, False, EncodingUtility.GetDefaultCubePlayerEncoding)

            ' The Finally closes the writer even when Save throws, so the file handle is released
            ' before the outer Catch returns Nothing.
            Try
                MyNewDocument.Save(sMyFilename)
            Finally
                If Not sMyFilename Is Nothing Then
                    sMyFilename.Close()
                End If
            End Try

            ' The editor is built from the file just written, so the validity check applies to the
            ' saved text rather than to the in-memory document.
            Dim MyNewQueryEditor As New QueryEditor(MySolution, MyFilename)

            ' An editor that fails validation or registration is discarded, and the caller only
            ' sees Nothing.
            If MyNewQueryEditor.IsValidDocument Then
                If MySolution.RegisterEditorQuery(MyNewQueryEditor, MyErrorInfo) Then
                    Return MyNewQueryEditor
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region
#End Region

#Region "COMMON PAL STUFF"
    ''' <summary>
    ''' Errors at any stage are logged and shown in a message box instead of being propagated to the
    ''' caller.
    ''' </summary>
    Private Sub SaveDrillThroughEditor(ByVal ff As FormQueryDrillThrough)
        Dim OrigmoDim As QueryExceptions
        Dim mOrigmdx As String
        Dim mOrigmdx2 As String
        Dim mOrigmdx3 As String
        Dim mOrigmdx4 As String
        Dim OrigGridResultMode As GridResultsModeEnum

        Dim mIsExceptioDefined As Boolean = False
        Dim mOrigmdx5 As String = ""

        Try
            mOrigmdx = ""
            mOrigmdx2 = ""
            mOrigmdx3 = ""
            mOrigmdx4 = ""

            Dim MyEditor As QueryEditor = ff.mvarQueryEditor

            ' OrigmoDim is a fresh local here, so this branch always runs and gives an empty
            ' collection to hold the snapshot of exceptions.
            If OrigmoDim Is Nothing Then
                OrigmoDim = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryExceptions
            End If

            ' The snapshot holds the MDX, the last history entry's MDX, the results mode, the
            ' comments and the exceptions. mOrigmdx3 stays "" when there is no history.
            mOrigmdx = MyEditor.MdxCommand
            mOrigmdx3 = ""
            If Not MyEditor.QueryHistories Is Nothing Then
                If MyEditor.QueryHistories.Count > 0 Then
                    mOrigmdx3 = MyEditor.QueryHistories.Item(MyEditor.QueryHistories.Count - 1).MdxCommand
                End If
            End If

            OrigGridResultMode = MyEditor.QueryTableResultsMode
            mOrigmdx4 = MyEditor.ItemComments
            ' The reverse loop removes items by index without skipping any. The copy keeps
            ' references to the editor's exception objects, not clones.
            If Not OrigmoDim Is Nothing AndAlso Not MyEditor.QueryExceptions Is Nothing Then
                For i As Integer = OrigmoDim.Count - 1 To 0 Step -1
                    OrigmoDim.Remove(OrigmoDim.Item(i))
                Next

                For Each ex As QueryException In MyEditor.QueryExceptions
                    OrigmoDim.Add(ex)
                Next
            End If

            ' MyQueryEditor is the same object as MyEditor, so every change below applies to the
            ' form's own editor and must be undone after the document is created.
            Dim MyQueryEditor As QueryEditor = MyEditor

            If Not ff.Tag Is Nothing Then

                ' CType throws if Tag holds some other type, and the outer Catch handles that
                ' case.
                Dim MyAction As AdomdInterop.Server.Action = CType(ff.Tag, AdomdInterop.Server.Action)

                If Not MyAction Is Nothing Then
                    ' The row limit is NUDRows when it is positive, otherwise 1000. For example,
                    ' 250 gives DrillthroughCommand(250) and 0 gives DrillthroughCommand(1000).
                    ' bIsDrillThrough chooses between the two command builders.
                    If ff.bIsDrillThrough Then
                        If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                            mOrigmdx2 = MyAction.DrillthroughCommand(ff.NUDRows.Value)
                        Else
                            mOrigmdx2 = MyAction.DrillthroughCommand(1000)
                        End If
                    Else
                        If Not ff.NUDRows Is Nothing AndAlso ff.NUDRows.Value > 0 Then
                            mOrigmdx2 = MyAction.DrillthroughCommandAkiSetValue(ff.NUDRows.Value)
                        Else
                            mOrigmdx2 = MyAction.DrillthroughCommandAkiSetValue(1000)
                        End If
                    End If

                    ' The last history entry temporarily carries the generated command and is set
                    ' back to mOrigmdx3 further down.
                    If Not MyEditor.QueryHistories Is Nothing Then
                        If MyEditor.QueryHistories.Count > 0 Then
                            MyQueryEditor.QueryHistories.Item( _
                                MyEditor.QueryHistories.Count - 1).MdxCommand = mOrigmdx2
                        End If
                    End If

                    Try
                        MyQueryEditor.QueryTableResultsMode = ff.ControlDrillThrough.ResultsMode

                        mIsExceptioDefined = MyEditor.IsExceptionDefined

                        ' When the drill-through control defines exceptions, the editor's own
                        ' exceptions are replaced by those in QueryExceptionsDT. A measure is also
                        ' added for each one; only the first call passes True as the fourth
                        ' argument.
                        If ff.ControlDrillThrough.IsExceptionsDefined Then

                            If Not MyQueryEditor.QueryExceptions Is Nothing Then
                                For i As Integer = MyQueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                    MyQueryEditor.QueryExceptions.Remove(MyQueryEditor.QueryExceptions.Item(i))
                                Next

                                If ff.ControlDrillThrough.QueryExceptionsDT.Count > 0 Then
                                    Dim i As Integer = 0
                                    For Each ex As QueryException In ff.ControlDrillThrough.QueryExceptionsDT

                                        Dim objMeasure As New QueryMeasure
                                        objMeasure.MeasureName = DirectCast(ex, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName
                                        objMeasure.MeasureCaption = DirectCast(ex, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                                        objMeasure.MaximumValue = ex.MaxValue
                                        objMeasure.MinimumValue = ex.MinValue
                                        objMeasure.ExcludeEmptyCells = ex.ExcludeEmptyCells
                                        objMeasure.IsExceptionDefined = True
                                        ' A clone is added so that the editor holds its own copy,
                                        ' and the restore step later removes it again.
                                        MyQueryEditor.QueryExceptions.Add(GarroTix.Utility.Poly.Clone(Of QueryException)(ex))
                                        Dim exceptionWhere As String = ""

                                        If i = 0 Then
                                            MyQueryEditor.AddExceptionMember(objMeasure, ex.MaxStyle, ex.MinStyle, True, True, "")
                                        Else
                                            MyQueryEditor.AddExceptionMember(objMeasure, ex.MaxStyle, ex.MinStyle, False, True, "")
                                        End If
                                        i += 1
                                    Next
                                End If
                            End If

                        End If
                        ' The comments join OriginalWherePart, the literal "|1|2|3|4|5|", the
                        ' action's MojiFilteri and a trailing "||||".
                        MyQueryEditor.ItemComments = ff.ControlDrillThrough.OriginalWherePart & "|1|2|3|4|5|" & ff.Action.MojiFilteri & "||||"
                        MyQueryEditor.MdxCommand = mOrigmdx2
                    Catch ex As Exception
                        ' A failure here is reported, but execution still reaches
                        ' CreateDynamicDocument with whatever partial state was set.
                        GarroTix.Orion.Utility.E(ex)
                        MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                    Try
                        ' The document is created while the editor is in its temporary state. This
                        ' call has its own Try, so the restore steps run even if it fails.
                        MainForm.DCProjectExplorer.DynamicDocumentExplorerControl.CreateDynamicDocument(MyQueryEditor)
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                        MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                    ' The last history entry gets back the MDX captured before the change.
                    If Not MyEditor.QueryHistories Is Nothing Then
                        If MyEditor.QueryHistories.Count > 0 Then
                            MyEditor.QueryHistories.Item( _
                                MyEditor.QueryHistories.Count - 1).MdxCommand = mOrigmdx3
                        End If
                    End If

                    ' MDX, comments and results mode are put back in a separate Try, so a failure
                    ' here does not skip the earlier document creation.
                    Try
                        MyEditor.MdxCommand = mOrigmdx
                        MyEditor.ItemComments = mOrigmdx4
                        MyEditor.QueryTableResultsMode = OrigGridResultMode

                        ' Because both variables refer to one object, this clears the temporary
                        ' clones and then re-adds the snapshot references.
                        If Not MyQueryEditor.QueryExceptions Is Nothing AndAlso Not OrigmoDim Is Nothing Then
                            For i As Integer = MyQueryEditor.QueryExceptions.Count - 1 To 0 Step -1
                                MyQueryEditor.QueryExceptions.Remove(MyQueryEditor.QueryExceptions.Item(i))
                            Next
                            If Not OrigmoDim Is Nothing Then
                                For Each m As QueryException In OrigmoDim
                                    MyEditor.QueryExceptions.Add(m)
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        GarroTix.Orion.Utility.E(ex)
                        MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If

            End If

        Catch ex As Exception
            ' The outer handler catches errors from the snapshot stage and the cast of Tag;
            ' failures inside the inner Try blocks are reported there instead.
            GarroTix.Orion.Utility.E(ex)
            MessageBox.Show("1", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
#End Region

End Class
End Namespace
