' Inserts the entry chosen in the IntelliSense list into the MDX query editor, with one path for
' the dot key (DoDot) and one for Enter (DoEnter). Both first pass the pending SelectedText to
' zagrade, then either switch the list to measures or dimensions, or pick a text by FunctionMode
' and hand it to PutItDown. The form's buffer holds the prefix typed before the caret, and
' StoJeDesno fills TempTekstDesno with the word part right of the caret; PutItDown reads both, so
' StoJeDesno has to run before it. IsProcessing is set back to False after insertions made through
' PutItDown and ToJeMjera.
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMdxIntelliSense
    Inherits System.Windows.Forms.Form

#Region " Data "



#End Region

#Region " InformationHiding "

    ''' <summary>
    ''' Handles a dot key press on the list: checks the pending selection, then inserts text for the
    ''' current FunctionMode.
    ''' </summary>
    Private Sub DoDot()

        ' With no list row selected there is nothing to insert, so the form is left untouched.
        If (Me.ListViewControl.SelectedItems.Count < 1) Then Exit Sub

        Dim SelectedItemText As String = Me.ListViewControl.SelectedItems(0).Text

        ' The form is hidden while zagrade asks; on No it stays hidden, because the method ends
        ' before Visible is set back.
        Me.Visible = False

        ' On No, the pending SelectedText itself, not the list entry, is inserted with the whole
        ' typed prefix (buffer.Length) as the count, and the method ends.
        Dim zagradeResult As DialogResult = zagrade(Me.SelectedText, MessageBoxButtons.YesNo, False, My.Resources.CubePlayerLocalization.Z00032_CONTINUE)
        If (zagradeResult = DialogResult.No) Then
            Dim spoji As String = ""
            PutItDown(Me.SelectedText, buffer.Length, TempTekstDesno, True)
            Me.SelectedText = ""
            Me.IsProcessing = False
            Exit Sub
        Else
            Me.SelectedText = ""
        End If
        Me.Visible = True


        ' The two fixed entries insert nothing: they delete the typed prefix with Backspace and
        ' reload the list in another mode.
        If (SelectedItemText = "D - DIMENSIONS from cube") Then
            ToJeDimensionsFromCube(True)
            Exit Sub
        End If

        If (SelectedItemText = "M - MEASURES from cube") Then
            ToJeMjeraSkocke(True)
            Exit Sub
        End If

        ' Od cega uzima tekst od kursora; 
        ' To je resenje za mons specialis;
        StoJeDesno()
        ' tekstic and colomnPosition keep the typed prefix before buffer is overwritten with the
        ' chosen entry; a typed "." gives tekstic "." and colomnPosition 1.
        Dim tekstic As String = buffer

        Dim colomnPosition As Integer = buffer.Length

        buffer = Me.ListViewControl.SelectedItems(0).Text

        ' iEmode is False only in MdxFunctions mode and is handed unchanged to InsertString.
        Dim iEmode As Boolean = True

        If (Me.FunctionMode = FunctionMode.MdxFunctions) Then
            iEmode = False
        End If

        ' 1 - MEASURES
        If (Me.FunctionMode = FunctionMode.Measures) Then
            ' ToJeMjera looks up the text that stands behind the displayed measure name.
            ToJeMjera(colomnPosition, iEmode)

        ' 2 - ELEMENTS 
        ElseIf (Me.FunctionMode = FunctionMode.Elements) Then
            ' Row 0, "_fn", is no element: it is not taken.
            If Not TypeOf Me.ListViewControl.SelectedItems(0).Tag Is VezanaLista Then Exit Sub
            Me.lastElement = CType(Me.ListViewControl.SelectedItems(0).Tag, VezanaLista)

            Try
                Dim v As VezanaLista = CType(Me.ListViewControl.SelectedItems(0).Tag, VezanaLista)
                Dim toago As String = ""
                ' On a dot the element's full key is inserted, after ChekStartAndEndBracket;
                ' DoEnter inserts only its last member.
                toago = ChekStartAndEndBracket(v.Kljuè)

                ' When isActivatedOnBack is set, the count passed to InsertString is two more than
                ' the typed prefix.
                If (Me.isActivatedOnBack) Then
                    ' Extra character check;
                    Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(toago, colomnPosition + 2, iEmode)
                Else
                    Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(toago, colomnPosition, iEmode)
                End If

                ' The list is refilled from the chosen element.
                Me.PopulateElements(v)

                If (Not v Is Nothing) Then
                    Me.ItIsDot = True
                End If

            Catch e As Exception
                GarroTix.Orion.Utility.E(e)
            End Try
            Exit Sub

        ' 3 - ELEMENT SELECTION 
        ElseIf (Me.FunctionMode = FunctionMode.ElementSelection) Then
            ' "[" inserts nothing; it only switches TabMain to page 1.
            If (SelectedItemText = "[") Then
                Me.TabMain.SelectedPageIndex = 1
                Exit Sub
            End If
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, colomnPosition, TempTekstDesno, iEmode)

        ' 4 - MDX FUNCTIONS
        ElseIf (Me.FunctionMode = FunctionMode.MdxFunctions) Then

            Dim buflen As String = ""
            Dim stoTo As String = ""
            Dim zaOtpis As String = Me.ListViewControl.SelectedItems(0).Text

            stoTo = ""

            Dim Kopija As String = ""
            Kopija = Me.dajkocku

            ' The text from mojTekst("Enter") is both inserted and kept in buffer.
            buflen = mojTekst("Enter")

            buffer = buflen
            PutItDown(buflen, colomnPosition, TempTekstDesno, iEmode)

        ' 5 - ELEMENT FUNCTIONS
        ElseIf ((Me.FunctionMode = FunctionMode.ElementFunctions) AndAlso (tekstic = ".") AndAlso (colomnPosition = 1)) Then
            ' Only when the typed prefix was exactly "." is 0 passed instead of colomnPosition;
            ' any other ElementFunctions case goes to the Else branch.
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, 0, TempTekstDesno, iEmode)
        Else
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, colomnPosition, TempTekstDesno, iEmode)
        End If

        Me.IsProcessing = False

        Exit Sub

    End Sub

    ''' <summary>
    ''' Handles Enter on the list with the same steps as DoDot, except in Elements mode, where only
    ''' the last member of the key is inserted and IsProcessing is reset.
    ''' </summary>
    Private Sub DoEnter()
        If (Me.ListViewControl.SelectedItems.Count < 1) Then Exit Sub


        Dim SelectedItemText As String = Me.ListViewControl.SelectedItems(0).Text

        Me.Visible = False

        Dim pitanje As DialogResult = zagrade(Me.SelectedText, MessageBoxButtons.YesNo, False, My.Resources.CubePlayerLocalization.Z00032_CONTINUE)

        ' On No, the pending SelectedText is inserted in place of the list entry and the form
        ' stays hidden.
        If pitanje = Windows.Forms.DialogResult.No Then
            Dim kopijica As String = ""
            PutItDown(Me.SelectedText, buffer.Length, TempTekstDesno, True)
            Me.SelectedText = ""
            Me.IsProcessing = False
            Exit Sub
        Else
            Me.SelectedText = ""
        End If


        Me.Visible = True


        If (SelectedItemText = "D - DIMENSIONS from cube") Then
            ToJeDimensionsFromCube(True)
            Exit Sub
        End If


        If (SelectedItemText = "M - MEASURES from cube") Then
            ToJeMjeraSkocke(True)
            Exit Sub
        End If


        ' Od cega uzima tekst od kursora; 
        ' To je resenje za mons specialis;
        StoJeDesno()

        Dim tekstic As String = buffer

        Dim colomnPosition As Integer = buffer.Length

        buffer = Me.ListViewControl.SelectedItems(0).Text

        Dim iEmode As Boolean = True

        If (Me.FunctionMode = FunctionMode.MdxFunctions) Then
            iEmode = False
        End If

        ' 1 - MEASURES
        If (Me.FunctionMode = FunctionMode.Measures) Then
            ToJeMjera(colomnPosition, iEmode)

        ' 2 - ELEMENTS 
        ElseIf (Me.FunctionMode = FunctionMode.Elements) Then
            ' Row 0, "_fn", is no element: it is not taken.
            If Not TypeOf Me.ListViewControl.SelectedItems(0).Tag Is VezanaLista Then Exit Sub
            Me.lastElement = CType(Me.ListViewControl.SelectedItems(0).Tag, VezanaLista)

            Try
                Dim v As VezanaLista = CType(Me.ListViewControl.SelectedItems(0).Tag, VezanaLista)

                Dim toKao As String = v.Kljuè

                ' Splits the key at each "].[" without cutting the brackets off: "[A].[B].[C]"
                ' becomes "[A]", "[B]", "[C]", and "[C]" is inserted.
                toKao = toKao.Replace("].[", "]||€||[")

                Dim toc() As String = Split(toKao, "||€||")
                Dim spoj As String = toc(toc.Length - 1)

                If (Me.isActivatedOnBack) Then
                    ' Extra character check;
                    Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(spoj, colomnPosition + 2, iEmode)
                Else
                    Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(spoj, colomnPosition, iEmode)
                End If

                Me.PopulateElements(v)

                ' Reached only when the insertion and PopulateElements did not throw.
                Me.IsProcessing = False
            Catch e As Exception
                GarroTix.Utility.Ostalo.E(e)
            End Try

            Return

        ' 3 - ELEMENT SELECTION 
        ElseIf (Me.FunctionMode = FunctionMode.ElementSelection) Then
            If (SelectedItemText = "[") Then
                Me.TabMain.SelectedPageIndex = 1
                Exit Sub
            End If
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, colomnPosition, TempTekstDesno, iEmode)

        ' 4 - MDX FUNCTIONS
        ElseIf (Me.FunctionMode = FunctionMode.MdxFunctions) Then

            Dim buflen As String = ""
            Dim stoTo As String = ""
            Dim zaOtpis As String = Me.ListViewControl.SelectedItems(0).Text

            stoTo = ""

            Dim Kopija As String = ""
            Kopija = Me.dajkocku

            buflen = mojTekst("Enter")

            buffer = buflen
            PutItDown(buflen, colomnPosition, TempTekstDesno, iEmode)

        ' 5 - ELEMENT FUNCTIONS
        ElseIf ((Me.FunctionMode = FunctionMode.ElementFunctions) AndAlso (tekstic = ".") AndAlso (colomnPosition = 1) AndAlso (buffer = "[")) Then
            ' Both ElementFunctions branches for a lone typed "." pass 0 as the count.
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, 0, TempTekstDesno, iEmode)
        ElseIf ((Me.FunctionMode = FunctionMode.ElementFunctions) AndAlso (tekstic = ".") AndAlso (colomnPosition = 1)) Then
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, 0, TempTekstDesno, iEmode)
        Else
            PutItDown(Me.ListViewControl.SelectedItems(0).Text, colomnPosition, TempTekstDesno, iEmode)
        End If

        Me.IsProcessing = False
    End Sub

    ''' <summary>
    ''' Inserts StoTo through InsertString, passing a count made of the typed prefix plus the word
    ''' part right of the caret, never more than the caret column.
    ''' </summary>
    Private Sub PutItDown(ByVal StoTo As String, ByVal buflen As Integer, ByVal TempTekstDesno As String, ByVal IsEmode As Boolean)
        Try
            ' The caret is first moved past the word part right of it, so that part is counted as
            ' well.
            If (Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column + TempTekstDesno.Length) < 0 Then
                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column = 0
            Else
                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column + TempTekstDesno.Length
            End If

            buflen = buflen + TempTekstDesno.Length

            ' Example: prefix length 2, TempTekstDesno "asure", caret at 10 gives caret 15 and
            ' count 7; with caret 3 and no text to the right, a count of 5 is cut to 3.
            If (Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column - buflen) < 0 Then
                buflen = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Column
            End If

            Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(StoTo, buflen, IsEmode)

            ' The pending selection is cleared only after a successful insertion.
            Me.SelectedText = ""
        Catch e As Exception
            GarroTix.Utility.Ostalo.E(e)
        End Try

    End Sub

    ''' <summary>
    ''' Fills TempTekstDesno with the letters and digits that directly follow the caret, read from
    ''' the parent form's TekstDesno.
    ''' </summary>
    Private Sub StoJeDesno()
        Dim Temporary As String
        Dim FormHolder As FormMDXQuerySource
        Dim NewScroll As FormMDXQuerySource
        ' The editor's parent form has to be a FormMDXQuerySource, otherwise the cast throws.
        NewScroll = CType(Me.MdxQueryEditor.ParentForm, FormMDXQuerySource)
        FormHolder = CType(NewScroll, FormMDXQuerySource)
        Temporary = FormHolder.TekstDesno
        Me.TempTekstDesno = ""
        ' Stops at the first other character: "Sales] * 2" gives "Sales", and a leading space
        ' gives "".
        For Each elm As Char In Temporary
            If Not Char.IsLetterOrDigit(elm) Then
                Exit Sub
            End If
            Me.TempTekstDesno = Me.TempTekstDesno & elm
        Next elm
    End Sub
    'Meassures are calculated;
    Private Sub ToJeMjera(ByVal buflen As Integer, ByVal iEmode As Boolean)
        Dim Koja As String = ""
        Dim zaOtpis As String = Me.ListViewControl.SelectedItems(0).Text
        ' Names found in measures are looked up there; any other name is read from
        ' calculatedMeasures.
        If Me.measures.ContainsKey(zaOtpis) Then
            ' For measures; 
            Koja = Me.measures(zaOtpis)
        Else
            'For calculated measures
            Koja = Me.calculatedMeasures(zaOtpis)

        End If
        ' The count starts from the typed prefix length the caller passes.
        PutItDown(Koja, buflen, TempTekstDesno, iEmode)
    End Sub

