Imports System.IO
Imports System.ComponentModel
Imports System.Xml
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Utility
Imports FileLibrary.GarroTixFileLibrary.GarroTixFileManager
Imports CommonDefinitions.CubePlayerDefinitions
Imports CommonErrorInfo.CubePlayerErrorInfo

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.ServerManager
Imports GarroTix.Connectors.MSOlap80.DatabaseManager
Imports GarroTix.Connectors.MSOlap80.CustomEventArguments
Imports GarroTix.Connectors.MSOlap80.MetaDataContainer
Imports GarroTix.Connectors.MSOlap80.SolutionsManager
Imports GarroTix.Connectors.MSOlap80.cubePlayerExpressionParser
Imports GarroTix.Connectors.MSOlap80.FilterManager
Imports GarroTix.Connectors.MSOlap80.ParameterManager

Imports GarroTix.Connectors.MSOlap80.ChangeTracker
Imports GarroTix.Connectors.MSOlap80.SolutionConstructor
Imports GarroTix.Connectors.MSOlap80.DynamicMetaDataTracker

Partial Public Class Client




#Region " private members "



#End Region

#Region " public methods "


    ''' <summary>
    ''' Returns False when the project has no client element, is not found in the collection, a file
    ''' check fails, or an exception occurs. An exception falls through to End Function, which
    ''' yields False. A new name equal to the current one (case-sensitive) returns True with no
    ''' change.
    ''' </summary>
    Public Function RenameProject(ByRef MyProject As Project, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
            If MyProject.ClientSolutionElement Is Nothing Then
                Return False
            Else
                If MyProject.ItemName.Equals(MyNewName) Then
                    Return True
                End If
                ' first check if the project name is already registered in solutions
                Dim IsAProjectDefaultSolution As Boolean = False
                Dim MyOtherProject As Project = Nothing
                ' After Exit For, MyOtherProject is the collection's own instance. The renames
                ' below act on it, and it is handed back through MyProject.
                For Each MyOtherProject In Me.mvarProjects
                    If MyOtherProject.ItemName = MyProject.ItemName Then
                        IsAProjectDefaultSolution = True
                        Exit For
                    End If
                Next

                ' if project is not a registered solution then return error
                If Not IsAProjectDefaultSolution Then Return False

                Try
                    Dim OldFileName As String
                    Dim NewFileName As String
                    Dim DialogText As String

                    OldFileName = MyProject.ItemFile
                    ' Example: ItemLocation "C:\Reports" and MyNewName "Sales" give
                    ' "C:\Reports\Sales.project-cfg".
                    NewFileName = MyProject.ItemLocation & "\" & MyNewName & ".project-cfg"
                    If File.Exists(OldFileName) Then
                        If File.Exists(NewFileName) AndAlso Not OldFileName.ToUpper.Equals(NewFileName.ToUpper) Then
                            DialogText = "project " & vbCrLf
                            DialogText += "'" & NewFileName & "'" & vbCrLf
                            DialogText += "already exists. " & vbCrLf
                            DialogText += "Cannot rename the project."

                            MsgBox(DialogText)
                            Return False
                        Else
                            ' rename project file
                            Rename(OldFileName, NewFileName)
                            ' rename project name in xml element
                            MyOtherProject.ClientSolutionElement.SetAttribute("name", MyNewName)
                            ' save the change to solutions document
                            Me.mvarRegisteredProjectsDocument.Save(Me.mvarRegisteredProjectsFileName)
                            ' rename project name in project element
                            MyOtherProject.ProjectElement.SetAttribute("name", MyNewName)
                            ' save the change to project document
                            MyOtherProject.ProjectDocument.Save(NewFileName)

                            ' --------------
                            ' change the project name
                            ' --------------
                            ' set the project name to new name
                            MyOtherProject.ItemName = MyNewName
                            ' set the project file to new file
                            MyOtherProject.ItemFile = NewFileName

                            ' if the item in My Project passed from calling procedure the set it to MyNewName
                            ' this is a precautionary measure
                            MyProject = MyOtherProject
                        End If
                    Else
                        DialogText = "project " & vbCrLf
                        DialogText += "'" & OldFileName & "'" & vbCrLf
                        DialogText += "doesn't exists. " & vbCrLf
                        DialogText += "Cannot rename the project."

                        MsgBox(DialogText)
                        Return False
                    End If
                    Return True

                Catch ex As Exception

                End Try
            End If

  End Function

#End Region

#Region " query dashboards management routines "

    Public Function RegisterDashBoard(ByVal MyFileInfo As FileInfo, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryDashBoard
    Dim MyDashBoardItemName As String = ""
    Dim MyDashBoardElement As XmlElement
    Try
      ' Derives the item name from the file name. For "Sales.dashboard-cfg" with Extension
      ' ".dashboard-cfg" the result is "Sales". Replace removes every occurrence of the extension
      ' text, not only the trailing one.
      MyDashBoardItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
      MyDashBoardItemName = Replace(MyDashBoardItemName, "\", "")
      MyDashBoardItemName = Replace(MyDashBoardItemName, "/", "")
      MyDashBoardItemName = Replace(MyDashBoardItemName, MyFileInfo.Extension, "")

      If Me.mvarQueryDashBoards Is Nothing Then Return Nothing
      If Me.mvarQueryDashBoards.Count > 0 Then
        ' if a dashboard exists with the same name return 
        If Not Me.mvarQueryDashBoards(MyDashBoardItemName) Is Nothing Then
          Return Nothing
        End If
      End If

      ' add a new element in client section inside query dashboards which holds 
      ' details about the dashboard
      MyDashBoardElement = Me.mvarRegisteredDashBoardsDocument.CreateElement("QueryDashBoard")
      MyDashBoardElement.SetAttribute("name", MyDashBoardItemName)
      MyDashBoardElement.SetAttribute("location", MyFileInfo.DirectoryName)
      MyDashBoardElement.SetAttribute("description", "")

      ' dashboard can now be loaded
      ' to load the dashboard and construct all metadata for it 
      ' create a new query dashboard object from this file path
      Dim MyQueryDashBoard As QueryDashBoard = New QueryDashBoard(Me, MyFileInfo.FullName)
      ' to verify whether query dashboard is a valid dahsboard or not
      If MyQueryDashBoard.IsValidDocument Then
        ' if it is a valid dashboard set the client solution element to MyDashBoardElement
        ' this is important for coordination between metadata and client
        MyQueryDashBoard.ClientElement = MyDashBoardElement
        Me.mvarRegisteredDashBoardsNode.AppendChild(MyDashBoardElement)
        ' save the change to the preferences file
        Me.mvarRegisteredDashBoardsDocument.Save(Me.mvarRegisteredDashBoardsFileName)
        ' add it to collection of dashboards
        Me.mvarQueryDashBoards.Add(MyQueryDashBoard)
        Return MyQueryDashBoard
      End If
    Catch ex As Exception

    End Try
    Return Nothing
  End Function

    ''' <summary>
    ''' Returns True when an item with the same name (exact comparison) is already in the
    ''' collection, without adding anything.
    ''' </summary>
    Public Function RegisterDashBoard(ByVal MyDashBoard As QueryDashBoard, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        Dim MyQueryDashBoard As QueryDashBoard
        Dim MyQueryDashBoardElement As XmlElement
      If Me.mvarQueryDashBoards Is Nothing Then Return False
      ' The duplicate check only runs when the collection already holds items.
      If MyDashBoard.IsTempDashBoard Then
          ' Temporary dashboards are kept in memory only. No element is written to the
          ' preferences file.
          Me.mvarQueryDashBoards.Add(MyDashBoard)
          Return True
      End If
      If Me.mvarQueryDashBoards.Count > 0 Then
          ' if a dashboard exists with the same name return 
          For Each MyQueryDashBoard In Me.mvarQueryDashBoards
              If MyQueryDashBoard.ItemName = MyDashBoard.ItemName Then
                  Return True
              End If
          Next
      End If
    Try
      MyQueryDashBoardElement = Me.mvarRegisteredDashBoardsDocument.CreateElement("QueryDashBoard")

      MyQueryDashBoardElement.SetAttribute("name", MyDashBoard.ItemName)
      MyQueryDashBoardElement.SetAttribute("location", MyDashBoard.ItemLocation)
      MyQueryDashBoardElement.SetAttribute("description", MyDashBoard.ItemDescription)
      Me.mvarRegisteredDashBoardsNode.AppendChild(MyQueryDashBoardElement)

      ' save the change to the preferences file
      Me.mvarRegisteredDashBoardsDocument.Save(Me.mvarRegisteredDashBoardsFileName)

      ' then set client element for dashboard
      ' and add it to collection
      MyDashBoard.ClientElement = MyQueryDashBoardElement
      Me.QueryDashBoards.Add(MyDashBoard)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Temporary dashboards are matched by name ignoring case. Others are matched exactly and must
  ''' have a client element. When no match is found, or when an exception occurs, the function
  ''' returns False.
  ''' </summary>
  Public Function UnRegisterDashBoard(ByVal MyDashBoard As QueryDashBoard, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
    If mvarQueryDashBoards Is Nothing Then Return False
    If mvarQueryDashBoards.Count <= 0 Then Return False

    If MyDashBoard.IsTempDashBoard Then
      ' if the dashboard is a temporary dashboard 
      ' then remove it from the collection
      Dim bolExists As Boolean = False
      Dim index As Integer = 0
      ' search all dashboards in collection
      For index = 0 To mvarQueryDashBoards.Count - 1
        ' when the dashboard is found in collection
        ' just remove it from the collection
        If mvarQueryDashBoards(index).ItemName.ToUpper.Equals(MyDashBoard.ItemName.ToUpper) Then
          bolExists = True
          Exit For
        End If
      Next
      If Not bolExists Then Return False
      ' After Exit For, index keeps the position of the match. That is why the removal is guarded
      ' by bolExists and not by the loop result.
      If Not (mvarQueryDashBoards(index) Is Nothing) Then mvarQueryDashBoards.Remove(mvarQueryDashBoards(index))
      ' physically delete the file from disk
      Dim fileName As String = MyDashBoard.ItemFile
      If File.Exists(fileName) Then File.Delete(fileName)
      UnRegisterDashBoard = True
      Return True
    Else
      ' for dashboardds other than temporary dashboards
      ' the client element must be non-nothing
      If MyDashBoard.ClientElement Is Nothing Then
        Return False
      End If

      ' get the dashboard object by name from collection
      Dim deleteDashBoard As Boolean = False
      Dim tmpDashBoard As QueryDashBoard = Nothing
      ' determine the item from collection
      For Each tmpDashBoard In mvarQueryDashBoards
        If tmpDashBoard.ItemName = MyDashBoard.ItemName Then
          deleteDashBoard = True
          Exit For
        End If
      Next

      Try
        ' if the item is found then remove it
        If deleteDashBoard AndAlso (Not (tmpDashBoard Is Nothing)) Then
          ' get name of the file
          Dim fileName As String = tmpDashBoard.ItemFile
          ' first remove the dashboard from XML element
          mvarRegisteredDashBoardsNode.RemoveChild(tmpDashBoard.ClientElement)
          ' save the change to preferences file
          mvarRegisteredDashBoardsDocument.Save(mvarRegisteredDashBoardsFileName)
          ' then remove the dashboard from the collection
          Me.QueryDashBoards.Remove(tmpDashBoard)
          ' finally delete the file 
          If File.Exists(fileName) Then File.Delete(fileName)

          Return True
        End If
      Catch ex As Exception
        Return False
      End Try

    End If
  End Function

    Public Function RenameDashBoard(ByRef MyDashBoard As QueryDashBoard, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
        If MyDashBoard.ClientElement Is Nothing Then
            Return False
        Else
            If MyDashBoard.ItemName.Equals(MyNewName) Then
                Return True
            End If
            ' first check if the dashboard name is already registered in solutions
            Dim IsADashBoardDefaultSolution As Boolean = False
            Dim MyOtherDashBoard As QueryDashBoard = Nothing
            ' The tooltip is reset even when the rename later fails.
            MyDashBoard.ResetToolTip()
            ' After Exit For, MyOtherDashBoard is the registered instance that all later changes
            ' apply to.
            For Each MyOtherDashBoard In Me.mvarQueryDashBoards
                If MyOtherDashBoard.ItemName.ToUpper.Equals(MyDashBoard.ItemName.ToUpper) Then
                    IsADashBoardDefaultSolution = True
                    Exit For
                End If
            Next

            ' if dashboard is not a registered solution then return error
            If Not IsADashBoardDefaultSolution Then Return False

            Try
                Dim OldFileName As String
                Dim NewFileName As String
                Dim DialogText As String

                OldFileName = MyDashBoard.ItemFile

                ' The new file keeps the location and only changes the name, for example
                ' "C:\Reports\Sales.dashboard-cfg".
                NewFileName = MyDashBoard.ItemLocation & "\" & MyNewName & ".dashboard-cfg"
                If File.Exists(OldFileName) Then
                    If File.Exists(NewFileName) Then
                        ' when both old and new names are same, then skip this check
                        ' if old name is different from new name, then do check for existing file with new name
                        If Not OldFileName.ToUpper.Equals(NewFileName.ToUpper) Then
                            DialogText = "Dashboard by name "
                            DialogText += "'" & MyNewName & "' "
                            DialogText += "already exists. " & vbCrLf
                            DialogText += "Cannot rename the dashboard."

                            MessageBox.Show(DialogText, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False
                        End If
                    End If
                        ' rename dashboard file
                        Rename(OldFileName, NewFileName)
                        ' rename dashboard name in xml element
                        MyOtherDashBoard.ClientElement.SetAttribute("name", MyNewName)
                        ' save the change to solutions document
                        Me.mvarRegisteredDashBoardsDocument.Save(Me.mvarRegisteredDashBoardsFileName)
                        ' rename dashboard name in dashboard root element
                        MyOtherDashBoard.ItemRoot.SetAttribute("name", MyNewName)
                        ' save the change to dashboard document
                        MyOtherDashBoard.QueryDocument.Save(NewFileName)

                        ' --------------
                        ' change the dashboard name
                        ' --------------
                        ' set the dashboard name to new name
                        MyOtherDashBoard.ItemName = MyNewName
                        ' set the dashboard file to new file
                        MyOtherDashBoard.ItemFile = NewFileName

                        ' if the item in My Dashboard passed from calling procedure the set it to MyNewName
                        ' this is a precautionary measure
                        MyDashBoard = MyOtherDashBoard
                        MyDashBoard.ItemName = MyNewName
                        MyDashBoard.ItemFile = NewFileName
                    Else
                        DialogText = "Dashboard " & vbCrLf
                        DialogText += "'" & OldFileName & "'" & vbCrLf
                        DialogText += "doesn't exists. " & vbCrLf
                        DialogText += "Cannot rename the dashboard."

                        MessageBox.Show(DialogText, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                End If
                Return True

            Catch ex As Exception
                Return False
            End Try


        End If
  End Function

  Public Function ReplaceDashBoard(ByRef MyDashBoard As QueryDashBoard, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase, Optional ByVal MyRegister As Boolean = True) As Boolean
    ' MyNewName names the registered dashboard to be replaced, matched ignoring case. Its file
    ' path becomes the copy target.
    Dim MyRegisteredDashBoard As String = ""
    Dim MyNewNamePath As String = ""
    Dim MyDashBoardElement As XmlElement
    Dim IsRegisteredDashboard As Boolean = False
    Dim MyQueryDashBoard As QueryDashBoard = Nothing
    If Not (Me.mvarQueryDashBoards Is Nothing) AndAlso Me.mvarQueryDashBoards.Count > 0 Then
      For index As Integer = 0 To Me.mvarQueryDashBoards.Count - 1
        If mvarQueryDashBoards.Item(index).ItemName.ToUpper().Equals(MyNewName.ToUpper()) Then
          MyQueryDashBoard = mvarQueryDashBoards.Item(index)
          MyRegisteredDashBoard = mvarQueryDashBoards.Item(index).ItemFile
          IsRegisteredDashboard = True
          Exit For
        End If
      Next
    End If

    Try
      Dim MyOverwrite As Boolean = False
      If IsRegisteredDashboard Then
        If Not (MyRegisteredDashBoard = "") Then
          ' the registered file is replaced by the copy below
          MyOverwrite = True
        Else
          ' A matched dashboard with no file path gets the target DashBoardDirectory plus
          ' ItemName, with no extension added.
          MyRegisteredDashBoard = DashBoardDirectory & "\" & MyDashBoard.ItemName
        End If
      End If
      ' When no registered dashboard matched MyNewName the destination is still an empty string,
      ' File.Copy throws ArgumentException, and the function returns False before any collection
      ' or XML change. File.Copy overwrites only the matched dashboard's registered file; any other
      ' existing file at the destination makes the copy fail. The matched dashboard is removed
      ' from the collection only after the copy succeeds.
      File.Copy(MyDashBoard.ItemFile, MyRegisteredDashBoard, MyOverwrite)
      If Not (MyQueryDashBoard Is Nothing) Then
        mvarQueryDashBoards.Remove(MyQueryDashBoard)
      End If
      If MyRegister Then
        ' With MyRegister False, the matched dashboard is removed and nothing takes its place, so
        ' the rebuilt XML no longer lists it.
        mvarQueryDashBoards.Add(MyDashBoard)
      End If
      ' The registered node is cleared and rebuilt from the collection, so the saved order and
      ' contents follow the collection exactly. Each pass assigns the new element to the
      ' ClientElement of that item in the collection.
      Me.mvarRegisteredDashBoardsNode.RemoveAll()
      If Not (mvarQueryDashBoards Is Nothing) Then
        If mvarQueryDashBoards.Count > 0 Then
          For index As Integer = 0 To Me.mvarQueryDashBoards.Count - 1
            MyDashBoardElement = Me.mvarRegisteredDashBoardsDocument.CreateElement("QueryDashBoard")
            MyDashBoardElement.SetAttribute("name", mvarQueryDashBoards.Item(index).ItemName)
            MyDashBoardElement.SetAttribute("location", mvarQueryDashBoards.Item(index).ItemLocation)
            MyDashBoardElement.SetAttribute("description", mvarQueryDashBoards.Item(index).ItemDescription)
            Me.mvarRegisteredDashBoardsNode.AppendChild(MyDashBoardElement)
            mvarQueryDashBoards.Item(index).ClientElement = MyDashBoardElement
          Next
        End If
      End If


      Me.mvarRegisteredDashBoardsDocument.Save(Me.mvarRegisteredDashBoardsFileName)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

#End Region

#Region " Query Dynamic Document Management functions "

  Public Function RegisterQueryDynamicDocument(ByVal MyFileInfo As FileInfo, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryDynamicDocument
    Dim MyDocumentItemName As String = ""
      Dim MyDocumentElement As XmlElement
    Try
      ' Same name derivation as for dashboards. For "Q1.dyndoc-cfg" the result is "Q1".
      MyDocumentItemName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
      MyDocumentItemName = Replace(MyDocumentItemName, "\", "")
      MyDocumentItemName = Replace(MyDocumentItemName, "/", "")
      MyDocumentItemName = Replace(MyDocumentItemName, MyFileInfo.Extension, "")

      If Me.mvarDynamicDocuments Is Nothing Then Return Nothing
      If Me.mvarDynamicDocuments.Count > 0 Then
        ' if a dynamic document exists with the same name return 
        If Not Me.mvarDynamicDocuments(MyDocumentItemName) Is Nothing Then
          Return Nothing
        End If
      End If

      ' add a new element in client section inside query dynamic documents which holds 
      ' details about the dynamic document
      MyDocumentElement = Me.QueryDynamicDocumentsDocument.CreateElement("QueryDynamicDocument")
      MyDocumentElement.SetAttribute("name", MyDocumentItemName)
      MyDocumentElement.SetAttribute("location", MyFileInfo.DirectoryName)
      MyDocumentElement.SetAttribute("description", "")
      Me.mvarRegisteredDynamicDocumentsNode.AppendChild(MyDocumentElement)
      ' save the change to the preferences file
      Me.QueryDynamicDocumentsDocument.Save(Me.mvarRegisteredDynamicDocumentsFileName)

      ' query dynamic document can now be loaded
      ' to load the dynamic document and construct all metadata for it 
      ' create a new query dynamic document object from this file path
      Dim MyQueryDynamicDocument As QueryDynamicDocument = New QueryDynamicDocument(Me, Me.mvarDynamicProject, MyFileInfo.FullName)
      ' to verify whether query dynamic document is a valid document or not
      If MyQueryDynamicDocument.IsValidDocument Then
        ' if it is a valid document set the client element to MyDocumentElement
        ' this is important for coordination between metadata and client
        MyQueryDynamicDocument.ClientElement = MyDocumentElement
        ' A valid document without a Solution is not added to the collection, but its element has
        ' already been saved to the preferences file.
        If Not (MyQueryDynamicDocument.Solution Is Nothing) Then
          ' add it to collection of dynamic documents
          Me.mvarDynamicDocuments.Add(MyQueryDynamicDocument)

          Return MyQueryDynamicDocument
        Else
          Return Nothing
        End If
      End If
    Catch ex As Exception

    End Try


    Return Nothing
  End Function

  ''' <summary>
  ''' A document already registered under the same name, ignoring case, counts as success and is not
  ''' added again.
  ''' </summary>
  Public Function RegisterQueryDynamicDocument(ByRef MyQueryDynamicDocument As QueryDynamicDocument, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
    Dim MyDocumentElement As XmlElement
    Dim IsDocumentRegistered As Boolean = False
    If Me.mvarDynamicDocuments Is Nothing Then Return False
    If Me.mvarDynamicDocuments.Count > 0 Then
      ' check if dynamic document already exists

      For index As Integer = 0 To Me.mvarDynamicDocuments.Count - 1
        If mvarDynamicDocuments.Item(index).ItemName.ToUpper().Equals(MyQueryDynamicDocument.ItemName.ToUpper()) Then
          IsDocumentRegistered = True
          Exit For
        End If
      Next
      ' if the document is already registered then return true
      If IsDocumentRegistered Then
        Return True
      End If
    End If

    Try
      ' add a new element in client section inside dynamic documents which holds 
      ' details about the dynamic document
      MyDocumentElement = Me.QueryDynamicDocumentsDocument.CreateElement("QueryDynamicDocument")
      MyDocumentElement.SetAttribute("name", MyQueryDynamicDocument.ItemName)
      MyDocumentElement.SetAttribute("location", MyQueryDynamicDocument.ItemLocation)
      MyDocumentElement.SetAttribute("description", MyQueryDynamicDocument.ItemDescription)
      Me.mvarRegisteredDynamicDocumentsNode.AppendChild(MyDocumentElement)
      ' save the change to the preferences file
      Me.QueryDynamicDocumentsDocument.Save(Me.mvarRegisteredDynamicDocumentsFileName)
      ' first set Client element of query dynamic document
      ' then add it to the collection of dynamic documents
      MyQueryDynamicDocument.ClientElement = MyDocumentElement
      Me.mvarDynamicDocuments.Add(MyQueryDynamicDocument)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Needs at least one child under the registered node. With an empty preferences section this
  ''' returns False even if the collection holds the document. An exception falls through and yields
  ''' False.
  ''' </summary>
  Public Function UnRegisterQueryDynamicDocument(ByRef MyQueryDynamicDocument As QueryDynamicDocument, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
    If Me.mvarDynamicDocuments Is Nothing Then Return False
    If Me.mvarRegisteredDynamicDocumentsNode Is Nothing Then Return False
    If Me.mvarRegisteredDynamicDocumentsNode.ChildNodes Is Nothing Then Return False
    If Me.mvarRegisteredDynamicDocumentsNode.ChildNodes.Count <= 0 Then Return False
    Dim MyIndex As Integer
    Dim IsDocumentRegistered As Boolean = False
    If Me.mvarDynamicDocuments.Count > 0 Then
      ' check if dynamic document already exists

      For MyIndex = 0 To Me.mvarDynamicDocuments.Count - 1
        If mvarDynamicDocuments.Item(MyIndex).ItemName.ToUpper().Equals(MyQueryDynamicDocument.ItemName.ToUpper()) Then
          IsDocumentRegistered = True
          Exit For
        End If
      Next
    End If
    If Not IsDocumentRegistered Then
      Return False
    End If
    Try
      ' The file is deleted first. If a later step throws, the document stays in the collection
      ' and in the XML without its file.
      If File.Exists(MyQueryDynamicDocument.ItemFile) Then
        File.Delete(MyQueryDynamicDocument.ItemFile)
      End If
      ' A failure to unregister the solution from its project is ignored, so the collection and
      ' the preferences file are still updated.
      Try
        MyQueryDynamicDocument.Project.UnRegisterSolution(MyQueryDynamicDocument.Solution, MyErrorInfo)
      Catch ex As Exception
        ' just catch exception and do nothing
      End Try

      Me.mvarDynamicDocuments.Remove(MyQueryDynamicDocument)
      ' The node is rebuilt from the remaining collection. The new elements are not assigned back
      ' to the documents' ClientElement.
      Me.mvarRegisteredDynamicDocumentsNode.RemoveAll()
      If mvarDynamicDocuments.Count > 0 Then
        Dim MyDocumentElement As XmlElement
        For MyIndex = 0 To mvarDynamicDocuments.Count - 1
          MyDocumentElement = Me.QueryDynamicDocumentsDocument.CreateElement("QueryDynamicDocument")
          MyDocumentElement.SetAttribute("name", mvarDynamicDocuments.Item(MyIndex).ItemName)
          MyDocumentElement.SetAttribute("location", mvarDynamicDocuments.Item(MyIndex).ItemLocation)
          MyDocumentElement.SetAttribute("description", mvarDynamicDocuments.Item(MyIndex).ItemDescription)
          mvarRegisteredDynamicDocumentsNode.AppendChild(MyDocumentElement)
        Next
      End If
      QueryDynamicDocumentsDocument.Save(mvarRegisteredDynamicDocumentsFileName)
      Return True
    Catch ex As Exception

    End Try


  End Function

  Public Function RenameQueryDynamicDocument(ByRef MyQueryDynamicDocument As QueryDynamicDocument, ByVal MyNewName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As Boolean
    Dim MyIndex As Integer
    ' An unchanged name (case-sensitive) returns True before any registration check.
    If MyQueryDynamicDocument.ItemName.Equals(MyNewName) Then
      Return True
    End If
    If Me.mvarDynamicDocuments Is Nothing Then Return False
    If Me.mvarRegisteredDynamicDocumentsNode Is Nothing Then Return False
    If Me.mvarRegisteredDynamicDocumentsNode.ChildNodes Is Nothing Then Return False
    ' An empty preferences section makes the rename fail even when the collection holds the
    ' document.
    If Me.mvarRegisteredDynamicDocumentsNode.ChildNodes.Count <= 0 Then Return False
    Dim IsDocumentRegistered As Boolean = False
    If Me.mvarDynamicDocuments.Count > 0 Then
      ' check if dynamic document already exists

      For MyIndex = 0 To Me.mvarDynamicDocuments.Count - 1
        If mvarDynamicDocuments.Item(MyIndex).ItemName.ToUpper().Equals(MyQueryDynamicDocument.ItemName.ToUpper()) Then
          IsDocumentRegistered = True
          Exit For
        End If
      Next
    End If
    If Not IsDocumentRegistered Then
      Return False
    End If
    Try
      Dim OldFileName As String
      Dim NewFileName As String
      Dim DialogText As String

      OldFileName = MyQueryDynamicDocument.ItemFile

      ' The new file stays in the same location with the ".dyndoc-cfg" extension.
      NewFileName = MyQueryDynamicDocument.ItemLocation & "\" & MyNewName & ".dyndoc-cfg"
      If File.Exists(OldFileName) Then
        If File.Exists(NewFileName) Then
          ' Same case-only rule as for dashboards: a new path that matches the old one apart from
          ' case is not treated as a clash.
          If Not OldFileName.ToUpper().Equals(NewFileName.ToUpper()) Then


            DialogText = "Dynamic document by name "
            DialogText += "'" & MyNewName & "' "
            DialogText += "already exists. " & vbCrLf
            DialogText += "Cannot rename the Dynamic document."

            MessageBox.Show(DialogText, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False

          End If
         
        End If
        ' rename dynamic document file
        Rename(OldFileName, NewFileName)
      Else
        DialogText = "Dynamic document file " & vbCrLf
        DialogText += "'" & MyQueryDynamicDocument.ItemFile & "'" & vbCrLf
        DialogText += "doesn't exists. " & vbCrLf
        DialogText += "Cannot rename the Dynamic document."

        MessageBox.Show(DialogText, "Rename Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
            End If

          ' MyIndex still holds the position found by the search loop above because that loop
          ' leaves with Exit For. Nothing between the loop and this line may reuse MyIndex.
          If Not (mvarDynamicDocuments.Item(MyIndex) Is Nothing) Then
              mvarDynamicDocuments.Item(MyIndex).ItemName = MyNewName
              mvarDynamicDocuments.Item(MyIndex).ItemLocation = MyQueryDynamicDocument.ItemLocation
              mvarDynamicDocuments.Item(MyIndex).ItemFile = NewFileName
          End If

      ' set the dynamic document name to new name
      MyQueryDynamicDocument.ItemName = MyNewName
      MyQueryDynamicDocument.ItemLocation = MyQueryDynamicDocument.ItemLocation
      ' set the dynamic document file to new file
      MyQueryDynamicDocument.ItemFile = NewFileName


      ' The node is rebuilt from the collection so the saved file reflects the renamed entry. The
      ' function returns False when an exception occurs.
      Me.mvarRegisteredDynamicDocumentsNode.RemoveAll()
      If Me.mvarDynamicDocuments.Count > 0 Then
        Dim MyDocumentElement As XmlElement
        For MyIndex = 0 To Me.mvarDynamicDocuments.Count - 1
          MyDocumentElement = Me.QueryDynamicDocumentsDocument.CreateElement("QueryDynamicDocument")
          MyDocumentElement.SetAttribute("name", Me.mvarDynamicDocuments.Item(MyIndex).ItemName)
          MyDocumentElement.SetAttribute("location", Me.mvarDynamicDocuments.Item(MyIndex).ItemLocation)
          MyDocumentElement.SetAttribute("description", Me.mvarDynamicDocuments.Item(MyIndex).ItemDescription)
          Me.mvarRegisteredDynamicDocumentsNode.AppendChild(MyDocumentElement)
        Next
      End If
      Me.QueryDynamicDocumentsDocument.Save(Me.mvarRegisteredDynamicDocumentsFileName)
      Return True

    Catch ex As Exception

    End Try


  End Function
#End Region

End Class
