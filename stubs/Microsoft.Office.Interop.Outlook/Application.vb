' Stand-in for the mail program's COM automation object: written from the calls the program
' makes, not the maker's product. CreateObject("Outlook.Application") finds this class by its
' ProgId. A mail item shown or saved is kept as a text file in Documents\Outlook Drafts, with
' copies of its attachments; address lists come from the OUTLOOK_ADDRESS_LISTS environment
' setting: lists separated by "|", each "List name=Name <address>;Name <address>".
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    <ComVisible(True), ProgId("Outlook.Application")>
    Public Class ApplicationClass
        ''' <summary>Item type 0 is a mail item, the only kind the stand-in makes.</summary>
        Public Function CreateItem(ByVal ItemType As Integer) As Object
            If ItemType <> 0 Then Throw New ArgumentException("Only mail items (0) can be made.")
            Return New MailItem()
        End Function

        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return New [NameSpace]()
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property AddressLists As AddressLists
            Get
                Dim lists As New AddressLists()
                Dim setting As String = Environment.GetEnvironmentVariable("OUTLOOK_ADDRESS_LISTS")
                If String.IsNullOrEmpty(setting) Then Return lists
                For Each part As String In setting.Split("|"c)
                    Dim eq As Integer = part.IndexOf("="c)
                    Dim list As New AddressList With {.Name = If(eq < 0, part, part.Substring(0, eq)).Trim()}
                    If eq >= 0 Then
                        For Each entry As String In part.Substring(eq + 1).Split(";"c)
                            If entry.Trim() = "" Then Continue For
                            Dim lt As Integer = entry.IndexOf("<"c)
                            list.AddressEntries.Add(New AddressEntry With {
                                .Name = If(lt < 0, entry, entry.Substring(0, lt)).Trim(),
                                .Address = If(lt < 0, entry, entry.Substring(lt + 1)).Trim().TrimEnd(">"c)})
                        Next
                    End If
                    lists.Add(list)
                Next
                Return lists
            End Get
        End Property
    End Class

    Public Class AddressLists
        Inherits List(Of AddressList)
    End Class

    Public Class AddressList
        Public Property Name As String
        Public ReadOnly Property AddressEntries As New List(Of AddressEntry)
    End Class

    Public Class AddressEntry
        Public Property Name As String
        Public Property Address As String
    End Class

    Public Class Attachments
        Inherits List(Of String())

        ''' <summary>Keeps the file and its display name; type and position are taken as given.</summary>
        Public Overloads Function Add(ByVal Source As String, Optional ByVal Type As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal DisplayName As String = Nothing) As Object
            MyBase.Add(New String() {Source, If(DisplayName, Path.GetFileNameWithoutExtension(Source))})
            Return Source
        End Function
    End Class

    Public Class MailItem
        Private mvarFile As String

        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property Importance As Integer = 1
        Public ReadOnly Property Attachments As New Attachments()

        ''' <summary>No mail window here: the item is kept in the drafts folder instead.</summary>
        Public Sub Display(Optional ByVal Modal As Object = False)
            Save()
        End Sub

        Public Sub Save()
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Outlook Drafts")
            Directory.CreateDirectory(folder)
            If mvarFile Is Nothing Then mvarFile = Path.Combine(folder, Date.Now.ToString("yyyyMMdd-HHmmss-fff") & ".txt")
            Dim text As New Text.StringBuilder()
            text.AppendLine("Subject: " & Subject)
            text.AppendLine("Importance: " & Importance)
            For Each a As String() In Attachments
                Dim copy As String = Path.Combine(folder, Path.GetFileNameWithoutExtension(mvarFile) & "-" & Path.GetFileName(a(0)))
                If File.Exists(a(0)) Then File.Copy(a(0), copy, True)
                text.AppendLine("Attachment: " & a(1) & " (" & copy & ")")
            Next
            text.AppendLine()
            text.Append(Body)
            File.WriteAllText(mvarFile, text.ToString())
        End Sub

        ''' <summary>Save mode 0 saves the item first; other modes drop it.</summary>
        Public Sub Close(ByVal SaveMode As Integer)
            If SaveMode = 0 Then Save()
        End Sub
    End Class

End Namespace
