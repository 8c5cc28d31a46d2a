Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.CubePlayer.Viewer
Imports Xunit
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' A user's settings kept by the program (two registered connections, My Catalog and a master
''' catalog folder, a default graph colour schema, tool tips off, a skin and a language), the
''' program closed and started again as Sub Main starts it. Once the window is shown, what is in
''' force is read; a save of the unchanged control panel is made (a repository rename saves it so);
''' a configuration file is created as Tools > Configuration > Create Configuration File writes it,
''' and its connections, renamed, are imported, which ends the program as the import does. The
''' settings and connections are taken back afterwards.
''' </summary>
Public Class RestartFixture
    Implements IDisposable

    Private Shared ReadOnly ClientFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client")
    Private Shared ReadOnly ConfigurationFile As String = Path.Combine(ClientFolder, "CPConfiguration.spm-cfg")
    Private ReadOnly mvarSaved As Byte()
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Listed As String()
    Public CatalogDesigner, MasterCatalogDesigner, DefaultSchema As String
    Public MasterCatalogs As Integer
    Public ToolTips As Boolean
    Public Skin As C1.Win.C1Ribbon.VisualStyle
    Public Language As LanguageEnum
    Public KeptLanguage, KeptSkin As String
    Public ControlPanelHistory As Integer = -1
    Public FileConnections As String()
    Public Imported As String()

    Private Shared Function Friendly(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(target, Nothing)
    End Function

    Public Sub New()
        If File.Exists(ConfigurationFile) Then mvarSaved = File.ReadAllBytes(ConfigurationFile)
        Dim MyMaster As String = Path.Combine(Folder, "Master")
        For Each MySub As String In {"Calculated Objects\Measures", "Calculated Objects\Members", "Calculated Objects\LocalSets", "Calculated Objects\NamedSets",
                                      "CubePlayer Objects\Dashboards", "CubePlayer Objects\DynamicDocuments", "CubePlayer Objects\StaticReports", "CubePlayer Objects\ABC",
                                      "CubePlayer Objects\Designers", "CubePlayer Styles\Table Styles", "CubePlayer Styles\Graph Styles"}
            Directory.CreateDirectory(Path.Combine(MyMaster, MySub.Replace("\", Path.DirectorySeparatorChar)))
        Next

        ' As the location dialogs, the graph colour dialog, the menus and Add Connection keep them.
        RunProgram(Sub(MyWindow)
                       Dim MySettings As CPConfiguration = MyWindow.CPConfiguration
                       MySettings.CatalogFolder = Path.Combine(Folder, "My Catalog")
                       MySettings.MasterCatalogFolder = MyMaster
                       If Not MySettings.MasterCatalogs.Contains(MyMaster) Then MySettings.MasterCatalogs.Add(MyMaster)
                       MySettings.ResetMasterCatalogs()
                       MySettings.GraphDefaultColorSchemaName = "Metro"
                       MySettings.ShowToolTip = False
                       MySettings.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                       MySettings.SelectedLanguage = LanguageEnum.French
                       Dim MyClient As Server.Client = MyWindow.SolutionClient.InteropAdomdServerClient
                       Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                       For Each MyName As String In {"Restart A", "Restart B"}
                           MyClient.RegisterConnection(New Server.Connection(MyClient, MyName, "", "http://127.0.0.1:1/xmla", "", "Sales", "Sales", Date.Now, "u"), MyError)
                       Next
                   End Sub)

        ' The file keeps them under their first declared names.
        Dim MyKept As New XmlDocument()
        MyKept.Load(ConfigurationFile)
        KeptLanguage = MyKept.SelectSingleNode("//Configuration/Localization").InnerText
        KeptSkin = MyKept.SelectSingleNode("//Configuration/VisualStyle").InnerText

        Dim MyConfigurationFile As String = Path.Combine(Folder, "Configuration.xml")
        Dim MyImportFile As String = Path.Combine(Folder, "Import.xml")
        RunProgram(Sub(MyWindow)
                       Dim MyList As ListView = CType(Friendly(Friendly(Friendly(MyWindow, "DCProjectExplorer"), "ConnectionsExplorerControl"), "ListViewControl"), ListView)
                       Listed = MyList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                       CatalogDesigner = MyWindow.CPConfiguration.CataLogDesigner
                       MasterCatalogDesigner = MyWindow.CPConfiguration.MasterCataLogDesigner
                       MasterCatalogs = MyWindow.CPConfiguration.MasterCatalogs.Count
                       DefaultSchema = If(MyWindow.SolutionClient.DefaultQueryGraphColorSchema Is Nothing, "", MyWindow.SolutionClient.DefaultQueryGraphColorSchema.ItemName)
                       ToolTips = MyWindow.ShowToolTip
                       Skin = MyWindow.VisualStyle
                       Language = MyWindow.SelectedLanguage

                       Dim MyStartPage As StartPage = CType(Friendly(MyWindow, "DCStartPage"), FormStartPage).StartPage
                       GetType(StartPage).GetMethod("SaveReport", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Boolean)}, Nothing).Invoke(MyStartPage, {True})
                       ControlPanelHistory = CType(Friendly(MyStartPage, "CPInternalQueries"), ControlPanelHistories).Count
                       ' A question about control panel changes would stop the close below.
                       GetType(FormMain).GetField("SkipSavingStartPage", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(MyWindow, ControlPanelHistory > 1)

                       ' Create Configuration File: everything listed (all boxes ticked), saved.
                       Dim MyForm As New GarroTix.Utility.Configuration.Forms.Configuration()
                       Dim MyType As Type = MyForm.GetType()
                       MyType.GetMethod("m_Load", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyForm, {New GarroTix.Utility.Configuration.Forms.ConfigurationLoad()})
                       MyType.GetField("mvarFilename", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(MyForm, MyConfigurationFile)
                       MyType.GetMethod("m_Save", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyForm, Nothing)
                       MyForm.Dispose()
                       Dim MyDocument As New XmlDocument()
                       MyDocument.Load(MyConfigurationFile)
                       FileConnections = MyDocument.SelectNodes("/Root/Connections/Connection").Cast(Of XmlElement)().Select(Function(c) c.GetAttribute("name")).ToArray()

                       ' Its connections, under other names, imported: the import ends the program.
                       Dim MyImport As New XmlDocument()
                       MyImport.LoadXml("<Root>" & MyDocument.SelectSingleNode("/Root/Connections").OuterXml & "</Root>")
                       For Each MyName As XmlElement In MyImport.SelectNodes("//Connection")
                           MyName.SetAttribute("name", "Imported " & MyName.GetAttribute("name"))
                           MyName.SelectSingleNode("RegisteredConnection/DisplayName").InnerText = MyName.GetAttribute("name")
                       Next
                       MyImport.Save(MyImportFile)
                       Dim MyImporter As New GarroTix.Utility.Configuration.Main()
                       MyImporter.Import(MyImportFile)
                   End Sub)

        Imported = New Server.Client().Connections.Cast(Of Server.Connection)().Select(Function(c) c.DisplayName).ToArray()
    End Sub

    ''' <summary>
    ''' Starts the program as Sub Main does, runs the work once the window is shown and closes the
    ''' window, unless the work ended the program.
    ''' </summary>
    Private Shared Sub RunProgram(ByVal work As Action(Of FormMain))
        Dim MyWaited As Integer = 0
        Dim MyWatch As New Timer With {.Interval = 500}
        AddHandler MyWatch.Tick,
            Sub()
                MyWaited += 1
                Dim MyWindow As FormMain = ModuleMain.mainForm
                ' One more tick after the window shows, for its Shown handlers.
                If MyWaited < 240 AndAlso (MyWindow Is Nothing OrElse Not MyWindow.Visible OrElse MyWaited < 3) Then Return
                MyWatch.Stop()
                If MyWindow Is Nothing Then Application.ExitThread() : Return
                Try
                    work(MyWindow)
                Finally
                    If Not MyWindow.IsDisposed Then
                        MyWindow.ShutDownWithNoMesage = True
                        MyWindow.Close()
                    End If
                End Try
            End Sub
        MyWatch.Start()
        ModuleMain.Main(New String() {})
    End Sub

    ''' <summary>
    ''' The settings file is put back; the connections go as Delete removes them (other test
    ''' programs register theirs in the same file meanwhile).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarSaved IsNot Nothing Then File.WriteAllBytes(ConfigurationFile, mvarSaved) Else File.Delete(ConfigurationFile)
        Dim MyClient As New Server.Client()
        Dim MyError As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        For Each MyConnection As Server.Connection In MyClient.Connections.Cast(Of Server.Connection)().Where(Function(c) c.DisplayName.Contains("Restart ")).ToArray()
            MyClient.UnRegisterConnection(MyConnection, MyError)
        Next
        Directory.Delete(Folder, True)
    End Sub
