' The tests build each client over a temporary root folder of their own, and register documents
' through the Registered helper. That helper writes a minimal config file into the dynamic
' project's folder before registering the document. A fresh client over the same root then reads
' back what was saved, so the assertions check the stored files and registration, not only this
' client's lists.
Imports System.IO
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Xunit

''' <summary>
''' Registered dynamic documents, as the Documents explorer renames and deletes them: the client's
''' loops walk the documents by their index.
''' </summary>
Public Class DynamicDocumentRegistrationTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in the folder name gives each test instance a root of its own, so runs never share
    ''' files.
    ''' </summary>
    Private ReadOnly mvarRoot As String = Path.Combine(Path.GetTempPath(), "Solutions.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mvarRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' A failure to delete is ignored, so cleanup cannot turn a passing test into a
            ' failure.
            Directory.Delete(mvarRoot, True)
        Catch
        End Try
    End Sub

    Private Function Registered(ByVal MyClient As Client, ByVal MyName As String) As QueryDynamicDocument
        Dim MyFile As String = Path.Combine(MyClient.DynamicProject.ItemLocation, MyName & ".dyndoc-cfg")
        ' The name attribute carries MyName, the key later lookups such as
        ' QueryDynamicDocuments("Renamed") use.
        File.WriteAllText(MyFile, String.Format("<QueryDynamicDocument name=""{0}"" description=""""><Designers /><Editors /><Documents /></QueryDynamicDocument>", MyName))
        Dim MyDocument As New QueryDynamicDocument(MyClient, MyClient.DynamicProject, MyFile)
        Assert.True(MyClient.RegisterQueryDynamicDocument(MyDocument, Nothing))
        Return MyDocument
    End Function

    ' Two documents registered; the second is renamed (file and registration, still so for a new
    ' client) and the first deleted.
    <Fact>
    Public Sub RegisteredDocumentIsRenamedAndDeleted()
        Dim MyError As VirtualErrorInfoBase = Nothing
        Dim MyClient As New Client(mvarRoot)
        Dim MyFirst As QueryDynamicDocument = Registered(MyClient, "First")
        Dim MySecond As QueryDynamicDocument = Registered(MyClient, "Second")
        ' The old path is kept before renaming, because ItemFile afterwards names the new file.
        Dim MyOldFile As String = MySecond.ItemFile
        Assert.True(MyClient.RenameQueryDynamicDocument(MySecond, "Renamed", MyError))
        Assert.False(File.Exists(MyOldFile))
        Assert.True(File.Exists(MySecond.ItemFile))
        ' A new client over the same root shows the rename reached the stored registration, not
        ' just this client's list.
        Dim MyRestarted As New Client(mvarRoot)
        Assert.NotNull(MyRestarted.QueryDynamicDocuments("Renamed"))
        Assert.Null(MyRestarted.QueryDynamicDocuments("Second"))
        ' The first document is removed through the client that registered it; a fresh client then
        ' confirms it is gone.
        Assert.True(MyClient.UnRegisterQueryDynamicDocument(MyFirst, MyError))
        Assert.False(File.Exists(MyFirst.ItemFile))
        Assert.Null(New Client(mvarRoot).QueryDynamicDocuments("First"))
    End Sub
End Class
