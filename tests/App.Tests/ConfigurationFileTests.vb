Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility.Configuration
Imports Xunit

''' <summary>
''' A configuration file made with Tools > Configuration > Create Configuration File and gathered
''' by Import Configuration into another configuration. The settings file is put back and read
''' again afterwards, as the program does after an import.
''' </summary>
<Collection("Program")>
Public Class ConfigurationFileTests
    Implements IDisposable

    Private ReadOnly mvarProgram As ProgramFixture
    Private ReadOnly mvarFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "GarroTix.CubePlayer.Client", "CPConfiguration.spm-cfg")
    Private ReadOnly mvarSaved As Byte()
    Private ReadOnly mvarExport As String = Path.Combine(Path.GetTempPath(), "App.Tests." & Guid.NewGuid().ToString("N") & ".xml")

    Public Sub New(ByVal program As ProgramFixture)
        mvarProgram = program
        If File.Exists(mvarFile) Then mvarSaved = File.ReadAllBytes(mvarFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mvarSaved IsNot Nothing Then File.WriteAllBytes(mvarFile, mvarSaved) Else File.Delete(mvarFile)
        File.Delete(mvarExport)
        mvarProgram.MainWindow.ResetConfiguration()
    End Sub

    ''' <summary>Create Configuration File, as the dialog loads and saves it, written to the export file; the dialog is returned.</summary>
    Private Function CreateConfigurationFile() As Forms.Configuration
        Dim MyForm As New Forms.Configuration()
        MyForm.GetType().GetMethod("m_Load", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyForm, {New Forms.ConfigurationLoad()})
        MyForm.GetType().GetField("mvarFilename", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(MyForm, mvarExport)
        MyForm.GetType().GetMethod("m_Save", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(MyForm, Nothing)
        Return MyForm
    End Function

    ''' <summary>
    ''' Tooltips off, written to a configuration file with every setting listed, and gathered into
    ''' a configuration that never stored the setting: the import turns tooltips off there too.
    ''' </summary>
    <Fact>
    Public Sub TooltipsOff_AreImportedFromAConfigurationFile()
        mvarProgram.MainWindow.CPConfiguration.ShowToolTip = False
        CreateConfigurationFile().Dispose()

        Dim MyFresh As New XmlDocument()
        MyFresh.Load(mvarFile)
        For Each MyNode As XmlNode In MyFresh.SelectNodes("//Configuration/ToolTips").Cast(Of XmlNode)().ToArray()
            MyNode.ParentNode.RemoveChild(MyNode)
        Next
        MyFresh.Save(mvarFile)
        Dim MySource As New XmlDocument()
        MySource.Load(mvarExport)
        GetType(Main).GetMethod("m_GatherConfiguration", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New Main(), {MySource})

        Dim MyValue As XmlNode = mvarProgram.MainWindow.CPConfiguration.ConfigurationDocument.SelectSingleNode("//Configuration/ToolTips/@value")
        Assert.Equal("false", If(MyValue Is Nothing, "", MyValue.Value))
    End Sub

    ''' <summary>
    ''' Short hierarchy names saved by Tools > Configuration > Designer... are written to a created
    ''' configuration file; gathered into a configuration that has them off, and read again as at a
    ''' start, they are on there too.
    ''' </summary>
    <Fact>
    Public Sub DesignerSettings_AreWrittenToAndImportedFromAConfigurationFile()
        Dim MySave As MethodInfo = GetType(CPConfiguration).GetMethod("SAVE", BindingFlags.Instance Or BindingFlags.NonPublic)
        mvarProgram.MainWindow.CPConfiguration.Designer.UseHeirarchyShortName = True
        MySave.Invoke(mvarProgram.MainWindow.CPConfiguration, Nothing)
        CreateConfigurationFile().Dispose()
        Dim MySource As New XmlDocument()
        MySource.Load(mvarExport)
        Assert.NotEqual("", MySource.DocumentElement("Designer").InnerText)

        mvarProgram.MainWindow.CPConfiguration.Designer.UseHeirarchyShortName = False
        MySave.Invoke(mvarProgram.MainWindow.CPConfiguration, Nothing)
        GetType(Main).GetMethod("m_GatherConfiguration", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New Main(), {MySource})
        mvarProgram.MainWindow.CPConfiguration.ConfigurationDocument.Save(mvarFile)
        mvarProgram.MainWindow.ResetConfiguration()
        Assert.True(mvarProgram.MainWindow.CPConfiguration.Designer.UseHeirarchyShortName)
    End Sub

    ''' <summary>
    ''' Two master catalogs under the client folder, the first the default: a configuration file
    ''' lists both once, and the file created from the list marks the default (the stored default was
    ''' compared untokenized and listed again, and the settings after it dropped the mark).
    ''' </summary>
    <Fact>
    Public Sub TheDefaultMasterCatalog_IsMarkedInAConfigurationFile()
        Dim MyDoc As New XmlDocument()
        MyDoc.Load(mvarFile)
        Dim MyConfiguration As XmlNode = Main.GetNode(Main.GetUserNode(MyDoc.DocumentElement), "Configuration")
        Main.GetNode(MyConfiguration, "MasterCatalogs").InnerXml = "<MasterCatalog><![CDATA[" & Main.CubePlayerClientFolder & "\A]]></MasterCatalog><MasterCatalog><![CDATA[" & Main.CubePlayerClientFolder & "\B]]></MasterCatalog>"
        Main.GetNode(MyConfiguration, "MasterCatalog").InnerXml = "<![CDATA[" & Main.CubePlayerClientFolder & "\A]]>"
        MyDoc.Save(mvarFile)
        Dim MyForm As Forms.Configuration = CreateConfigurationFile()
        Dim MyListed As Integer = CType(MyForm.Controls.Find("DataCtl", True)(0), ListView).Items.Cast(Of ListViewItem)().Count(Function(i) i.Group.Name = Main.GetConfigurationGroupTypeName(Main.ConfigurationTypeEnum.MasterCatalog))
        MyForm.Dispose()

        Assert.Equal(2, MyListed)
        Dim MySource As New XmlDocument()
        MySource.Load(mvarExport)
        Assert.Equal("||U||N||CP||CLI||\A", Main.GetAttribute(MySource.DocumentElement("MasterCatalogs"), "default").Value)
    End Sub
End Class