End Class

Public Class RestartTests
    Implements IClassFixture(Of RestartFixture)

    Private ReadOnly mvarRun As RestartFixture

    Public Sub New(ByVal run As RestartFixture)
        mvarRun = run
    End Sub

    <Fact>
    Public Sub RegisteredConnections_AreListedAtStart()
        Assert.Contains("Restart A", mvarRun.Listed)
        Assert.Contains("Restart B", mvarRun.Listed)
    End Sub

    ''' <summary>My Catalog's folders are built from its setting at start; the master catalog is listed once.</summary>
    <Fact>
    Public Sub CatalogFolders_AreInForceAfterAStart()
        Dim MyDesigners As String = Path.Combine(mvarRun.Folder, "My Catalog") & "\CubePlayer Objects\Designers"
        Assert.Equal(MyDesigners.Replace("\", "/"), mvarRun.CatalogDesigner.Replace("\", "/"))
        Assert.True(Directory.Exists(MyDesigners.Replace("\", Path.DirectorySeparatorChar)))
        Assert.EndsWith("Designers", mvarRun.MasterCatalogDesigner)
        Assert.Equal(1, mvarRun.MasterCatalogs)
    End Sub

    <Fact>
    Public Sub GraphSchemaSetAsDefault_IsTheDefaultAfterAStart()
        Assert.Equal("Metro", mvarRun.DefaultSchema)
    End Sub

    <Fact>
    Public Sub ToolTipsSkinAndLanguage_AreInForceAfterAStart()
        Assert.False(mvarRun.ToolTips)
        Assert.Equal(C1.Win.C1Ribbon.VisualStyle.Office2007Silver, mvarRun.Skin)
        Assert.Equal(LanguageEnum.French, mvarRun.Language)
        Assert.Equal("French", mvarRun.KeptLanguage)
        Assert.Equal("Office2007Silver", mvarRun.KeptSkin)
    End Sub

    ''' <summary>Saving a control panel nobody changed records no change, so closing asks nothing.</summary>
    <Fact>
    Public Sub SavingAnUnchangedControlPanel_RecordsNoChange()
        Assert.Equal(1, mvarRun.ControlPanelHistory)
    End Sub

    ''' <summary>The file lists both connections; its import files them under this user.</summary>
    <Fact>
    Public Sub ConfigurationFile_CarriesTheConnections_AndItsImportListsThem()
        Assert.Contains("Restart A", mvarRun.FileConnections)
        Assert.Contains("Restart B", mvarRun.FileConnections)
        Assert.Contains("Imported Restart A", mvarRun.Imported)
        Assert.Contains("Imported Restart B", mvarRun.Imported)
    End Sub
End Class
