' Feeds MDX text into the dialog's txtParameterSubstitutionMDX editor from dropped items and from
' configuration files. The DragDrop handler either collects lowercased file paths, which it passes
' one by one to ImportFile, or builds an MDX string from a dropped cube object and inserts it at
' the caret. ImportFile chooses a parser by file suffix, wraps member, measure and set definitions
' in MEMBER or SET clauses, and reads any other file as plain text. The checkbox handlers keep the
' two RAG options apart from the auto-run, auto-search and auto-select options. A button inserts a
' linked-parameter template, and a nested ServerStrings collection holds string entries.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Poly
Imports System.Xml

Partial Public Class DialogCreateQueryParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region "Localization & Server Strings E.G. error messages from the server. Server errors not in the localization class."
    Private Partial Class ServerStrings
        Inherits CollectionBase

        ''' <summary>
        ''' Returns the entry's index. A new string is appended by inserting at List.Count and gets
        ''' Count - 1, so with two entries already stored it gets index 2. A string that
        ''' CheckingExistingItem reports as present is not inserted again; the index of the existing
        ''' entry is looked up instead.
        ''' </summary>
        Public Function Add(ByVal MyCategory As String) As Integer
            If CheckingExistingItem(MyCategory) = False Then
                Insert(Me.List.Count, MyCategory)
                Return Me.List.Count - 1
            Else
                Return Me.IndexOf(Me.Item(MyCategory))
            End If
        End Function

        ''' <summary>
        ''' Inserts at any position in the underlying list; Add passes the current count here so
        ''' that the string is appended.
        ''' </summary>
        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As String)
            Me.List.Insert(MyIndex, MyCategory)
        End Sub

        ''' <summary>
        ''' The integer indexer turns the stored object back into a String with CStr.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As String
            Get
                Return CStr(Me.List(Index))
            End Get
        End Property

    End Class

