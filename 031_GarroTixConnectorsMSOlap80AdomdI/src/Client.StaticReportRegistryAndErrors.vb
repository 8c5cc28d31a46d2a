' Keeps the client's registry of static reports in step with the report files and folders on disk,
' and builds the error texts shown while a designer is loaded. Every register, unregister or
' rename changes the in-memory collection mvarStaticReports and the child elements of
' mvarRegisteredStaticReportsNode, then saves StaticReportsDocument to
' mvarRegisteredStaticReportsFileName so that the saved registry matches the collection.
' Unregister and rename clear the registry node and rebuild one element per report still in the
' collection. The Temp properties create their collections lazily on first access, each bound to
' this client.
Imports Microsoft.VisualBasic
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Essbase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MiscClasses
Imports GarroTix.Connectors.MSOlap80.Connectors
Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Connectors.XmlaHelper2000
Imports GarroTix.MiniGraph
Imports Microsoft.VisualBasic.ControlChars
Imports GarroTix.Connectors.MSOlap80.ErrorCodes
Imports GarroTix.Common.Licensing


Partial Public Class Client

#Region "Custom Code Region Client"

#Region "Attributes"

    ' Sometimes we need to deal with invalid documents, so we create them here
    ' and release them after all the processing is done.

#End Region

#Region "Methods"

    ''' <summary>
    ''' Register a Static Report.
    ''' </summary>
    ''' <param name="IsItFromSaveOrRegister">I identify if it explicitly comes as a register of the Force global refresh of static reports.</param>
    Public Function RegisterStaticReport(ByVal MyFileInfo As System.IO.FileInfo, ByRef MyErrorInfo As VirtualErrorInfoBase, Optional ByVal IsItFromSaveOrRegister As Boolean = False) As StaticReport
        ' Builds a bare report name from the file and registers it, returning the new
        ' StaticReport, or Nothing when the collection is missing, the name is taken, the document
        ' is invalid or any exception occurs; MyErrorInfo is never set here.
        Dim MyStaticReportName As String = ""
        Try

            ' Removes the directory text, every slash and backslash, and the extension from the
            ' file name, so "Sales.sreport-cfg" becomes "Sales"; Replace removes every occurrence,
            ' not just the trailing one.
            MyStaticReportName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
            MyStaticReportName = Replace(MyStaticReportName, "\", "")
            MyStaticReportName = Replace(MyStaticReportName, "/", "")

            MyStaticReportName = Replace(MyStaticReportName, MyFileInfo.Extension, "")
            If mvarStaticReports Is Nothing Then
                Return Nothing
            End If
            If mvarStaticReports.Count > 0 Then
                ' The collection is indexed here by the derived name; a non-Nothing entry means
                ' the name is already registered, so nothing is written.
                If Not mvarStaticReports(MyStaticReportName) Is Nothing Then
                    Return Nothing
                End If
            End If

            Dim MyDashBoardElement As XmlElement
            MyDashBoardElement = StaticReportsDocument.CreateElement("StaticReport")
            MyDashBoardElement.SetAttribute("name", MyStaticReportName)
            MyDashBoardElement.SetAttribute("location", MyFileInfo.DirectoryName)
            MyDashBoardElement.SetAttribute("description", "")
            ' The registry entry is appended and saved before the report is built, because the
            ' StaticReport constructor below runs against a registry that already lists it.
            mvarRegisteredStaticReportsNode.AppendChild(MyDashBoardElement)

            StaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)



            ' IsItFromSaveOrRegister is passed straight to the constructor, which decides what to
            ' do with it.
            Dim MyStaticReport As New StaticReport(Me, MyFileInfo.FullName, IsItFromSaveOrRegister)
            If MyStaticReport.IsValidDocument Then
                mvarStaticReports.Add(MyStaticReport)
                Return MyStaticReport
            End If
            ' An invalid document is never added to the collection, and its registry entry is
            ' removed and the file saved again, so the registry stays as it was before the call.
            mvarRegisteredStaticReportsNode.RemoveChild(MyDashBoardElement)
            StaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)

        Catch ex As Exception
            ' Nothing. Just return nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers a StaticReport object that already exists. It returns True when it adds the
    ''' report, and also when a report with the same name is already present, in which case nothing
    ''' changes.
    ''' </summary>
    Public Function RegisterStaticReport(ByVal MyStaticReport As StaticReport, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        If Not mvarStaticReports Is Nothing AndAlso mvarStaticReports.Count > 0 Then
            For Each QueryStaticReport As StaticReport In mvarStaticReports
                ' The name check uses Equals, so it is case-sensitive, unlike the ToUpper
                ' comparison in UnRegisterStaticReport and RenameStaticReport; "Sales" and "SALES"
                ' can both be registered here.
                If QueryStaticReport.ItemName.Equals(MyStaticReport.ItemName) Then
                    Return True
                End If
            Next
        End If

        Dim MyDashBoardElement As XmlElement = Nothing
        Try
            MyDashBoardElement = StaticReportsDocument.CreateElement("StaticReport")
            MyDashBoardElement.SetAttribute("name", MyStaticReport.ItemName)
            MyDashBoardElement.SetAttribute("location", MyStaticReport.ItemLocation)
            MyDashBoardElement.SetAttribute("description", MyStaticReport.ItemDescription)
            mvarRegisteredStaticReportsNode.AppendChild(MyDashBoardElement)
            StaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)

            ' Linking the new element to the report lets later code find its registry entry
            ' without searching the document.
            MyStaticReport.ClientElement = MyDashBoardElement
            Me.StaticReports.Add(MyStaticReport)

            Return True
        Catch ex As Exception
            ' The new element is removed only if it was attached before the failure. The function
            ' then falls off its end and returns the default False.
            If Not MyDashBoardElement Is Nothing AndAlso Not MyDashBoardElement.ParentNode Is Nothing Then
                mvarRegisteredStaticReportsNode.RemoveChild(MyDashBoardElement)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletes a registered report's folder and file from disk, removes the report from the
    ''' collection and rewrites the registry. It returns True only when a report with that name was
    ''' found and every step succeeded.
    ''' </summary>
    Public Function UnRegisterStaticReport(ByVal MyStaticReport As StaticReport, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean

        If mvarStaticReports Is Nothing Then
            Return False
        End If
        If mvarStaticReports.Count <= 0 Then
            Return False
        End If

        Dim Exist As Boolean = False
        Dim I As Integer

        For I = 0 To mvarStaticReports.Count - 1
            ' The match ignores case. The report passed in is the one later removed and whose
            ' paths are deleted, not necessarily mvarStaticReports(I).
            If mvarStaticReports(I).ItemName.ToUpper.Equals(MyStaticReport.ItemName.ToUpper) Then
                Exist = True
                Exit For
            End If
        Next

        Try

            If Exist Then

                ' The report's companion folder is ItemLocation\ItemName; Delete(True) removes it
                ' along with everything under it.
                Dim MyStaticReportPath As String = MyStaticReport.ItemLocation & "\" & MyStaticReport.ItemName
                Dim MyFileInfoQuery As New System.IO.DirectoryInfo(MyStaticReportPath)
                If MyFileInfoQuery.Exists Then
                    MyFileInfoQuery.Delete(True)
                End If

                If System.IO.File.Exists(MyStaticReport.ItemFile) Then
                    System.IO.File.Delete(MyStaticReport.ItemFile)
                End If

                mvarStaticReports.Remove(MyStaticReport)
                ' RemoveAll clears every child element and also any attributes of the registry
                ' node itself. The loop below then writes one element per report left in the
                ' collection, so the saved file lists exactly the remaining reports.
                mvarRegisteredStaticReportsNode.RemoveAll()
                If mvarStaticReports.Count > 0 Then
                    For I = 0 To mvarStaticReports.Count - 1
                        Dim MyDashBoardElement As XmlElement
                        MyDashBoardElement = StaticReportsDocument.CreateElement("StaticReport")
                        MyDashBoardElement.SetAttribute("name", mvarStaticReports(I).ItemName)
                        MyDashBoardElement.SetAttribute("location", mvarStaticReports(I).ItemLocation)
                        MyDashBoardElement.SetAttribute("description", mvarStaticReports(I).ItemDescription)
                        mvarRegisteredStaticReportsNode.AppendChild(MyDashBoardElement)
                    Next
                End If
                StaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Renames a report's .sreport-cfg file and its companion folder, then updates the in-memory
    ''' paths and rewrites the registry. The call is a no-op returning True when the new name equals
    ''' the old one, and it returns False when the name is not registered.
    ''' </summary>
    Public Function RenameStaticReport(ByRef MyStaticReport As StaticReport, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Dim OldName As String = MyStaticReport.ItemName
        If OldName.Equals(MyNewName) Then
            Return True
        End If

        Dim Exist As Boolean = False
        Dim I As Integer

        For I = 0 To mvarStaticReports.Count - 1
            If mvarStaticReports(I).ItemName.ToUpper.Equals(MyStaticReport.ItemName.ToUpper) Then
                Exist = True
                Exit For
            End If
        Next

        If Not Exist Then
            Return False
        End If

        Dim ReportFileOriginal As String
        Dim ReportFileTarget As String
        Dim MessageOutput As String
        Dim OriginalStaticReportPath As String
        Dim TargetStaticReportPath As String

        Try
            ' Both paths follow the ItemLocation\Name.sreport-cfg pattern; renaming "Sales" to
            ' "Q1" moves Sales.sreport-cfg to Q1.sreport-cfg in the same folder.
            ReportFileOriginal = MyStaticReport.ItemLocation & "\" & OldName & ".sreport-cfg"
            ReportFileTarget = MyStaticReport.ItemLocation & "\" & MyNewName & ".sreport-cfg"

            If File.Exists(ReportFileOriginal) Then
                ReportFileTarget = MyStaticReport.ItemLocation & "\" & MyNewName & ".sreport-cfg"
                ' VB's Rename moves both files and directories, so the same call handles the
                ' companion folder just below.
                Rename(ReportFileOriginal, ReportFileTarget)
                OriginalStaticReportPath = MyStaticReport.ItemLocation & "\" & OldName
                TargetStaticReportPath = MyStaticReport.ItemLocation & "\" & MyNewName
                ' The folder is renamed only if it exists; a report with no companion folder still
                ' gets its config file renamed.
                If Directory.Exists(OriginalStaticReportPath) Then
                    Rename(OriginalStaticReportPath, TargetStaticReportPath)
                End If
            Else
                ' A missing config file shows a modal warning and the method returns False without
                ' touching the collection or the registry.
                MessageOutput = "Static Report file " & ControlChars.NewLine
                MessageOutput = MessageOutput & "'" & MyStaticReport.ItemFile & "'" & ControlChars.NewLine
                MessageOutput = MessageOutput & "doesn't exists. " & ControlChars.NewLine
                MessageOutput = MessageOutput & "Cannot rename the Static Report."
                MessageBox.Show(MessageOutput, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Rename(TargetStaticReportPath, OriginalStaticReportPath)
                Return False
            End If

            If Not mvarStaticReports(I) Is Nothing Then
                mvarStaticReports(I).ItemName = MyNewName
                mvarStaticReports(I).ItemLocation = mvarStaticReports(I).ItemLocation
                mvarStaticReports(I).ItemFile = ReportFileTarget
            End If

            MyStaticReport.ItemName = MyNewName
            MyStaticReport.ItemLocation = MyStaticReport.ItemLocation
            MyStaticReport.ItemFile = ReportFileTarget

            ' Each child query report's location and file are re-pointed to the renamed folder,
            ' with the file following the TargetFolder\ItemName.staticReport-cfg pattern.
            If MyStaticReport.QueryStaticReports.Count > 0 Then
                For Each MyQueryStaticReport As QueryStaticReport In MyStaticReport.QueryStaticReports
                    MyQueryStaticReport.ItemLocation = TargetStaticReportPath
                    MyQueryStaticReport.ItemFile = TargetStaticReportPath & "\" & MyQueryStaticReport.ItemName & ".staticReport-cfg"
                Next
            End If

            ' As in UnRegisterStaticReport, the registry node is cleared and rebuilt from the
            ' collection so the saved names show the rename.
            mvarRegisteredStaticReportsNode.RemoveAll()

            If mvarStaticReports.Count > 0 Then
                For I = 0 To mvarStaticReports.Count - 1
                    Dim MyDashBoardElement As XmlElement
                    MyDashBoardElement = StaticReportsDocument.CreateElement("StaticReport")
                    MyDashBoardElement.SetAttribute("name", mvarStaticReports(I).ItemName)
                    MyDashBoardElement.SetAttribute("location", mvarStaticReports(I).ItemLocation)
                    MyDashBoardElement.SetAttribute("description", mvarStaticReports(I).ItemDescription)
                    mvarRegisteredStaticReportsNode.AppendChild(MyDashBoardElement)
                Next
            End If

            StaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The four Temp properties follow one pattern: each creates its collection with this client as
    ''' owner on first read and returns the same instance from then on.
    ''' </summary>
    Public ReadOnly Property TempQueryDashBoards() As QueryDashBoards
        Get
            If mvarTempQueryDashBoards Is Nothing Then
                mvarTempQueryDashBoards = New QueryDashBoards(Me)
            End If
            Return mvarTempQueryDashBoards
        End Get
    End Property

    Public ReadOnly Property TempStaticReports() As StaticReports
        Get
            If mvarTempStaticReports Is Nothing Then
                mvarTempStaticReports = New StaticReports(Me)
            End If
            Return mvarTempStaticReports
        End Get
    End Property

    Public ReadOnly Property TempDynamicDocuments() As QueryDynamicDocuments
        Get
            If mvarTempDynamicDocuments Is Nothing Then
                mvarTempDynamicDocuments = New QueryDynamicDocuments(Me)
            End If
            Return mvarTempDynamicDocuments
        End Get
    End Property

    Public ReadOnly Property TempProjects() As Projects
        Get
            If mvarTempProjects Is Nothing Then
                mvarTempProjects = New Projects(Me)
            End If
            Return mvarTempProjects
        End Get
    End Property

    ''' <summary>
    ''' Shows a modal error box only for the sender "ReconstructErrorMessageDesigner"; any other
    ''' sender value does nothing.
    ''' </summary>
    Public Sub ErrorMessage(ByVal sender As String, Optional ByVal SourceString As String = "", _
        Optional ByVal myElement As XmlElement = Nothing)

        Dim MessageToDisplay As String

        If sender = "ReconstructErrorMessageDesigner" Then
            MessageToDisplay = ""
            MessageToDisplay = "Can not reconstruct missing element in " & SourceString & "."
            MessageToDisplay = MessageToDisplay & ControlChars.NewLine
            MessageToDisplay = MessageToDisplay & ControlChars.NewLine
            MessageToDisplay = MessageToDisplay & "You may continue to load designer, but without that element."
            MessageToDisplay = MessageToDisplay & ControlChars.NewLine
            MessageToDisplay = MessageToDisplay & ControlChars.NewLine

            ' The element's inner XML is added only when it is non-empty. Each "/><" gets a line
            ' break so sibling empty elements show one per line, for example "<A/><B/>" becomes
            ' "<A/>" and "<B/>" on separate lines.
            If Not myElement Is Nothing AndAlso Not String.IsNullOrEmpty(myElement.InnerXml) AndAlso myElement.InnerXml.Length > 0 Then
                MessageToDisplay = MessageToDisplay & Replace(myElement.InnerXml, "/><", "/>" & ControlChars.NewLine & "<")
            End If

            MessageBox.Show(MessageToDisplay, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Builds, but does not show, the yes/no question asking whether to reconstruct a local
    ''' calculated element that cannot be found. The caller must display it and act on the answer.
    ''' </summary>
    Public Function ErrorReconstructMessage(ByVal myElement As XmlElement) As String
        Dim MessageToDisplay As String = ""
        MessageToDisplay = "Designer contains local calculated element:"
        MessageToDisplay = MessageToDisplay & ControlChars.NewLine & ControlChars.NewLine
        Dim MyUniqueNameAttribute As System.Xml.XmlAttribute

        Try
            ' Only QueryAxisMember elements add the value of their UniqueName attribute; any other
            ' element gives the message with a blank where the name would be.
            If myElement.Name.Equals("QueryAxisMember") Then
                If myElement.Attributes.Count > 0 Then
                    For Each MyUniqueNameAttribute In myElement.Attributes
                        If MyUniqueNameAttribute.Name.Equals("UniqueName") Then
                            MessageToDisplay = MessageToDisplay & "          " & MyUniqueNameAttribute.Value.ToString
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' If reading the element fails, for example when myElement is Nothing, a placeholder
            ' is put in place of the name and the rest of the message is still built.
            MessageToDisplay = MessageToDisplay & "** Error obtaining Unique Name **"
        End Try

        MessageToDisplay = MessageToDisplay & ControlChars.NewLine & ControlChars.NewLine
        MessageToDisplay = MessageToDisplay & "that can not be found on your computer."
        MessageToDisplay = MessageToDisplay & ControlChars.NewLine
        MessageToDisplay = MessageToDisplay & "Do you want to reconstruct that element?"
        MessageToDisplay = MessageToDisplay & ControlChars.NewLine
        Return MessageToDisplay
    End Function

#End Region

#End Region ' Custom Code Region

End Class