#End Region


#Region " Information Hiding "

    ''' <summary>
    ''' Deletes the typed prefix, if any, and switches the list to measures.
    ''' </summary>
    Private Sub ToJeMjeraSkocke(ByVal UsePatch As Boolean)

        DeleteTypedPrefix(UsePatch)

        ' The mode is changed while IsProcessing is False, and IsProcessing is set to True only
        ' afterwards.
        Me.IsProcessing = False


        Me.FunctionMode = FunctionMode.Measures

        Me.IsProcessing = True
    End Sub
    ''' <summary>
    ''' Deletes the typed prefix, then switches the list to Elements in the same IsProcessing order
    ''' as ToJeMjeraSkocke.
    ''' </summary>
    Private Sub ToJeDimensionsFromCube(ByVal UsePatch As Boolean)
        DeleteTypedPrefix(UsePatch)

        Me.IsProcessing = False

        Me.FunctionMode = FunctionMode.Elements

        Me.IsProcessing = True
    End Sub
    ''' <summary>
    ''' Deletes the typed prefix (buffer.Length characters left of the caret), if any: with UsePatch
    ''' through the Backspace key, else by removing the selection.
    ''' </summary>
    Private Sub DeleteTypedPrefix(ByVal UsePatch As Boolean)
        ' An empty buffer means no prefix was typed, so nothing is selected or deleted.
        Dim len As Integer = buffer.Length
        If (len > 0) Then
            Dim pos2 As Point = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Position
            Dim pos As Point = Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.Caret.Position
            ' Selects from len columns left of the caret up to the caret, on the caret's line:
            ' caret X 12 with buffer "Sal" selects columns 9 to 12.
            pos.X = (pos.X - len)


            Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection(pos, pos2)

            ' Both callers in this class pass True, so the Backspace path is the one taken here.
            If (UsePatch) Then
                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.ExecuteDialogKey(Keys.Back)
            Else
                Me.MdxQueryEditor.ActiveTextAreaControl.TextArea.SelectionManager.RemoveSelectedText()

            End If
        End If
    End Sub
#End Region

End Class ' FormMdxIntelliSense
End Namespace
