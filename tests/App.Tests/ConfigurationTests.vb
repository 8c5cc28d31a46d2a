Imports System.IO
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.CubePlayer.Viewer
Imports Xunit

''' <summary>
''' The configuration file under the user's documents, as the program writes its settings into it
''' and reads them back at the next start (a new CPConfiguration, as the start-up sequence and the
''' configuration reset make one). Each test puts the file back as it found it.
''' </summary>
<Collection("Program")>
Public Class ConfigurationTests
    Implements IDisposable

    Private ReadOnly mvarFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client", "CPConfiguration.spm-cfg")
    Private ReadOnly mvarSaved As Byte()
    Private ReadOnly mvarFolder As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal program As ProgramFixture)
        If File.Exists(mvarFile) Then mvarSaved = File.ReadAllBytes(mvarFile)
        Directory.CreateDirectory(mvarFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarSaved IsNot Nothing Then File.WriteAllBytes(mvarFile, mvarSaved) Else File.Delete(mvarFile)
        Directory.Delete(mvarFolder, True)
    End Sub

    <Fact>
    Public Sub SettingsWritten_AreReadBackByTheNextConfiguration()
        Dim written As New CPConfiguration()
        Dim editorFont As New Font("Courier New", 11)
        written.RootFolder = mvarFolder
        written.DWOptions = CPConfiguration.DWOptionsEnum.RSBeforeWS
        written.ShowWorkspaceExplorer = False
        written.SelectedLanguage = LanguageEnum.German
        written.RibbonMinimized = True
        written.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
        written.GraphDefaultColorSchemaName = "Autumn"
        written.EditorFont = editorFont
        written.QueryDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.BottomLeft_BottomRight

        Dim read As New CPConfiguration()

        Assert.True(read.IsValidDocument)
        Assert.Equal(mvarFolder, read.RootFolder)
        Assert.Equal(CPConfiguration.DWOptionsEnum.RSBeforeWS, read.DWOptions)
        Assert.False(read.ShowWorkspaceExplorer)
        Assert.Equal(LanguageEnum.German, read.SelectedLanguage)
        Assert.True(read.IsLocalized)
        Assert.True(read.RibbonMinimized)
        Assert.Equal(C1.Win.C1Ribbon.VisualStyle.Office2010Silver, read.VisualStyle)
        Assert.Equal("Autumn", read.GraphDefaultColorSchemaName)
        Assert.Equal(editorFont.Name, read.EditorFont.Name)
        Assert.Equal(11.0F, read.EditorFont.Size)
        Assert.Equal(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.BottomLeft_BottomRight, read.QueryDisplayMode)
    End Sub

    ''' <summary>
    ''' A file kept for another user of the machine: the reader takes only the block of the current
    ''' user and account, adds an empty one for this user, and keeps the other user's settings.
    ''' </summary>
    <Fact>
    Public Sub AnotherUsersBlock_IsKept_AndTheCurrentUserGetsItsOwn()
        File.WriteAllText(mvarFile, "<?xml version=""1.0"" encoding=""UTF-16""?><Root><Users>" &
                          "<User name=""someone"" account=""elsewhere\someone""><Configuration><Location><![CDATA[" & mvarFolder & "]]></Location></Configuration></User>" &
                          "</Users></Root>", Text.Encoding.Unicode)

        Dim read As New CPConfiguration()

        Assert.True(read.IsValidDocument)
        Assert.True(String.IsNullOrEmpty(read.RootFolder))
        Dim users As System.Xml.XmlNodeList = read.ConfigurationDocument.SelectNodes("/Root/Users/User")
        Assert.Equal(2, users.Count)
        Assert.Equal("someone", users(0).Attributes("name").Value)
        Assert.Equal(mvarFolder, users(0).SelectSingleNode("Configuration/Location").InnerText)
        Assert.Equal(Environment.UserName, users(1).Attributes("name").Value)
        Assert.Equal(Environment.UserDomainName & "\" & Environment.UserName, users(1).Attributes("account").Value)
        ' The file on disk holds both blocks too: the next start finds this user's block.
        Assert.Equal(2, New CPConfiguration().ConfigurationDocument.SelectNodes("/Root/Users/User").Count)
    End Sub
End Class
