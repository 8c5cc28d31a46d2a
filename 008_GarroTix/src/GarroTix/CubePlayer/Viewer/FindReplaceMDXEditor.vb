' Find-and-replace dialog for the MDX query form. It keeps its find and replace boxes in step with
' the owning FormMDXQuerySource, builds a regular expression from the typed text and the
' whole-word and match-case options, and passes it to that form's Find, Replace or ReplaceAll. The
' value each Find or Replace returns is stored in marLastPos and passed back as the start position
' of the next call. The two text boxes also accept dragged cube objects and query functions:
' DragOver records the single data format on offer, and DragDrop reads the data back under that
' format and turns it into text.
Imports GarroTix.Orion

Namespace GarroTix.CubePlayer.Viewer
Public Class FindReplaceMDXEditor

    ''' <summary>
    ''' Starts at 0 in the constructor and changes only through the return values of Find and
    ''' Replace; ReplaceAll neither reads nor updates it.
    ''' </summary>
    Private marLastPos As Integer
    Private mvarFormMDXQuerySource As FormMDXQuerySource
    ''' <summary>
    ''' Written by DragOver and read by DragDrop, so a drop uses the format name seen during the
    ''' preceding drag-over. Cleared at the start of every DragOver.
    ''' </summary>
    Private mvarFormatString As String

    Public Sub New(ByRef MyFormMDXQuerySource As FormMDXQuerySource)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        marLastPos = 0
        mvarFormMDXQuerySource = MyFormMDXQuerySource
        mvarFormatString = ""
        ' Must run after InitializeComponent, because it writes to the designer-created labels,
        ' check boxes and buttons.
        ResetLocalization()
    End Sub

    Public ReadOnly Property FormMDXQuerySource() As FormMDXQuerySource
        Get
            Return mvarFormMDXQuerySource
        End Get
    End Property

    Friend Sub ResetLocalization()
        ' An exception stops the assignments at that point. Captions already set keep their
        ' localized text, and the rest keep their designer text.
        Try
            Me.LabelFind.Text = My.Resources.CubePlayerLocalization.ELEMENT_FIND_WHAT
            Me.LabelReplace.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE_WITH
            Me.chkMatchWord.Text = My.Resources.CubePlayerLocalization.ELEMENT_MATCH_WHOLE_WORD
            Me.chkMatchCase.Text = My.Resources.CubePlayerLocalization.ELEMENT_MATCH_CASE
            Me.ButtonFind.Text = My.Resources.CubePlayerLocalization.ELEMENT_FIND_NEXT
            Me.ButtonReplace.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE
            Me.ButtonReplaceAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE_ALL
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Assigning either box raises TextChanged, and UpdateButtonStatus then writes both boxes back
    ''' to the form. After the last assignment here, the form's FindString therefore becomes
    ''' MyFindText, which is "" when the argument is omitted.
    ''' </summary>
    Friend Sub InitialiseControlState(Optional ByVal MyFindText As String = "")
        txtFind.Text = mvarFormMDXQuerySource.FindString
        txtReplace.Text = mvarFormMDXQuerySource.ReplaceString
        txtFind.Text = MyFindText
    End Sub

    Private Sub txtFind_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFind.DragDrop, txtReplace.DragDrop
        Try


            Dim o As Object
            Dim myStr As String
            ' Uses the format name stored by txtFind_DragOver for this drag.
            o = e.Data.GetData(mvarFormatString)
            myStr = ""
            If o Is Nothing Then Exit Sub
            ' rankingObject is always True, so each branch is just an exact runtime-type test. A
            ' subclass of a listed type does not match and falls to the final Else.
            Dim rankingObject As Boolean = True
            If rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).UniqueName
            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)) Then
                ' Local calculated members and sets contribute their Expression rather than a
                ' unique name.
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).Expression

            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Expression

            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)) Then
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).UniqueName


            ElseIf rankingObject = (o.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction)) Then
                ' Query functions contribute their Syntax text.
                myStr = CType(o, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction).Syntax

            Else
                ' Any other type leaves the target box unchanged.
                Exit Sub
            End If

            ' An empty name or expression also leaves the box unchanged instead of clearing it.
            If myStr = "" Then Exit Sub
            ' sender is whichever box received the drop, and its whole text is replaced. The
            ' assignment raises TextChanged, so the new value also reaches the form through
            ' UpdateButtonStatus.
            CType(sender, TextBox).Text = myStr
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtFind_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtFind.DragOver, txtReplace.DragOver
        Dim formats As String() = e.Data.GetFormats()
        Dim returnStr As String = ""
        mvarFormatString = ""
        ' Only data offering exactly one format is considered. Otherwise the handler returns with
        ' mvarFormatString empty and e.Effect left as it was.
        If formats Is Nothing OrElse formats.Length <> 1 Then Exit Sub

        ' With the single element guaranteed above, the loop just copies that one format name into
        ' returnStr.
        For i As Integer = formats.GetLowerBound(0) To formats.GetUpperBound(0)
            returnStr &= formats(i)
        Next
        mvarFormatString = returnStr

        ' The format name is compared with the full type names of the accepted classes. For
        ' example, data whose only format is the full name of the Level type gets Copy, while any
        ' other format gets None and the drop is refused.
        Select Case returnStr
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).FullName
                e.Effect = DragDropEffects.Copy
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).FullName
                e.Effect = DragDropEffects.Copy
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).FullName
                e.Effect = DragDropEffects.Copy
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).FullName
                e.Effect = DragDropEffects.Copy
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FullName
                e.Effect = DragDropEffects.Copy

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).FullName
                e.Effect = DragDropEffects.Copy

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).FullName
                e.Effect = DragDropEffects.Copy

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).FullName
                e.Effect = DragDropEffects.Copy


            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction).FullName
                e.Effect = DragDropEffects.Copy
            Case Else
                e.Effect = DragDropEffects.None
        End Select
    End Sub

    Private Sub txtFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        UpdateButtonStatus()
    End Sub

    Private Sub txtReplace_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReplace.TextChanged
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Find depends only on the find box, while both replace buttons depend only on the replace
    ''' box. With an empty replace box, no replacement can be started from here.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        ButtonFind.Enabled = (txtFind.Text.Length > 0)
        ButtonReplace.Enabled = (txtReplace.Text.Length > 0)
        ButtonReplaceAll.Enabled = (txtReplace.Text.Length > 0)
        ' Copying both texts to the owning form on every change keeps its FindString and
        ' ReplaceString in step with the dialog.
        If Not (Me.FormMDXQuerySource Is Nothing) Then
            FormMDXQuerySource.FindString = txtFind.Text
            FormMDXQuerySource.ReplaceString = txtReplace.Text
        End If
    End Sub

    Private Sub ButtonFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonFind.Click
        ' FindString will support 'Regex' Syntax 
        If (Me.FormMDXQuerySource Is Nothing) Then Exit Sub

        Try
            Dim mvarFindString As String = txtFind.Text
            If chkMatchWord.Checked Then
                ' \b anchors the pattern at word boundaries for the whole-word option.
                mvarFindString = "\b" & mvarFindString & "\b"
            End If
            ' Only square brackets and parentheses are escaped, so other regex characters keep
            ' their meaning. For example, [Measures].[Sales] becomes \[Measures\].\[Sales\], where
            ' the dot still matches any single character.
            mvarFindString = mvarFindString.Replace("[", "\[")
            mvarFindString = mvarFindString.Replace("(", "\(")
            mvarFindString = mvarFindString.Replace("]", "\]")
            mvarFindString = mvarFindString.Replace(")", "\)")
            Dim MyRegex As System.Text.RegularExpressions.Regex
            If chkMatchCase.Checked Then
                ' Case-sensitive only when Match case is checked; otherwise IgnoreCase is added.
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString)
            Else
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            ' An invalid pattern makes the Regex constructor throw. The exception is caught and
            ' marLastPos keeps its previous value.
            marLastPos = FormMDXQuerySource.Find(MyRegex, marLastPos)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButtonReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonReplace.Click
        If (Me.FormMDXQuerySource Is Nothing) Then Exit Sub
        Try
            Dim mvarFindString As String = txtFind.Text
            If chkMatchWord.Checked Then
                ' Builds the pattern with exactly the same steps as ButtonFind_Click, so Replace
                ' matches what Find would match.
                mvarFindString = "\b" & mvarFindString & "\b"
            End If
            mvarFindString = mvarFindString.Replace("[", "\[")
            mvarFindString = mvarFindString.Replace("(", "\(")
            mvarFindString = mvarFindString.Replace("]", "\]")
            mvarFindString = mvarFindString.Replace(")", "\)")
            Dim MyRegex As System.Text.RegularExpressions.Regex
            If chkMatchCase.Checked Then
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString)
            Else
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            ' Uses and updates marLastPos in the same way as Find, so the next Find or Replace
            ' starts from the position this call returns.
            marLastPos = FormMDXQuerySource.Replace(MyRegex, marLastPos, txtReplace.Text, True)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButtonReplaceAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonReplaceAll.Click
        If (Me.FormMDXQuerySource Is Nothing) Then Exit Sub
        Try
            Dim mvarFindString As String = txtFind.Text
            ' Builds the same pattern as ButtonFind_Click and ButtonReplace_Click.
            If chkMatchWord.Checked Then
                mvarFindString = "\b" & mvarFindString & "\b"
            End If
            mvarFindString = mvarFindString.Replace("[", "\[")
            mvarFindString = mvarFindString.Replace("(", "\(")
            mvarFindString = mvarFindString.Replace("]", "\]")
            mvarFindString = mvarFindString.Replace(")", "\)")
            Dim MyRegex As System.Text.RegularExpressions.Regex
            If chkMatchCase.Checked Then
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString)
            Else
                MyRegex = New System.Text.RegularExpressions.Regex(mvarFindString, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            ' Takes no start position, and the stored position is left unchanged for the next Find
            ' or Replace.
            FormMDXQuerySource.ReplaceAll(MyRegex, txtReplace.Text)
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
