' Starts Outlook by late-bound CreateObject to build a new mail item and show it modally, with low
' importance. The three SendMail overloads differ in what they put into the mail: a set of file
' attachments, one file attachment, or a plain text body. They repaint the main form before and
' after. In the single-file and text overloads, MyError records the stage reached, so that the
' filtered Catch clauses choose what to report: 0 while Outlook is created, 1 while the item is
' built and displayed, 2 afterwards, when errors are ignored. AddressBook walks the MAPI address
' lists and their entries and returns Nothing.
Imports GarroTix.ReportingServices
Imports GarroTix.Orion.Common.DesktopApplication

Namespace GarroTix.CubePlayer.Viewer
    Public Class OutlookMail

        ''' <summary>
        ''' Subject is MyObjectName, and each file in MyFiles whose name reduces to a non-empty
        ''' display name is attached.
        ''' </summary>
        Friend Shared Sub SendMail(ByVal MyObjectName As String, ByRef MyFiles() As IO.FileInfo)

            Dim MyFile As IO.FileInfo

            FormMain.MainForm.Refresh()

            Try

                Dim MyAttachmentPath As String = ""
                Dim MyAttachmentName As String = ""

                ' A Nothing or zero-length array ends the method before Outlook is started.
                If MyFiles Is Nothing Then Exit Sub

                If MyFiles.Length <= 0 Then Exit Sub

                Dim MyError As Int32 = 0

                'Outlook.Application
                Dim MyMail As Object = CreateObject("Outlook.Application")
                Dim MyItem As Object = Nothing

                'Outlook.MailItem

                If Not MyMail Is Nothing Then

                    ' MyError is set here, but the single Catch below has no filter, so every
                    ' failure ends silently without a message.
                    MyError = 1

                    ' Item type 0 is Outlook's mail item (olMailItem).
                    MyItem = MyMail.CreateItem(0)

                    If Not MyItem Is Nothing Then

                        MyItem.Subject = MyObjectName

                        For Each MyFile In MyFiles

                            MyAttachmentPath = ""
                            MyAttachmentName = ""

                            ' FileInfo.Name holds no directory, so the directory replace normally
                            ' matches nothing; slashes are then removed, and every occurrence of
                            ' the extension is removed. Example: "Sales.q1.xls" has the extension
                            ' ".xls" and becomes "Sales.q1", while "a.xls.xls" becomes "a".
                            MyAttachmentName = Replace(MyFile.Name, MyFile.DirectoryName, "")
                            MyAttachmentName = Replace(MyAttachmentName, "\", "")
                            MyAttachmentName = Replace(MyAttachmentName, "/", "")
                            MyAttachmentName = Replace(MyAttachmentName, MyFile.Extension, "")
                            MyAttachmentPath = MyFile.FullName

                            ' A file named only by its extension, such as ".csv", reduces to ""
                            ' and is not attached, but the mail is still shown.
                            If MyAttachmentPath <> "" AndAlso MyAttachmentName <> "" Then

                                'For Each Object Attachments.Add( _
                                'source As String, _
                                'type As String, _
                                'position As Object, _
                                'DisplayName As String)
                                MyItem.Attachments.Add(MyAttachmentPath, 1, 1, MyAttachmentName)

                            End If

                        Next

                        'Importance 
                        '0 olImportanceLow
                        '1 olImportanceNormal
                        '2 olImportanceHigh

                        MyItem.Importance = 0

                        'Display Item
                        'Boolean [Display](Optional modal As Boolean = false)
                        'modal Optional Boolean. Uses a modal inspector when True, 
                        'otherwise uses a non-modal inspector. Default value is false.

                        'Not effective - form always appears as modal dialog

                        MyItem.Display(True)

                    End If

                End If

                MyError = 2

                If Not MyItem Is Nothing Then

                    ' This only drops the reference to the COM item; unlike the text overload, no
                    ' Close is called.
                    MyItem = Nothing

                End If

            Catch ex As Exception

            End Try
            ' Runs after the Try even when an error was swallowed, so the form is repainted
            ' however the send ended.
            FormMain.MainForm.Refresh()
        End Sub
        ''' <summary>
        ''' Subject and attachment display name are both the file name without its extension,
        ''' derived the same way as in the array overload.
        ''' </summary>
        Friend Shared Sub SendMail(ByRef MyFileInfo As System.IO.FileInfo)


            FormMain.MainForm.Refresh()

            Dim MyError As Int32

            Try


                Dim MyAttachmentName As String = ""
                Dim MyAttachmentPath As String = ""

                MyAttachmentName = Replace(MyFileInfo.Name, MyFileInfo.DirectoryName, "")
                MyAttachmentName = Replace(MyAttachmentName, "\", "")
                MyAttachmentName = Replace(MyAttachmentName, "/", "")
                MyAttachmentName = Replace(MyAttachmentName, MyFileInfo.Extension, "")

                MyAttachmentPath = MyFileInfo.FullName

                ' An empty path returns before Outlook starts; Exit Sub here also skips the
                ' Refresh after End Try.
                If MyAttachmentPath = "" Then Exit Sub

                ' MyError stays 0 until CreateObject succeeds, so a failure to start Outlook is
                ' matched by the first filtered Catch.
                MyError = 0
                'Outlook.Application
                Dim MyMail As Object = CreateObject("Outlook.Application")
                'Outlook.MailItem
                Dim MyItem As Object = Nothing

                If Not MyMail Is Nothing Then

                    ' From here on, a failure in CreateItem, in setting fields or in Display is
                    ' reported as a mail object error.
                    MyError = 1

                    MyItem = MyMail.CreateItem(0)

                    If Not MyItem Is Nothing Then

                        MyItem.Subject = MyAttachmentName
                        ' Arguments are the source path, type 1 (attach by value, copying the file
                        ' into the mail), position 1, and the display name.
                        MyItem.Attachments.Add(MyAttachmentPath, 1, 1, MyAttachmentName)

                        'Importance 
                        '0 olImportanceLow
                        '1 olImportanceNormal
                        '2 olImportanceHigh

                        MyItem.Importance = 0

                        'Display Item
                        'Boolean [Display](Optional modal As Boolean = false)
                        'modal Optional Boolean. Uses a modal inspector when True, 
                        'otherwise uses a non-modal inspector. Default value is false.

                        'Not effective - form always appears as modal dialog

                        MyItem.Display(True)

                    End If

                End If

                ' Once display has returned, any later exception is matched by the MyError = 2
                ' clause and ignored.
                MyError = 2

                If Not MyItem Is Nothing Then

                    MyItem = Nothing

                End If


            Catch ex As Exception When MyError = 0 ' Creating Outlook.Application

                Dim MyErrStr As String = ""
                MyErrStr = "Could not connect to Microsoft Outlook." & vbCrLf
                MyErrStr = MyErrStr & "Possible reasons." & vbCrLf
                MyErrStr = MyErrStr & "1. Microsoft Outlook is not installed" & vbCrLf

                ' The user sees this message instead of a mail window when Outlook could not be
                ' created.
                MessageBox.Show(MyErrStr, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception When MyError = 1

                MessageBox.Show("Error creating Outlook mail object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception When MyError = 2
                'No error here probably the window has been created, but just not displayed

            End Try

            FormMain.MainForm.Refresh()
        End Sub

        'THIS SUB IS USED FOR EMAIL FROM MD GRID
        Friend Shared Sub SendMail(ByVal MyItemName As String, ByVal MyBody As String)

            ' Text-only variant for a grid: MyItemName becomes the subject and MyBody the plain
            ' text body, with no attachment.
            FormMain.MainForm.Refresh()

            Dim MyError As Int32

            Try


                MyError = 0

                'Outlook.Application
                Dim MyMail As Object = CreateObject("Outlook.Application")
                Dim MyItem As Object = Nothing


                If Not MyMail Is Nothing Then

                    MyError = 1

                    MyItem = MyMail.CreateItem(0)


                    If Not MyItem Is Nothing Then


                        MyItem.Subject = MyItemName
                        MyItem.Body = MyBody

                        'Importance 
                        '0 olImportanceLow
                        '1 olImportanceNormal
                        '2 olImportanceHigh

                        MyItem.Importance = 0

                        'Display Item
                        'Boolean [Display](Optional modal As Boolean = false)
                        'modal Optional Boolean. Uses a modal inspector when True, 
                        'otherwise uses a non-modal inspector. Default value is false.

                        'Not effective - form always appears as modal dialog

                        MyItem.Display(True)

                    End If

                End If

                MyError = 2

                If Not MyItem Is Nothing Then

                    ' Close(0) closes the item with Outlook's save option 0 (olSave) after Display
                    ' returns.
                    MyItem.Close(0)

                End If

            Catch ex As Exception When MyError = 0 ' Creating Outlook.Application

                Dim MyErrStr As String = ""
                MyErrStr = "Could not connect to Microsoft Outlook." & vbCrLf
                MyErrStr = MyErrStr & "Possible reasons." & vbCrLf
                MyErrStr = MyErrStr & "1. Microsoft Outlook is not installed" & vbCrLf

                MessageBox.Show(MyErrStr, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception When MyError = 1

                MessageBox.Show("Error creating Outlook mail object", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Catch ex As Exception When MyError = 2
                'No error here probably the window has been created, but just not displayed

            End Try

            ' Repaints the main form after the Try whether or not an exception was caught.
            FormMain.MainForm.Refresh()
        End Sub

        ''' <summary>
        ''' Has no declared return type, so it returns Object, and it always returns Nothing.
        ''' </summary>
        Friend Shared Function AddressBook()

            ' Get user to select an AO contact

            Try

                ' Declared without As, so each variable is Object and every call on them is
                ' late-bound.
                Dim coll, ol, olns, cont, adl, item

                ol = CreateObject("Outlook.Application")

                If Not ol Is Nothing Then

                    ' The "MAPI" namespace exposes Outlook's address lists through AddressLists.
                    olns = ol.GetNameSpace("MAPI")

                    If Not olns Is Nothing Then

                        adl = olns.AddressLists()
                        If Not adl Is Nothing Then
                            ' The count checks at each level let the loops run only over non-empty
                            ' collections.
                            If adl.Count > 0 Then
                                For Each item In adl

                                    If Not item.AddressEntries Is Nothing Then

                                        If item.AddressEntries.Count > 0 Then

                                            coll = item.AddressEntries

                                            If coll.Count > 0 Then
                                                For Each cont In coll
                                                Next
                                            End If

                                        End If

                                    End If

                                Next
                            End If



                        End If

                    End If

                End If

            Catch ex As Exception

                ' Any failure, whether starting Outlook or enumerating entries, shows the same
                ' connection message.
                Dim MyErrStr As String = ""

                MyErrStr = "Could not connect to Microsoft Outlook." & vbCrLf
                MyErrStr = MyErrStr & "Possible reasons." & vbCrLf
                MyErrStr = MyErrStr & "1. Microsoft Outlook is not installed" & vbCrLf

                MessageBox.Show(MyErrStr, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

            End Try

            ' Reached after success and after the error message alike.
            Return Nothing

        End Function

    End Class
End Namespace
