' Tests drive the updater form without showing it: reflection writes its private path fields and
' calls its private event handlers, and the tests then check the form's controls and the files on
' disk. The first test builds a source and a destination tree in a temporary folder, runs the
' update click and checks that the destination was backed up and replaced. The second test checks
' what the load handler does with the test host's own command line.
Imports System.IO
Imports System.Reflection
Imports Xunit
Imports CubePlayerUpdater

Public Class UpdaterTests
    ''' <summary>
    ''' Writes a non-public instance field by name; a misspelt name makes GetField return Nothing,
    ''' so SetValue fails with a NullReferenceException.
    ''' </summary>
    Private Shared Sub SetField(form As CPUpdaterMainForm, name As String, value As String)
        GetType(CPUpdaterMainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    Private Shared Sub Invoke(form As CPUpdaterMainForm, name As String)
        ' Calls the handler with the form as sender and EventArgs.Empty, matching the usual
        ' (sender, e) handler signature.
        GetType(CPUpdaterMainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

    Private Shared Function Find(form As CPUpdaterMainForm, name As String) As Control
        ' Searches nested controls too, and throws IndexOutOfRangeException if no control has the
        ' name.
        Return form.Controls.Find(name, True)(0)
    End Function

    <Fact>
    Public Sub UpdateBacksUpDestinationAndCopiesSource()
        ' A GUID-named root keeps runs from colliding, and the Finally block removes it.
        Dim root = Path.Combine(Path.GetTempPath(), "upd" & Guid.NewGuid.ToString("N"))
        Dim source = Path.Combine(root, "new"), destination = Path.Combine(root, "app")
        Directory.CreateDirectory(Path.Combine(source, "sub"))
        Directory.CreateDirectory(Path.Combine(destination, "old"))
        File.WriteAllText(Path.Combine(source, "a.txt"), "new a")
        File.WriteAllText(Path.Combine(source, "sub", "b.txt"), "new b")
        ' Put in the source to check that the updater's own executable is left out of the copy.
        File.WriteAllText(Path.Combine(source, "CubePlayerUpdater.exe"), "not copied")
        File.WriteAllText(Path.Combine(destination, "a.txt"), "old a")
        File.WriteAllText(Path.Combine(destination, "old", "c.txt"), "old c")
        ' Read-only, so the test also checks that such a file is still overwritten.
        File.SetAttributes(Path.Combine(destination, "a.txt"), FileAttributes.ReadOnly)
        Try
            Using form As New CPUpdaterMainForm()
                SetField(form, "CPupdateLocation", source)
                SetField(form, "CPLocation", destination)
                ' Both path fields must be set before the click handler runs.
                Invoke(form, "ButtonUpdate_Click")
                Assert.False(Find(form, "ButtonUpdate").Visible)
            End Using
            Assert.Equal("new a", File.ReadAllText(Path.Combine(destination, "a.txt")))
            Assert.Equal("new b", File.ReadAllText(Path.Combine(destination, "sub", "b.txt")))
            Assert.False(File.Exists(Path.Combine(destination, "CubePlayerUpdater.exe")))
            ' A folder that exists only in the destination must be gone after the update, and its
            ' contents must appear in the backup.
            Assert.False(Directory.Exists(Path.Combine(destination, "old")))
            Dim backup = Path.Combine(destination, "BackUpCurrent")
            Assert.Equal("old a", File.ReadAllText(Path.Combine(backup, "a.txt")))
            Assert.Equal("old c", File.ReadAllText(Path.Combine(backup, "old", "c.txt")))
            ' The backup must not contain a copy of itself.
            Assert.False(Directory.Exists(Path.Combine(backup, "BackUpCurrent")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ArgumentsWithoutSeparatorOfferNoUpdate()
        ' The test host's command line holds no "|||", so the form offers neither button.
        Using form As New CPUpdaterMainForm()
            Invoke(form, "Form1_Load")
            Assert.False(Find(form, "ButtonUpdate").Enabled)
            Assert.False(Find(form, "ButtonCancel").Enabled)
            Assert.Equal("Source", Find(form, "LabelSlocation").Text)
        End Using
    End Sub
End Class
