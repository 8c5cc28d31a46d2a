' Resolves the folder tree of the master catalog and keeps several user settings in the XML
' configuration document. InitailiseMasterCatalogDirectories turns each expected folder under the
' catalog root into a path field, leaving an empty string for any folder that is missing;
' IsMasterCatalogValid and the error report then read those same fields. The quick access toolbar
' is stored as a semicolon-separated list of item IDs in a CDATA section of the QatMenus element.
' BuildQatMenusString writes that list from the live toolbar, and ParseQatMenusString reads it,
' clears the toolbar and adds each ID back through AddToQatMenus. Tooltips, the editor font and
' the designer settings each have their own element, and their setters and SAVE write the
' configuration file to disk straight away.
Imports System.IO
Imports System.Xml

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class CPConfiguration

  ''' <summary>
  ''' Name of the configuration element that holds the toolbar ID list; BuildQatMenusString creates
  ''' it under the root node when it is missing.
  ''' </summary>
  Private Const CP_QAT_MENUS As String = "QatMenus"

  ''' <summary>
  ''' Element whose first attribute, when it is named value, holds the tooltip switch read by
  ''' ShowToolTip; while it is Nothing, tooltips count as on.
  ''' </summary>
  Private mvarItemToolTips As XmlElement
  ''' <summary>
  ''' Element whose first child, when it is a CDATA section, holds the saved toolbar ID list; it is
  ''' Nothing until loaded or created.
  ''' </summary>
  Private mvarItemQatMenus As XmlElement

  'Mastercatalog

  Private mvarMasterCalculatedObjects As String

  ''' <summary>
  ''' Full path of the CubePlayer Objects folder, or an empty string when that folder was not found;
  ''' the Calculated Objects path above follows the same rule.
  ''' </summary>
  Private mvarMasterCubePlayerObjects As String

  ''' <summary>
  ''' Set to True by InitialiseRepository once the repository folder it was given is found to exist.
  ''' </summary>
  Private DidWe As Boolean

  ''' <summary>
  ''' Folder name only, without its parent path, of the last repository that InitialiseRepository
  ''' found.
  ''' </summary>
  Private mvarDisplayName As String
  Private mvarDisplayLocation As String

  ''' <summary>
  ''' A Nothing repository returns at once, and an empty string leaves the Try with nothing done. A
  ''' folder that does not exist produces exactly one message box and a splash screen note, and is
  ''' added to NotAvailableMAsterCatalogs. Any other exception is swallowed by the outer Catch.
  ''' </summary>
  Private Sub InitialiseRepository(ByVal repository As String)
    Dim myMessage As String
    Dim myDirectoryInfo As DirectoryInfo
    Dim myAttributes As FileAttributes

    Try
      If repository Is Nothing Then Exit Sub
      If repository.Equals(String.Empty) Then Exit Try

      myDirectoryInfo = New DirectoryInfo(repository)
      If Not myDirectoryInfo.Exists Then
        Dim myErrorShown As Boolean = False
        Try
          ' Reading Attributes of a folder that does not exist can throw. When it does, the
          ' exception text goes into the message, and myErrorShown stops the plainer message below
          ' from appearing as well.
          myAttributes = myDirectoryInfo.Attributes
        Catch ex As Exception
          myErrorShown = True
          myMessage = ""
          ' The leading spaces and the trailing colon lay the message out, with the repository
          ' path on its own line underneath.
          myMessage = "                        " & My.Resources.CubePlayerLocalization.Z00101_ERROR_MC_CONNECT & ":               " & vbCrLf
          myMessage = myMessage & "                        " & repository.ToString() & vbCrLf & vbCrLf
          myMessage = myMessage & "                        " & ex.Message & vbCrLf
          FormMain.MainForm.mySplashScreen.InfoText = "Error MC > " & repository.ToString()
          MessageBox.Show(myMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        If Not myErrorShown Then
          myMessage = ""
          myMessage = "                        " & My.Resources.CubePlayerLocalization.Z00101_ERROR_MC_CONNECT & ":               " & vbCrLf
          myMessage = myMessage & "                        " & repository.ToString() & vbCrLf & vbCrLf
          FormMain.MainForm.mySplashScreen.InfoText = "Error MC > " & repository.ToString()
          MessageBox.Show(myMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' The folder is recorded only after the message box has been closed, and Exit Try then
        ' skips the remaining checks.
        NotAvailableMAsterCatalogs.Add(repository)
        Exit Try
      End If

      DidWe = True
      mvarDisplayName = myDirectoryInfo.Name

      ' Each check below ends the method early when its folder under mvarDisplayLocation is
      ' missing; none of them sets a field.
      myDirectoryInfo = New DirectoryInfo(mvarDisplayLocation & "\Calculated Objects")
      If Not myDirectoryInfo.Exists Then Exit Try

      myDirectoryInfo = New DirectoryInfo(mvarDisplayLocation & "\CubePlayer Objects")
      If Not myDirectoryInfo.Exists Then Exit Try

      myDirectoryInfo = New DirectoryInfo(mvarDisplayLocation & "\CubePlayer Styles")
      If Not myDirectoryInfo.Exists Then Exit Try

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' All path fields are cleared first, so a folder that has disappeared since the last call reads
  ''' as empty afterwards. A parent folder that is missing leaves every one of its subfolder fields
  ''' empty too. When MyShowErrorMessage is True, all missing folders are reported in one message,
  ''' and MasterCatalogFolder is set back to MyOldPath, or to empty when no old path was passed.
  ''' </summary>
  Friend Sub InitailiseMasterCatalogDirectories(Optional ByVal MyShowErrorMessage As Boolean = False, Optional ByVal MyOldPath As String = "")
    Dim mySubDirectory As DirectoryInfo
    Dim myDirectory As DirectoryInfo
    Dim myMessage As String
    Dim myErrorText As String

    Try
      mvarMasterCalculatedObjects = ""
      mvarMasterCubePlayerObjects = ""
      mvarMasterCubePlayerStyles = ""
      mvarMasterCataLogMeasures = ""
      mvarMasterCataLogMembers = ""
      mvarMasterCataLogLocalSets = ""
      mvarMasterCataLogNamedSets = ""
      mvarMasterCataLogDashboard = ""
      mvarMasterCataLogDynDoc = ""
      mvarMasterCataLogStaticReport = ""
      mvarMasterCataLogABC = ""
      mvarMasterCataLogDesigner = ""
      mvarMasterCataLogTableStyle = ""
      mvarMasterCataLogGraph = ""
      mvarMasterCataLogGraphSetting = ""

      ' An empty catalog folder exits the whole method, so every path stays empty and no report is
      ' shown, even when MyShowErrorMessage is True.
      If mvarMasterCatalogFolder.Equals(String.Empty) Then Exit Sub

      myDirectory = New DirectoryInfo(mvarMasterCatalogFolder)
      If myDirectory.Exists Then

        ' Example: with the root C:\MC, this checks C:\MC\Calculated Objects and, only when that
        ' exists, its Measures, Members, LocalSets and NamedSets subfolders.
        myDirectory = New DirectoryInfo(mvarMasterCatalogFolder & "\Calculated Objects")
        If myDirectory.Exists Then
          mvarMasterCalculatedObjects = myDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCalculatedObjects & "\Measures")
          If mySubDirectory.Exists Then mvarMasterCataLogMeasures = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCalculatedObjects & "\Members")
          If mySubDirectory.Exists Then mvarMasterCataLogMembers = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCalculatedObjects & "\LocalSets")
          If mySubDirectory.Exists Then mvarMasterCataLogLocalSets = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCalculatedObjects & "\NamedSets")
          If mySubDirectory.Exists Then mvarMasterCataLogNamedSets = mySubDirectory.FullName
        End If

        myDirectory = New DirectoryInfo(mvarMasterCatalogFolder & "\CubePlayer Objects")
        If myDirectory.Exists Then
          mvarMasterCubePlayerObjects = myDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerObjects & "\Dashboards")
          If mySubDirectory.Exists Then mvarMasterCataLogDashboard = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerObjects & "\DynamicDocuments")
          If mySubDirectory.Exists Then mvarMasterCataLogDynDoc = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerObjects & "\StaticReports")
          If mySubDirectory.Exists Then mvarMasterCataLogStaticReport = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerObjects & "\ABC")
          If mySubDirectory.Exists Then mvarMasterCataLogABC = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerObjects & "\Designers")
          If mySubDirectory.Exists Then mvarMasterCataLogDesigner = mySubDirectory.FullName
        End If

        myDirectory = New DirectoryInfo(mvarMasterCatalogFolder & "\CubePlayer Styles")
        If myDirectory.Exists Then
          mvarMasterCubePlayerStyles = myDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerStyles & "\Table Styles")
          If mySubDirectory.Exists Then mvarMasterCataLogTableStyle = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerStyles & "\Graph Styles")
          If mySubDirectory.Exists Then mvarMasterCataLogGraph = mySubDirectory.FullName

          mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerStyles & "\Graph Settings")
          ' Graph Settings is the only folder this code may create. It does so only under a master
          ' licence, ignores a failed create, and checks again in Finally so that the path is
          ' filled whenever the folder now exists.
          If mySubDirectory.Exists Then
            mvarMasterCataLogGraphSetting = mySubDirectory.FullName
          Else
            Try
              If FormMain.MainForm.IsMasterLicence Then mySubDirectory.Create()
            Catch ex As Exception

            Finally
              ' A new DirectoryInfo is built so that Exists is read again after the create
              ' attempt, rather than taken from the earlier check.
              mySubDirectory = New DirectoryInfo(mvarMasterCubePlayerStyles & "\Graph Settings")
              If mySubDirectory.Exists Then mvarMasterCataLogGraphSetting = mySubDirectory.FullName
            End Try
          End If
        End If
      End If

    Catch ex As Exception
      ' After an exception here, fields resolved before it keep their paths and the rest stay
      ' empty. The method then returns without the missing-folder report and without changing
      ' MasterCatalogFolder.
      myMessage = ""
      myMessage = myMessage & My.Resources.CubePlayerLocalization.Z00102_ERROR_MC & vbCrLf
      myMessage = myMessage & ex.Message & vbCrLf
      MessageBox.Show(myMessage, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
      Exit Sub
    End Try

    If MyShowErrorMessage Then
      myErrorText = ""
      ' Each empty path adds one line naming the missing folder. Graph Settings has no line here,
      ' so a missing Graph Settings folder alone produces no report.
      If mvarMasterCalculatedObjects = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Calculated Objects" & vbCrLf
      If mvarMasterCubePlayerObjects = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Objects" & vbCrLf
      If mvarMasterCubePlayerStyles = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Styles" & vbCrLf
      If mvarMasterCataLogMeasures = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Calculated Measures" & vbCrLf
      If mvarMasterCataLogMembers = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Calculated Members" & vbCrLf
      If mvarMasterCataLogLocalSets = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Local Calculated Sets" & vbCrLf
      If mvarMasterCataLogNamedSets = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Named Sets" & vbCrLf
      If mvarMasterCataLogDashboard = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Dashboard" & vbCrLf
      If mvarMasterCataLogDynDoc = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Dynamic Document" & vbCrLf
      If mvarMasterCataLogStaticReport = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Static Report" & vbCrLf
      If mvarMasterCataLogABC = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer ABC+ Analysis" & vbCrLf
      If mvarMasterCataLogDesigner = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Designer" & vbCrLf
      If mvarMasterCataLogTableStyle = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Table Styles" & vbCrLf
      If mvarMasterCataLogGraph = "" Then myErrorText = myErrorText & My.Resources.CubePlayerLocalization.Z00103_MC_OBJECT_NOT_FOUND & " - CubePlayer Graph Styles" & vbCrLf

      If Not myErrorText = "" Then
        myErrorText = My.Resources.CubePlayerLocalization.Z00102_ERROR_MC & vbCrLf & myErrorText
        MessageBox.Show(myErrorText, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        ' The caller's previous folder is restored when one was passed; otherwise the catalog
        ' folder setting is cleared.
        If Not MyOldPath = "" Then
          MasterCatalogFolder = MyOldPath
        Else
          MasterCatalogFolder = ""
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' True only when all fourteen paths checked here are non-empty, that is, when the last
  ''' InitailiseMasterCatalogDirectories call found every one of these folders. Graph Settings is
  ''' not checked, so it does not affect the result.
  ''' </summary>
  Public ReadOnly Property IsMasterCatalogValid() As Boolean
    Get
      If mvarMasterCalculatedObjects = "" Then Return False
      If mvarMasterCubePlayerObjects = "" Then Return False
      If mvarMasterCubePlayerStyles = "" Then Return False
      If mvarMasterCataLogMeasures = "" Then Return False
      If mvarMasterCataLogMembers = "" Then Return False
      If mvarMasterCataLogLocalSets = "" Then Return False
      If mvarMasterCataLogNamedSets = "" Then Return False
      If mvarMasterCataLogDashboard = "" Then Return False
      If mvarMasterCataLogDynDoc = "" Then Return False
      If mvarMasterCataLogStaticReport = "" Then Return False
      If mvarMasterCataLogABC = "" Then Return False
      If mvarMasterCataLogDesigner = "" Then Return False
      If mvarMasterCataLogTableStyle = "" Then Return False
      If mvarMasterCataLogGraph = "" Then Return False

      Return True
    End Get
  End Property

  ''' <summary>
  ''' The getter returns False only for a stored value of FALSE, compared without regard to case. A
  ''' missing element, no attributes, a first attribute not named value, or blank text all give
  ''' True. The setter stores the value and saves the file.
  ''' </summary>
  Public Property ShowToolTip() As Boolean
    Get
      If mvarItemToolTips Is Nothing Then Return True
      If mvarItemToolTips.Attributes.Count <= 0 Then Return True
      If Not mvarItemToolTips.Attributes(0).Name = "value" Then Return True
      If mvarItemToolTips.Attributes(0).Value Is Nothing Then Return True
      If mvarItemToolTips.Attributes(0).Value.Trim = "" Then Return True

      Select Case mvarItemToolTips.Attributes(0).Value.ToUpper
        Case "TRUE"
          Return True
        Case "FALSE"
          Return False
        Case Else
          Return True
      End Select
    End Get
    Set(ByVal Value As Boolean)
      Try
        ' XmlConvert writes lowercase true or false, which the getter's ToUpper comparison reads
        ' back. When the element is Nothing, this line throws and the Catch drops the change, so
        ' nothing is stored.
        mvarItemToolTips.SetAttribute("value", XmlConvert.ToString(Value))
        mvarConfigurationDocument.Save(mvarConfigurationFileName)
      Catch ex As Exception

      End Try
    End Set
  End Property

  ''' <summary>
  ''' Removes every item link from the toolbar and ignores any exception. ParseQatMenusString calls
  ''' it before adding the saved IDs back.
  ''' </summary>
  Friend Sub ClearQatMenus()
    Try
      If Not FormMain.MainForm.CPRibbonQAT.ItemLinks Is Nothing AndAlso FormMain.MainForm.CPRibbonQAT.ItemLinks.Count > 0 Then
        FormMain.MainForm.CPRibbonQAT.ItemLinks.Clear()
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Appends the ID of each toolbar item of four ribbon item types, each followed by a semicolon;
  ''' for example, two buttons with IDs Open and Save give "Open;Save;". Items of any other type are
  ''' left out. A group button with an empty ID stores its inner group's ID instead, or nothing when
  ''' it has no inner group.
  ''' </summary>
  Friend Sub BuildQatMenusString()
    Dim myString As String = ""

    Dim i As Integer
    'Id eines MenuItem
    Try
      If Not FormMain.MainForm.CPRibbon.Qat.Items Is Nothing AndAlso FormMain.MainForm.CPRibbon.Qat.Items.Count > 0 Then
        For i = 0 To FormMain.MainForm.CPRibbon.Qat.Items.Count - 1
          Dim myBoolean As Boolean = True

          ' Select Case on True runs the first case whose expression is True. Because GetType Is
          ' GetType needs an exact type match, an item of a subclass of these types matches no
          ' case.
          Select Case myBoolean

            Case FormMain.MainForm.CPRibbon.Qat.Items(i).GetType Is GetType(C1.Win.C1Ribbon.RibbonSplitButton)
              myString = myString & DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonSplitButton).ID & ";"

            Case FormMain.MainForm.CPRibbon.Qat.Items(i).GetType Is GetType(C1.Win.C1Ribbon.RibbonButton)
              myString = myString & DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonButton).ID & ";"

            Case FormMain.MainForm.CPRibbon.Qat.Items(i).GetType Is GetType(C1.Win.C1Ribbon.RibbonQatGroupButton)
              If DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonQatGroupButton).ID <> "" Then
                myString = myString & DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonQatGroupButton).ID & ";"
              Else
                If Not DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonQatGroupButton).InnerGroup Is Nothing Then
                  myString = myString & DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonQatGroupButton).InnerGroup.ID & ";"
                End If
              End If

            Case FormMain.MainForm.CPRibbon.Qat.Items(i).GetType Is GetType(C1.Win.C1Ribbon.RibbonToggleButton)
              myString = myString & DirectCast(FormMain.MainForm.CPRibbon.Qat.Items(i), C1.Win.C1Ribbon.RibbonToggleButton).ID & ";"
          End Select
        Next
      End If

    Catch ex As Exception
    End Try
    ' Items gathered before an exception in the loop above are still saved here. A new element is
    ' created with a CDATA section when none exists, and a section is appended when the element is
    ' empty. Otherwise the first child is overwritten, but only when it is CDATA; if it is any
    ' other node, nothing is saved.
    Try
      If mvarItemQatMenus Is Nothing Then
        mvarItemQatMenus = mvarConfigurationDocument.CreateElement(CP_QAT_MENUS)
        mvarConfigurationRootNode.AppendChild(mvarItemQatMenus)

        Dim myCData As XmlCDataSection = mvarConfigurationDocument.CreateCDataSection(myString)
        mvarItemQatMenus.AppendChild(myCData)
        mvarConfigurationDocument.Save(mvarConfigurationFileName)
      Else
        If mvarItemQatMenus.ChildNodes Is Nothing Or mvarItemQatMenus.ChildNodes.Count <= 0 Then
          Dim myCData As XmlCDataSection = mvarConfigurationDocument.CreateCDataSection(myString)
          mvarItemQatMenus.AppendChild(myCData)
          mvarConfigurationDocument.Save(mvarConfigurationFileName)
        Else
          If mvarItemQatMenus.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
            Dim myCData2 As XmlCDataSection = DirectCast(mvarItemQatMenus.ChildNodes(0), XmlCDataSection)
            myCData2.Value = myString
            mvarConfigurationDocument.Save(mvarConfigurationFileName)
          End If
        End If
      End If

    Catch ex As Exception

    End Try

  End Sub

  Public ReadOnly Property ConfigurationDocument As Xml.XmlDocument
    Get
      Return mvarConfigurationDocument
    End Get
  End Property

  ''' <summary>
  ''' Keeps the non-empty IDs of the saved list in their stored order. The toolbar is cleared only
  ''' when at least one ID is found, so a missing or empty list leaves the current toolbar as it is.
  ''' Exceptions are swallowed.
  ''' </summary>
  Friend Sub ParseQatMenusString()
    Dim i As Integer
    Dim tempArray As String()
    Dim myBoolean As Boolean

    Dim myValue As String = ""
    Dim myMenuString As String = ""
    myBoolean = False

    Dim myCubePlayerStrings As New GarroTix.Strings.CPStrings

    Try
      If mvarItemQatMenus Is Nothing Then Return
      If mvarItemQatMenus.ChildNodes Is Nothing Then Return
      If mvarItemQatMenus.ChildNodes.Count <= 0 Then Return
      If Not mvarItemQatMenus.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then Return
      myValue = DirectCast(mvarItemQatMenus.ChildNodes(0), XmlCDataSection).Value

      ' Example: "Open;Save;" splits into Open, Save and a trailing empty string, and only the
      ' first two are kept.
      tempArray = myValue.Split(";"c)
      If tempArray Is Nothing Then Return
      If tempArray.Length <= 0 Then Return

      For i = tempArray.GetLowerBound(0) To tempArray.GetUpperBound(0)
        myMenuString = ""
        If Not tempArray(i) = "" Then tempArray(i) = tempArray(i).Replace(";", "")
        If Not tempArray(i) = "" Then myMenuString = tempArray(i)

        If Not myMenuString = "" Then
          myCubePlayerStrings.Add(myMenuString)
        End If
      Next
      If myCubePlayerStrings.Count > 0 Then
        ClearQatMenus()
        For i = 0 To myCubePlayerStrings.Count - 1
          ' AddToQatMenus skips IDs that the toolbar does not offer and items that are already on
          ' it, so unknown or repeated IDs add nothing.
          AddToQatMenus(myCubePlayerStrings(i))
        Next
      End If
    Catch ex As Exception

    End Try
  End Sub

  Public ReadOnly Property MasterCubePlayerObjects() As String
    Get
      Return mvarMasterCubePlayerObjects
    End Get
  End Property

  Public ReadOnly Property MasterCalculatedObjects() As String
    Get
      Return mvarMasterCalculatedObjects
    End Get
  End Property

  ''' <summary>
  ''' The master catalog folders that could not be reached at start; InitialiseRepository adds them.
  ''' </summary>
  Private mvarNotAvailableMasterCatalogs As New GarroTix.Strings.CPStrings

  Friend ReadOnly Property NotAvailableMAsterCatalogs() As GarroTix.Strings.CPStrings
    Get
      Return mvarNotAvailableMasterCatalogs
    End Get
  End Property

  ''' <summary>
  ''' Puts the quick access item with this ID back on the toolbar; the items the toolbar offers are
  ''' its HotItemLinks. An ID that no offered item has is skipped.
  ''' </summary>
  Friend Sub AddToQatMenus(ByVal MyID As String)
    Dim MyQat As C1.Win.C1Ribbon.RibbonQat = FormMain.MainForm.CPRibbonQAT
    ' Only items listed in HotItemLinks can be added. The first item whose ID matches ends the
    ' search, whether or not it was already on the toolbar.
    For Each MyItem As C1.Win.C1Ribbon.RibbonItem In MyQat.HotItemLinks
      If MyItem.ID = MyID Then
        If Not MyQat.ItemLinks.Contains(MyItem) Then MyQat.ItemLinks.Add(MyItem)
        Exit Sub
      End If
    Next
  End Sub

  ''' <summary>
  ''' Writes the designer settings the way ReadConfigurationXML and the configuration file read them
  ''' back (Base64 text in a CDATA section of a Designer element under the user node) and saves the file.
  ''' </summary>
  Friend Sub SAVE()
    ' SelectSingleNode with a plain name looks only at direct children of the user node, so a
    ' Designer element nested deeper is not reused.
    Dim MyNode As XmlNode = mvarConfigurationUserNode.SelectSingleNode("Designer")
    If MyNode Is Nothing Then
      MyNode = mvarConfigurationDocument.CreateElement("Designer")
      mvarConfigurationUserNode.AppendChild(MyNode)
    End If
    ' RemoveAll clears both the old content and any attributes, so the element afterwards holds
    ' just the one new CDATA section.
    MyNode.RemoveAll()
    MyNode.AppendChild(mvarConfigurationDocument.CreateCDataSection(System.Convert.ToBase64String(GarroTix.Orion.Poly.SerializeObject(Designer))))
    mvarConfigurationDocument.Save(mvarConfigurationFileName)
  End Sub

  ''' <summary>
  ''' The MDX editor's font, kept as the text of an EditorFont element; Nothing until one is set.
  ''' </summary>
  Private mvarItemEditorFont As XmlElement

  Public Property EditorFont() As Font
    Get
      ' Empty text counts as unset. The font is stored as an invariant-culture string, so it reads
      ' back the same under any regional setting.
      If mvarItemEditorFont Is Nothing OrElse mvarItemEditorFont.InnerText = "" Then Return Nothing
      Return CType(New FontConverter().ConvertFromInvariantString(mvarItemEditorFont.InnerText), Font)
    End Get
    Set(ByVal Value As Font)
      ' The element is created under the root node on the first set and reused after that.
      If mvarItemEditorFont Is Nothing Then
        mvarItemEditorFont = mvarConfigurationDocument.CreateElement("EditorFont")
        mvarConfigurationRootNode.AppendChild(mvarItemEditorFont)
      End If
      mvarItemEditorFont.InnerText = New FontConverter().ConvertToInvariantString(Value)
      mvarConfigurationDocument.Save(mvarConfigurationFileName)
    End Set
  End Property

End Class
End Namespace
