' Updates an installed folder from an update folder whose two paths arrive on the command line. On
' load, the form splits the command text into the source and destination paths, shows them, and
' only then enables the buttons. The update click runs four guarded steps in a fixed order. It
' rebuilds a BackUpCurrent folder inside the destination and copies the destination into it. It
' then deletes the destination's other subfolders and copies the update folder over what remains.
' Any step that throws shows a message, restores the cursor and stops, leaving later steps unrun.
Imports System.IO

Public Class CPUpdaterMainForm

    ''' <summary>
    ''' Source folder of the new files, taken from the first command-line part in Form1_Load.
    ''' </summary>
    Dim CPupdateLocation As String = ""
    ''' <summary>
    ''' Destination folder holding the installation, taken from the second command-line part; it
    ''' also hosts BackUpCurrent.
    ''' </summary>
    Dim CPLocation As String = ""
    Dim ReceivedCommand As String = ""

    Private Sub ButtonUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUpdate.Click

        Dim Count As Integer = 0

        Label1.Text = "CPupdateLocation > " & CPupdateLocation
        Label1.Text = "CPLocation > " & CPLocation

        Me.Cursor = Cursors.WaitCursor

        'back-up existing files
        If Directory.Exists(IO.Path.Combine(CPLocation, "BackUpCurrent")) Then
            Label1.Text = "Clearing backup location ..."
            SetNormalFiles(IO.Path.Combine(CPLocation, "BackUpCurrent"))
            ' Resets the bar to 3, discarding the increments SetNormalFiles added while walking
            ' the old backup.
            ProgressBar1.Value = 3
            Directory.Delete(IO.Path.Combine(CPLocation, "BackUpCurrent"), True)
            ProgressBar1.Value += 1
        End If
        Try
            Directory.CreateDirectory(IO.Path.Combine(CPLocation, "BackUpCurrent"))
            Label1.Text = "Backup location cleared ..."
            ProgressBar1.Value += 1
        Catch exp As Exception
            MessageBox.Show("Step - 1: You do not have sufficient rights to perform update operation." & vbNewLine & _
                            "Contact your administrator." & vbNewLine & exp.Message, _
                            "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        Try
            Label1.Text = "Transfering content to backup location ..."
            ' The backup sits inside the folder being copied; CopyDirectory skips the entry equal
            ' to its destination path, so the backup is not copied into itself.
            CopyDirectory(CPLocation, IO.Path.Combine(CPLocation, "BackUpCurrent"))
            Label1.Text = "Transfering content to backup location done ..."
        Catch exp As Exception
            MessageBox.Show("Step - 2: You do not have sufficient rights to perform update operation." & vbNewLine & _
                            "Contact your administrator.", "CubePalyer", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        Try
            Label1.Text = "Clearing content of destination location ..."
            For Each deldir As String In IO.Directory.GetDirectories(CPLocation)
                ProgressBar1.Value += 0.5
                ' The empty Then branch keeps BackUpCurrent and CPUpdater; the comparison ignores
                ' letter case through ToUpper, and every other subfolder is deleted.
                If deldir.ToUpper = (IO.Path.Combine(CPLocation, "BackUpCurrent")).ToUpper Or _
                    deldir.ToUpper = (IO.Path.Combine(CPLocation, "CPUpdater")).ToUpper Then
                Else
                    SetNormalFiles(deldir)
                    Directory.Delete(deldir, True)
                End If
            Next
            ProgressBar1.Value += 0.5
            ' Files directly in the destination are not deleted, only made writable, so step 4 can
            ' overwrite them.
            SetNormalFiles(CPLocation)
            ProgressBar1.Value += 0.5
            Label1.Text = "Clearing content of destination location done ..."
        Catch exp As Exception
            MessageBox.Show("Step - 3: You do not have sufficient rights to perform update operation." & vbNewLine & _
                            "Contact your administrator." & vbNewLine & exp.Message, "CubePalyer", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        Try
            Label1.Text = "Copying content to destination location ..."
            ' Files named CUBEPLAYERUPDATER.EXE are skipped by CopyDirectory, so that executable
            ' in the destination is not replaced.
            CopyDirectory(CPupdateLocation, CPLocation)
            Label1.Text = "Copying content to destination location done..."
        Catch exp As Exception
            MessageBox.Show("Step - 4: You do not have sufficient rights to perform update operation." & vbNewLine & _
                            "Contact your administrator." & vbNewLine & exp.Message, "CubePalyer", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        ProgressBar1.Value = 100
        Label1.Text = "Update successful, closing CPupdater ..."
        ButtonUpdate.Enabled = False
        ButtonUpdate.Visible = False
        ButtonCancel.Enabled = True
        ButtonCancel.Text = "Close updater"

        ButtonCancel.BackColor = Color.White
        ButtonCancel.FlatAppearance.BorderColor = Color.Green
        ButtonCancel.FlatAppearance.BorderSize = 4
        ButtonCancel.FlatAppearance.MouseDownBackColor = Color.FromArgb(0, 192, 0)
        ButtonCancel.FlatAppearance.MouseOverBackColor = Color.FromArgb(128, 255, 128)

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and sets each read-only file to Normal, which also clears its
    ''' other attributes; folder attributes are left unchanged. A missing path returns without doing
    ''' anything.
    ''' </summary>
    Public Sub SetNormalFiles(ByVal destinationPath As String)
        'Make files normal if CubePlayer files are read only (will not delete them)

        Dim source As New IO.DirectoryInfo(destinationPath)
        If Not Directory.Exists(destinationPath) Then
            Exit Sub
        End If
        For Each fsi As FileSystemInfo In source.GetFileSystemInfos()
            ProgressBar1.Value += 0.2
            If TypeOf fsi Is FileInfo Then
                If (fsi.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    File.SetAttributes(fsi.FullName, FileAttributes.Normal)
                End If
            Else
                SetNormalFiles(fsi.FullName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recursively copies files and subfolders, creating missing destination folders and
    ''' overwriting existing files. Each copy is then set to Normal so that a read-only source
    ''' yields a writable copy that later steps can delete or overwrite.
    ''' </summary>
    Public Sub CopyDirectory(ByVal sourcePath As String, ByVal destinationPath As String)
        Dim source As New IO.DirectoryInfo(sourcePath)

        If Not Directory.Exists(destinationPath) Then
            Directory.CreateDirectory(destinationPath)
        End If
        For Each fsi As FileSystemInfo In source.GetFileSystemInfos()
            Dim destFile As String = System.IO.Path.Combine(destinationPath, fsi.Name)

            ' Any file or folder whose path ends in CUBEPLAYERUPDATER.EXE, in any letter case, is
            ' never copied, nor the folder being copied into (the backup inside the destination).
            If fsi.FullName.ToUpper.EndsWith("CUBEPLAYERUPDATER.EXE") Or fsi.FullName.ToUpper = destinationPath.ToUpper Then
            Else
                If TypeOf fsi Is FileInfo Then
                    ProgressBar1.Value += 0.4
                    File.Copy(fsi.FullName, destFile, True)
                    File.SetAttributes(destFile, System.IO.FileAttributes.Normal)
                Else
                    CopyDirectory(fsi.FullName, destFile)
                End If
            End If
        Next
    End Sub

    Public Function openRunt()

        Dim proc As New Process
        Try
            'Settings properties of the new Process
            'The process state is not shown to the user
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.CreateNoWindow = True

            'Starting the new process
            Process.Start("C:\Documents and Settings\jdoe.EXAMPLE\My Documents\visual studio 2010\Projects\WindowsApplication9\WindowsApplication9\bin\Debug\WindowsApplication9.exe", "Bla Bla")

        Catch ex As Exception

        End Try
        ' The result is False whether or not the start succeeded, and any exception is swallowed,
        ' so callers learn nothing from it.
        Return False
    End Function

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' End follows Application.Exit to terminate the process at once instead of waiting for the
        ' message loop to unwind.
        System.Windows.Forms.Application.Exit()
        End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CommandLinePar As String()

        ' Command() returns the raw argument text; for example, "D:\New|||C:\CubePlayer" splits
        ' into the source "D:\New" and the destination "C:\CubePlayer".
        ReceivedCommand = Command()
        ButtonUpdate.Enabled = False
        ButtonCancel.Enabled = False

        CommandLinePar = Split(ReceivedCommand, "|||")
        ' With fewer than two parts, or an empty part, the handler returns early and both buttons
        ' stay disabled.
        If CommandLinePar.Length < 2 Then
            Exit Sub
        End If

        If CommandLinePar(0).Length < 1 Then Exit Sub
        If CommandLinePar(1).Length < 1 Then Exit Sub

        CPupdateLocation = CommandLinePar(0)
        CPLocation = CommandLinePar(1)
        LabelSlocation.Text = CPupdateLocation
        LabelDlocation.Text = CPLocation
        ' Pauses the UI thread for two seconds before the buttons are enabled.
        System.Threading.Thread.Sleep(2000)

        Label1.Text = "Do you still want to perform update of CubePlayer?"
        ButtonUpdate.Enabled = True
        ButtonCancel.Enabled = True
        Application.DoEvents()
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