#End Region

    ''' <summary>
    ''' Data formats are tested in a fixed order and only the first one present is handled, so a
    ''' drag that carries several formats is read by the earliest matching branch. File-like drops
    ''' fill MyFileNames and cube objects set MyMDX. Any exception goes to Utility.E instead of
    ''' escaping the event.
    ''' </summary>
    Private Sub txtParameterSubstitutionMDX_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtParameterSubstitutionMDX.DragDrop
        Try
            Dim MyFileNames As New List(Of String)
            Dim MyMDX As String = Nothing
            Dim MyDataReference As Object
            If e.Data.GetDataPresent("GarroTix.CubePlayer.Viewer.CPCatalogFile") = True Then
                MyDataReference = e.Data.GetData("GarroTix.CubePlayer.Viewer.CPCatalogFile")
                ' Paths are lowercased so ImportFile's case-sensitive EndsWith checks still match;
                ' for example "Sales.MEASURE-CFG" becomes "sales.measure-cfg".
                MyFileNames.Add(GetPropertyValue(MyDataReference, "Location").ToString.ToLower)

            ElseIf e.Data.GetDataPresent("GarroTix.CubePlayer.Viewer.LocalRepositoryFile") = True Then
                MyDataReference = e.Data.GetData("GarroTix.CubePlayer.Viewer.LocalRepositoryFile")
                MyFileNames.Add(GetPropertyValue(MyDataReference, "DisplayFile").ToString.ToLower)

            ElseIf e.Data.GetDataPresent("FileNameW") = True Then
                MyDataReference = e.Data.GetData("FileNameW")
                ' FileNameW holds an array of paths; each dropped file is imported in array order.
                For Each MyDataReferenceItem In CType(MyDataReference, Array)
                    MyFileNames.Add(MyDataReferenceItem.ToString.ToLower)
                Next

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember")
                Dim MyItem As LocalCalculatedMember = CType(MyDataReference, LocalCalculatedMember)
                MyMDX = MyItem.Expression

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure")
                Dim MyItem As Measure = CType(MyDataReference, Measure)
                Dim MyMDXMeasure As String = ""
                ' Declared measures are ignored completely: the handler returns before inserting
                ' anything and before calling Activate.
                If MyItem.MeasureScope = MeasureScopeEnum.CPDeclaredMeasure Then
                    'MyDataObject is a declared measure.
                    Exit Sub
                Else
                    MyMDX = MyItem.MemberExpression
                End If

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet")
                Dim MyItem As LocalCalculatedSet = CType(MyDataReference, LocalCalculatedSet)
                MyMDX = MyItem.Expression

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet")
                Dim MyItem As NamedSet = CType(MyDataReference, NamedSet)
                MyMDX = MyItem.SetExpression

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery")
                MyMDX = CType(MyDataReference, CPInnerQuery).MdxCommand

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level")
                MyMDX = CType(MyDataReference, Level).UniqueName

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member")
                MyMDX = CType(MyDataReference, Member).UniqueName

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy")
                MyMDX = CType(MyDataReference, Heirarchy).UniqueName

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension")
                MyMDX = CType(MyDataReference, Dimension).UniqueName

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution") = True Then
                Dim MySolution As Solution = CType(e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"), Solution)
                ' Starts from an empty string rather than Nothing, so the concatenation works and
                ' an insert still happens when the solution has no queries.
                MyMDX = String.Empty
                Try
                    For Each MyQueryEditor As QueryEditor In MySolution.QueryEditors
                        MyMDX &= vbNewLine & "/*** " & GetPropertyValue(MyQueryEditor, "ItemName").ToString & " ***/" & vbNewLine & GetPropertyValue(MyQueryEditor, "MdxCommand").ToString
                    Next
                    For Each MyDesigner As QueryDesigner In MySolution.QueryDesigners
                        MyMDX &= vbNewLine & "/*** " & GetPropertyValue(MyDesigner, "ItemName").ToString & " ***/" & vbNewLine & GetPropertyValue(MyDesigner, "MdxCommand").ToString
                    Next
                    For Each MyDashBoard As QueryDashBoard In MySolution.QueryDashboards
                        MyMDX &= vbNewLine & "/*** " & GetPropertyValue(MyDashBoard, "ItemName").ToString & " ***/" & vbNewLine & GetPropertyValue(MyDashBoard, "MdxCommand").ToString
                    Next
                Catch ex As System.Exception
                End Try

            ElseIf e.Data.GetDataPresent("GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard") = True Then
                MyDataReference = e.Data.GetData("GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard")
                MyFileNames.Add(GetPropertyValue(MyDataReference, "ItemFile").ToString.ToLower)
            End If
            ' Files take precedence, so MyMDX is ignored once any path is collected. MyMDX stays
            ' Nothing when no recognised format was found, and then nothing is inserted.
            If MyFileNames.Count > 0 Then
                For Each FName In MyFileNames
                    ImportFile(FName)
                Next
            Else
                If Not MyMDX Is Nothing Then txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.InsertString(MyMDX)
            End If
            ' Activates the form after the drop, bringing focus back to the dialog.
            Activate()
        Catch ex As System.Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same job as the DragDrop branches, but for an object passed in directly. It matches
    ''' the exact runtime type, so derived types fall into Case Else. Measures give their UniqueName
    ''' here rather than their MemberExpression, and declared measures are not filtered out.
    ''' </summary>
    Private Sub DropItemOnEditor(ByVal MyDataObject As Object)
        Dim MyObjectType As Type = MyDataObject.GetType
        Dim MyMDX As String = ""
        Select Case MyObjectType
            Case GetType(Dimension)
                MyMDX = CType(MyDataObject, Dimension).UniqueName

            Case GetType(Heirarchy)
                MyMDX = CType(MyDataObject, Heirarchy).UniqueName

            Case GetType(Level)
                MyMDX = CType(MyDataObject, Level).UniqueName

            Case GetType(Member)
                MyMDX = CType(MyDataObject, Member).UniqueName

            Case GetType(Measure)
                MyMDX = CType(MyDataObject, Measure).UniqueName

            Case GetType(CPInnerQuery)
                MyMDX = CType(MyDataObject, CPInnerQuery).MdxCommand

            Case Else
                Exit Sub 'DropItemOnEditor is not valid for the remaining Cube Player types.

        End Select
        ' An empty result leaves the editor untouched.
        If MyMDX = "" Then

        Else
            txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.InsertString(MyMDX)
        End If
    End Sub

    ''' <summary>
    ''' Builds MDX from a file according to its suffix, tested in the order shown, and inserts the
    ''' result at the caret. The suffix tests are case-sensitive, so callers pass lowercase paths. A
    ''' missing XML node throws a NullReferenceException, which reaches the caller; the DragDrop
    ''' handler catches it.
    ''' </summary>
    Public Sub ImportFile(ByVal fn As String)

        Dim MyMDX As String
        Dim MyDoc As New Garrotix.Orion.Core.CubePlayerXmlDocument
        Dim dimName As String = Nothing
        Dim heirName As String = Nothing
        Dim myname As String = Nothing
        Dim myFormat As String = "{0}"
        Dim nodeMdx As XmlNode = Nothing
        Dim myNode As XmlNode = Nothing
        ' With no resolver, loading the document does not fetch external resources referenced by
        ' the XML.
        MyDoc.XmlResolver = Nothing
        ' Load runs only for the -cfg formats, so a file read as plain text need not be
        ' well-formed XML.
        If fn.EndsWith("-cfg") Then MyDoc.Load(fn)

        ' A member whose file has both Dimension and Hierarchy becomes a MEMBER under that path;
        ' if either one is missing, it falls back to [Measures]. For example, Dimension "Time",
        ' Hierarchy "Year" and name "Growth" give MEMBER [Time…Year…Growth], with
        ' TOKEN_MEMBER_SEPARATOR between the parts.
        If fn.EndsWith(".member-cfg") Then
            myname = MyDoc.SelectSingleNode("//Member/DisplayName").InnerText
            myNode = MyDoc.SelectSingleNode("//Member/Dimension")
            If Not myNode Is Nothing Then
                dimName = myNode.InnerText
                myNode = MyDoc.SelectSingleNode("//Member/Hierarchy")
                If Not myNode Is Nothing Then
                    heirName = myNode.InnerText
                Else
                    ' Clears dimName when the hierarchy is missing, so a partial path is never
                    ' used; heirName stays Nothing, which selects the [Measures] form.
                    dimName = Nothing
                End If
            End If
            If Not heirName Is Nothing Then
                myFormat = "MEMBER [" & dimName & _
                                                    TOKEN_MEMBER_SEPARATOR & heirName & _
                                                    TOKEN_MEMBER_SEPARATOR & myname & _
                                                    "] as " & vbNewLine & "'" & vbNewLine & "{0}" & vbNewLine & "'"
            Else
                myFormat = "MEMBER [Measures].[" & myname & "] as " & vbNewLine & "'" & vbNewLine & "{0}" & vbNewLine & "'"
            End If
            nodeMdx = MyDoc.SelectSingleNode("//Member/MdxCommand")
            ' The MdxCommand text replaces {0}, so it lands between the quote lines that follow
            ' "as".
            MyMDX = String.Format(myFormat, nodeMdx.InnerText)
        ElseIf fn.EndsWith(".measure-cfg") Then
            myname = MyDoc.SelectSingleNode("//Measure/DisplayName").InnerText
            myFormat = "MEMBER [Measures].[" & myname & "] as " & vbNewLine & "'" & vbNewLine & "{0}" & vbNewLine & "'"
            nodeMdx = MyDoc.SelectSingleNode("//Measure/MdxCommand")
            MyMDX = String.Format(myFormat, nodeMdx.InnerText)
        ElseIf fn.EndsWith(".localset-cfg") Then
            ' Local sets and named sets produce the same SET clause; only the XML root element
            ' read differs.
            myname = MyDoc.SelectSingleNode("//Set/DisplayName").InnerText
            nodeMdx = MyDoc.SelectSingleNode("//Set/MdxCommand")
            myFormat = "SET [" & myname & "] as " & vbNewLine & "'" & vbNewLine & "{0}" & vbNewLine & "'"
            MyMDX = String.Format(myFormat, nodeMdx.InnerText)
        ElseIf fn.EndsWith(".namedset-cfg") Then
            myname = MyDoc.SelectSingleNode("//NamedSet/DisplayName").InnerText
            nodeMdx = MyDoc.SelectSingleNode("//NamedSet/MdxCommand")
            myFormat = "SET [" & myname & "] as " & vbNewLine & "'" & vbNewLine & "{0}" & vbNewLine & "'"
            MyMDX = String.Format(myFormat, nodeMdx.InnerText)
        ElseIf fn.EndsWith(".dashboard-cfg") Then
            ' Collects every panel's MdxCommand under a header line whose wording depends on
            ' whether there is one panel or several. With no panels, MyMDX is never assigned.
            Dim nodes As XmlNodeList = MyDoc.SelectNodes("QueryDashBoard/QueryDashBoardGroups/QueryDashBoardGroup/QueryDashBoardPanels/QueryDashBoardPanel/MdxCommand")
            If nodes.Count > 0 Then
                If nodes.Count = 1 Then
                    MyMDX = "-- Single Dashboard Panel --"
                Else
                    MyMDX = "-- All Dashboard Panels --"
                End If

                For Each X As XmlNode In nodes
                    MyMDX &= vbNewLine & X.InnerText
                Next
            End If

        ElseIf fn.EndsWith(".designer-cfg") Then
            ' A designer file gives its QueryCommand as it stands, with no MEMBER or SET wrapper.
            MyMDX = MyDoc.SelectSingleNode("QueryDesigner/QueryCommand").InnerText
        ElseIf fn.EndsWith(".dyndoc-cfg") Then
            ' Follows the same pattern as the dashboard branch, over the commands of the
            ' document's query editors.
            Dim nodes As XmlNodeList = MyDoc.SelectNodes("QueryDynamicDocument/Editors/QueryEditor/QueryCommand")
            If nodes.Count > 0 Then
                If nodes.Count = 1 Then
                    MyMDX = "-- Single Query Dynamic Document --"
                Else
                    MyMDX = "-- All Query Dynamic Documents --"
                End If

                For Each X As XmlNode In nodes
                    MyMDX &= vbNewLine & X.InnerText
                Next
            End If

        Else
            ' Any other suffix is read as plain text, without being parsed as XML.
            MyMDX = IO.File.ReadAllText(fn)
        End If
        ' Inserts at the caret instead of replacing the text, so dropping several files adds each
        ' one in turn.
        txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.InsertString(MyMDX)
    End Sub

    Private Sub CheckBoxLinkToUniqueName_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxLinkToUniqueName.CheckedChanged

        If CheckBoxLinkToUniqueName.Checked Then
        End If

    End Sub

    Private Sub LabelRAG_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ButtonCreateLinkedParameter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCreateLinkedParameter.Click

        Dim MyMDX As String = ""
        ' A fixed parameter skeleton, wrapped in parentheses and marked by @CParamStart@ and
        ' @CParamEnd@. It uses NameToLink as the placeholder name and leaves the default empty for
        ' the user to fill in.
        MyMDX = "(@CParamStart@" & vbNewLine _
        & "@Param#Name#NameToLink" & vbNewLine _
        & "@ParamDefault#" & vbNewLine _
        & "@CParamEnd@)" & vbNewLine

        txtParameterSubstitutionMDX.ActiveTextAreaControl.TextArea.InsertString(MyMDX)

    End Sub

    Private Sub CheckBoxRAG_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxRAG.CheckedChanged
        ' Checking RAG clears the four other options. Setting those boxes to False raises their
        ' handlers, but each handler acts only when its box is checked, so the handlers never call
        ' each other back and forth.
        If CheckBoxRAG.Checked Then
            CheckBoxAutoRun.Checked = False
            CheckBoxAutoSearch.Checked = False
            CheckBoxAutoSelect.Checked = False
            CheckBoxRAGcontroled.Checked = False
        End If
    End Sub

    Private Sub CheckBoxAutoRun_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAutoRun.CheckedChanged
        ' Auto run may be combined with auto search and auto select, but not with either RAG
        ' option; the next two handlers apply the same rule.
        If CheckBoxAutoRun.Checked Then
            CheckBoxRAG.Checked = False
            CheckBoxRAGcontroled.Checked = False
        End If
    End Sub

    Private Sub CheckBoxAutoSelect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAutoSelect.CheckedChanged
        If CheckBoxAutoSelect.Checked Then
            CheckBoxRAG.Checked = False
            CheckBoxRAGcontroled.Checked = False
        End If
    End Sub

    Private Sub CheckBoxAutoSearch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxAutoSearch.CheckedChanged
        If CheckBoxAutoSearch.Checked Then
            CheckBoxRAG.Checked = False
            CheckBoxRAGcontroled.Checked = False
        End If
    End Sub

    Private Sub CheckBoxRAGcontroled_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxRAGcontroled.CheckedChanged
        ' RAGcontroled also clears RAG, so the two RAG options exclude each other as well as the
        ' three auto options.
        If CheckBoxRAGcontroled.Checked Then
            CheckBoxAutoRun.Checked = False
            CheckBoxAutoSearch.Checked = False
            CheckBoxAutoSelect.Checked = False
            CheckBoxRAG.Checked = False
        End If
    End Sub

    Private Sub tabMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.Load

    End Sub

    Private Sub TimeSelector1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeSelector1.Load

    End Sub

    Private Sub CheckBoxTimeFunction_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxTimeFunction.CheckedChanged
        ' The offsets from today are picked only for a time function; CreateParameter then
        ' appends them to the date format after TIME_SEPARATOR.
        TimeSelector1.Visible = CheckBoxTimeFunction.Checked
    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
End Class
