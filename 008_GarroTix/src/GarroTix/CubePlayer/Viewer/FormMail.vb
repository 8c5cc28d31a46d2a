Imports GarroTix.CubePlayer.Common
Imports System.Net.Mail

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMail

    ''' <summary>
    ''' SMTP host for sending; stays empty when the configuration is missing or gives no server
    ''' name.
    ''' </summary>
    Private mvarExchangeServer As String

    Sub New()
        MyBase.New()

        'ÓÝ ÚÔÙáÑÞÙÍÞÕ ÚÑáëÝçÕÞÙ çÑÌÕ:ù ãþÞåÕÌÙder()
        InitializeComponent()

        Try

            mvarExchangeServer = ""

            ' Each level is checked for Nothing before it is read, and any exception leaves the
            ' host empty.
            If Not FormMain.MainForm.CPConfiguration Is Nothing Then
                If Not FormMain.MainForm.CPConfiguration.ExchangeServer Is Nothing Then
                    If Not FormMain.MainForm.CPConfiguration.ExchangeServer.Equals(String.Empty) Then
                        mvarExchangeServer = FormMain.MainForm.CPConfiguration.ExchangeServer
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns uid mapped to cn. Entries with no cn are skipped. On any exception, including
    ''' Hashtable.Add meeting a uid already added, it returns the entries gathered so far.
    ''' </summary>
    Private Function GetAllUsers(ByVal ldapServerName As String) As Hashtable
        Dim ldapServer As String = ldapServerName
        Dim query As String = "mail"

        Dim searchResultCollection As System.DirectoryServices.SearchResultCollection
        Dim searchResult As System.DirectoryServices.SearchResult
        Dim ret As New Hashtable
        Try
            Dim directoryEntry As System.DirectoryServices.DirectoryEntry

            ' The search base is a fixed OU and domain path under the given server.
            directoryEntry = _
                New System.DirectoryServices.DirectoryEntry( _
                "LDAP://" + ldapServerName + "/ou=People,dc=mydomainname,dc=com")

            Dim directorySearcher As System.DirectoryServices.DirectorySearcher

            directorySearcher = _
                New System.DirectoryServices.DirectorySearcher(directoryEntry)
            directorySearcher.PropertiesToLoad.Add("uid")
            directorySearcher.PropertiesToLoad.Add("givenname")
            directorySearcher.PropertiesToLoad.Add("cn")

            searchResultCollection = directorySearcher.FindAll()
            Using directoryEntry
            Using directorySearcher
            Using searchResultCollection
            For Each searchResult In searchResultCollection
                ' CStr of a missing value compares equal to "", so entries without cn are skipped
                ' too.
                If CStr(searchResult.GetDirectoryEntry().Properties("cn").Value) <> "" Then
                    ret.Add(searchResult.GetDirectoryEntry().Properties("uid").Value, searchResult.GetDirectoryEntry().Properties("cn").Value)
                End If
            Next searchResult
            End Using
            End Using
            End Using
        Catch e As System.Exception
            Return ret
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Shared by the toolbar button and the File menu; every exception is caught here and its
    ''' message shown to the user.
    ''' </summary>
    Private Sub OnMenuFileSend(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonSend.Click, MenuFileSend.Click

        Try

            Dim eMailMsg As MailMessage
            eMailMsg = New MailMessage
            Using eMailMsg

            'Set email subject content
            eMailMsg.Subject = TextBoxSubject.Text.Trim
            'Recipients (comma-separated) and body as filled in the form; an empty CC or Bcc box adds no one
            eMailMsg.To.Add(TextBoxTo.Text.Trim)
            If TextBoxCC.Text.Trim <> "" Then eMailMsg.CC.Add(TextBoxCC.Text.Trim)
            If TextBoxBCC.Text.Trim <> "" Then eMailMsg.Bcc.Add(TextBoxBCC.Text.Trim)
            eMailMsg.Body = RTBMessage.Text
            'Create SMTP client object
            Dim SMTPClient As SmtpClient = New SmtpClient
            Using SMTPClient
            'Set proper SMTP server 
            SMTPClient.Host = mvarExchangeServer
            'This is MS Exchange server in our domain.
            'I use this magic line, because my default network authentication was SMTP server would refuse emails
            SMTPClient.UseDefaultCredentials = True
            'Send message using above mentioned SMTP server
            SMTPClient.Send(eMailMsg)
            End Using
            End Using

        Catch fex As System.FormatException
            System.Windows.Forms.MessageBox.Show(fex.Message)
        Catch smtpEx As System.Net.Mail.SmtpException
            System.Windows.Forms.MessageBox.Show(smtpEx.Message)
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub OnViewAddressBook(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonAddressBook.Click, MenuViewAddressBook.Click

    End Sub

End Class
End Namespace
