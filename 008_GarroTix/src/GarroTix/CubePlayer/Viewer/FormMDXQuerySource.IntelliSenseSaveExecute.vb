' Tracks caret moves in the MDX text editor and decides when to re-check syntax and when to look
' up IntelliSense candidates, then supplies the document's save, execute, preview and message
' helpers. OnCaretPositionChanged splits the caret's line into TekstL (left of the caret) and
' TekstD (right of it), records line and column, and compares the whole text with mvarOldMdx to
' detect edits. After an edit it calls ProvjeriIntellisense, otherwise ProvjeriIntellisenseTiho.
' Both read TekstLijevo, so the split must run first, and both walk left from the caret to collect
' the name being typed. NemojProvjeravati and IntellisenseProvjerio carry state from one caret
' event to the next, while Save, OnSave and Execute pass the editor's MdxCommand to
' mvarQueryEditor and the main form.
Imports Microsoft.VisualBasic
Imports System

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Reflection
Imports System.Resources

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Chart.CurveFittingEnum
Imports C1.Win.C1Excel
Imports WinFlex = C1.Win.C1FlexGrid
Imports Win = System.Windows.Forms

Imports C1.Win.C1Input
Imports C1Text = C1.Win.C1Input


Imports GarroTix.CubePlayer.Viewer
Imports My.Resources
Imports GarroTix.CubePlayer.ABCAnalysis
Imports GarroTix.CubePlayer.Viewer.ucSlider
Imports GarroTix.CubePlayer.Viewer.STUtility
Imports GarroTix.Common.Licensing
Imports GarroTix.CubePlayer.Viewer.CubesPlayerResizeBar
Imports GarroTix.Windows.Forms
Imports GarroTix.Common.Tooltips
Imports GarroTix.CubePlayer.DimensionTree.ucDimensionTree
Imports GarroTix.CubePlayer.Remoting

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.MdxEditorControl

Imports ADOMD = GarroTix.Connectors.MSOlap80.AdomdInterop.Adomd
Imports AdomdCube = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
Imports System.Xml.XPath


Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMDXQuerySource
    Inherits GarroTix.DockingManager.DockContent
    Implements Utility.Documents.ISavableDocument

    'TekstLijevo i Desno je čisto da se selekcija mdx programom može selektovati i imati pristup na dijelove teksta sa lijeve i desne strane kurzora

    Private Sub OnCaretPositionChanged(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)
        ' Both guards leave the handler at once. The type test compares exact types, so only a
        ' sender whose runtime type is Caret itself gets through, not a subclass of it.
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ICSharpCode.TextEditor.Caret) Then Exit Sub

        Dim caret As ICSharpCode.TextEditor.Caret = CType(MySender, ICSharpCode.TextEditor.Caret)

        ' Keeps the offset from the previous event before storing the new one, so the pair always
        ' describes the last move.
        Me.TrenutniOffsetOld = Me.TrenutniCuretOffset
        Me.TrenutniCuretOffset = caret.Offset

        Dim mPreviousWordAllowed As Boolean = Me.IsCursorInBracket
        Dim nemojIspitati As Boolean = False


        Dim mPWord As Boolean = False
        Dim textChanged As Boolean = False

        ' Cleared on every event; the branches below set it to True again whenever they stop
        ' IntelliSense or run a lookup.
        Me.NemojProvjeravati = False


        Dim texti As String
        Dim TekstDesnoPom As String

        ' A move to another line sets nemojIspitati, which later forces a reset and a fresh lookup
        ' even when the column stayed the same. Both branches split the line in the same way.
        ' Example: the line "SELECT [Measures]" with the caret at column 8 gives TekstL "SELECT ["
        ' and TekstD "Measures]".
        If caret.Line <> Me.caretLine Then
            nemojIspitati = True
            Me.caretLine = caret.Line
            Dim kolona As Integer = caret.Column
            Dim sviTekst As String = Me.MdxQueryEditor.CurrentLine(Me.caretLine)

            ' Substring needs caret.Column to be no greater than the line length. A larger column
            ' throws here, before the Try further down is entered.
            Dim lijeviTekst As String = sviTekst.Substring(0, caret.Column)
            Dim desniTekst As String = sviTekst.Substring(caret.Column, sviTekst.Length - caret.Column)
            TekstDesnoPom = ""

            TrenutnaL = caret.Line
            ' mPWord marks a column change. On the same line it is the only thing that triggers a
            ' new lookup.
            If Me.TrenutnaC <> caret.Column Then mPWord = True
            Me.TrenutnaC = caret.Column
            TekstL = lijeviTekst
            TekstD = desniTekst
        Else
            Me.caretLine = caret.Line
            Dim kolona As Integer = caret.Column
            Dim sviTekst As String = Me.MdxQueryEditor.CurrentLine(Me.caretLine)

            Dim lijeviTekst As String = sviTekst.Substring(0, caret.Column)
            Dim desniTekst As String = sviTekst.Substring(caret.Column, sviTekst.Length - caret.Column)

            TrenutnaL = caret.Line
            If Me.TrenutnaC <> caret.Column Then mPWord = True
            Me.TrenutnaC = caret.Column
            TekstL = lijeviTekst
            TekstD = desniTekst

            TekstDesnoPom = ""

        End If


        texti = TekstL
        texti = texti.Trim

        If texti.StartsWith("--") = True Or texti.StartsWith("/*") = True Then
            NemojProvjeravati = True
            Me.IntellisenseProvjerio = False

            Me.ResetBufereStopIntelisense()
        Else

            ' The first event only seeds mvarOldMdx, so it never counts as a text change.
            If mvarOldMdx Is Nothing Then mvarOldMdx = MdxQueryEditor.Text

            ' A real edit is remembered in textChanged, which later picks the visible lookup over
            ' the silent one. Syntax is checked only while the main form's auto-check button is
            ' pressed.
            If MdxQueryEditor.Text.Equals(mvarOldMdx) = False Then

                textChanged = True
                mvarOldMdx = MdxQueryEditor.Text

                If FormMain.MainForm.RTBAutoCheckSyntax.Pressed Then CheckSyntax(False)

            Else
                'nije doslo do promjene teksta
                If Me.MdxQueryEditor.Text.Contains(Me.BatchJobSeparator) Then
                    If TrenutniOffsetLow <= TrenutniOffset AndAlso TrenutniOffset <= TrenutniOffsetHigh Then
                        'nista jer smo pozicionirani unutar selektovanog bloka
                    Else
                        'sada radimo unutar blokova koji nisu u ovom fokusiranom bloku - mozemo uraditi samo check cijele strukture
                        If FormMain.MainForm.RTBAutoCheckSyntax.Pressed Then CheckSyntax(False)
                    End If
                End If
            End If

            Try
                ' IntellisenseProvjerio works as a one-event skip. When it is already True, this
                ' event does no lookup and only clears it.
                If Not Me.IntellisenseProvjerio Then
                    ' After a line change the buffers are reset and the popup is moved to the
                    ' caret's screen position before the lookup, so any list appears at the new
                    ' place.
                    If nemojIspitati Then
                        Me.ResetBufereStopIntelisense()


                        Me.IntelliSenseForm.point = Me.MdxQueryEditor.ActiveTextAreaControl.Caret.ScreenPosition

                        If textChanged Then
                            ProvjeriIntellisense()
                        Else
                            ProvjeriIntellisenseTiho()
                        End If

                        Me.NemojProvjeravati = True

                        Me.IntellisenseProvjerio = False
                    Else
                        If mPWord Then
                            ' When the column moved and ItIsDot is set, the flag is consumed and
                            ' only the popup position follows the caret. That move causes no reset
                            ' and no lookup.
                            If Me.IntelliSenseForm.ItIsDot Then
                                Me.IntelliSenseForm.ItIsDot = False
                                Me.IntelliSenseForm.point = Me.MdxQueryEditor.ActiveTextAreaControl.Caret.ScreenPosition
                            Else
                                Me.ResetBufereStopIntelisense()
                                Me.IntelliSenseForm.point = Me.MdxQueryEditor.ActiveTextAreaControl.Caret.ScreenPosition

                                If textChanged Then
                                    ProvjeriIntellisense()
                                Else
                                    ProvjeriIntellisenseTiho()
                                End If
                            End If

                            Me.NemojProvjeravati = True
                            Me.IntellisenseProvjerio = False
                        End If
                    End If
                Else
                    Me.IntellisenseProvjerio = False
                End If

            Catch ex As System.Exception
                ' Any failure in the lookups is reported, and the IntelliSense state is reset so
                ' the user can go on editing.
                MessageBox.Show("Error while checking Carret in same or Different position" & Chr(13) & Chr(10) & "Select OK to continue to work", "CubePlayer - OnCaretPositionChanged", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.ResetBufereStopIntelisense()
            End Try

        End If

    End Sub




#Region "Intellisense--------------------------------------------------------------------------------------------"

    ''' <summary>
    ''' Checking Textbufer putting bool
    ''' Default False
    ''' </summary>
    Private Property PostaviNemojprovjeravati() As Boolean
        Get
            Return Me.NemojProvjeravati
        End Get
        Set(ByVal Value As Boolean)
            Me.NemojProvjeravati = Value
        End Set
    End Property


    '''
    ''' To provide IntelliSense of Measures
    '''
    Private Sub ProvjeriIntellisense()

        ' Works from TekstLijevo as set by OnCaretPositionChanged. It gathers the name left of the
        ' caret and tries, in order, the function lists, the [Measures] shortcut, measures,
        ' calculated measures and dimension elements. A hit keeps the popup; a miss resets it.
        Dim currentCharacter As Char = Me.MdxQueryEditor.CurrentCharacter
        Dim textBuffer As String = ""


        Dim brojac As Integer = 0
        Dim found As Boolean = False
        Dim strukturaPuna As Boolean
        Dim baratioZaTackom As Boolean = False

        Dim zaElement As Boolean = False
        Dim zaVitice As Boolean = False
        Dim zaZarez As Boolean = False
        Dim zaElementZagrada As Boolean = False

        Dim brojacStruktura As Integer = 0

        ' Comparing a Char with Nothing tests for the default character ChrW(0), so the method
        ' stops when the editor reports no current character.
        If Me.MdxQueryEditor.CurrentCharacter = Nothing Then Exit Sub
        Try

            'look for dimension and function and element
            If IsCursorInBracket Then
                'stop intelisense
                Me.ResetBufereStopIntelisense()
                Exit Sub
            End If


            ' With intelEnabled off, the Else branch at the end only empties both buffers and
            ' clears IsProcessing.
            If Me.intelEnabled Then
                ' ProvjeriUglateBool returns True for an unclosed [ left of the caret. That case
                ' skips the name scan and goes to the bracket branch further down.
                If Not ProvjeriUglateBool(Me.TekstLijevo) Then
                    'u slucaju da nismo naisli na ] onda se ovdje trebamo vratiti
                    If Not Me.TekstLijevo = "" Then

                        ' The last typed character chooses the case. A dot asks PostaviElementF
                        ' for members right away. A space, ), } or comma leaves the method at
                        ' once, with no lookup and no reset of the buffers.
                        Dim strukture As String = Me.TekstLijevo(Me.TekstLijevo.Length - 1)
                        If strukture = "." Then
                            found = PostaviElementF(strukture)
                            Exit Sub
                        ElseIf strukture = " " Then
                            'stop intelisense
                            zaElement = True
                            Exit Sub
                        ElseIf strukture = ")" Then
                            zaElementZagrada = True
                            Exit Sub
                        ElseIf strukture = "}" Then
                            zaVitice = True
                            Exit Sub
                        ElseIf strukture = "," Then
                            zaZarez = True
                            Exit Sub

                        End If

                        ' Names not ending in ] are collected right to left up to the first dot,
                        ' space, ), } or comma, so the buffer is built in reverse. Example:
                        ' "SELECT [Measures].Sal" gathers "laS", stops at the dot with
                        ' baratioZaTackom True, and ZrcalniString below is given "laS".
                        If Me.TekstLijevo(Me.TekstLijevo.Length - 1) <> "]" Then
                            'slucaj row]. , slucaj pocetka imena dimenzije ili mjere ili imena kalkulirane mjere
                            For brojac = Me.TekstLijevo.Length - 1 To 0 Step -1
                                If Me.TekstLijevo(brojac) = "." Then
                                    baratioZaTackom = True
                                    If brojac = Me.TekstLijevo.Length - 1 Then
                                        found = PostaviElementF(textBuffer)

                                        Exit Sub
                                    Else
                                        Exit For
                                    End If
                                ElseIf Me.TekstLijevo(brojac) = " " Then
                                    'stop intelisense
                                    zaElement = True
                                    Exit For
                                ElseIf Me.TekstLijevo(brojac) = ")" Then
                                    zaElementZagrada = True
                                    Exit For
                                ElseIf Me.TekstLijevo(brojac) = "}" Then
                                    zaVitice = True
                                    Exit For
                                ElseIf Me.TekstLijevo(brojac) = "," Then
                                    zaZarez = True
                                    Exit For
                                Else
                                    textBuffer &= Me.TekstLijevo(brojac)
                                End If
                            Next
                        Else
                            'slucaj [
                            For brojac = Me.TekstLijevo.Length - 1 To 0 Step -1
                                If Me.TekstLijevo(brojac) = "[" Then
                                    textBuffer &= "["
                                    strukturaPuna = True
                                    If brojac - 1 >= 0 AndAlso Me.TekstLijevo(brojac - 1) = "." AndAlso brojac - 2 >= 0 AndAlso Me.TekstLijevo(brojac - 2) = "]" Then
                                        'vjerovatno .[]
                                        brojacStruktura += 1
                                    Else
                                        Exit For
                                    End If
                                Else
                                    textBuffer &= Me.TekstLijevo(brojac)
                                End If
                            Next

                        End If

                        textBuffer = Me.ZrcalniString(textBuffer)


                        ' An empty name closes the popup and ends the lookup.
                        If String.IsNullOrEmpty(textBuffer) Then
                            Me.ResetBufereStopIntelisense()
                            Exit Sub
                        Else

                            ' After a dot, the text is first matched against the elementF list. An
                            ' exact [Measures], in any case, then replaces that result with the
                            ' measure list. Otherwise measures and calculated measures are tried
                            ' only when the list had no match.
                            If baratioZaTackom Then
                                found = TraziKrozListu(textBuffer, "elementF")

                                If textBuffer.ToUpper = "[Measures]".ToUpper Then
                                    found = SamoMEASURE(textBuffer)
                                ElseIf Not found Then
                                    found = TraziKrozMjere(textBuffer)
                                    If Not found Then
                                        found = TraziKrozKalkuliraneMjere(textBuffer)
                                    End If
                                End If


                            Else
                                'nije bilo tanke zato sto je korisnik stao nakon forme [nesto iza]
                                If textBuffer(textBuffer.Length - 1) = "]" Then
                                    ' A name ending in ] is a complete part. After [Measures],
                                    ' measures and calculated measures, FindElement is asked for a
                                    ' dimension element, which is listed through PopulateElements;
                                    ' only a non-Nothing element counts as found. Errors inside
                                    ' this Try are swallowed, and found keeps its last value.
                                    Try
                                        'nadjen je kraj
                                        If textBuffer.ToUpper = "[Measures]".ToUpper Then
                                            found = SamoMEASURE(textBuffer)
                                        ElseIf Not found Then
                                            found = TraziKrozMjere(textBuffer)
                                            If Not found Then
                                                found = TraziKrozKalkuliraneMjere(textBuffer)
                                                If Not found Then
                                                    If brojacStruktura >= 0 Then
                                                        ' uslov da postoje strukture koje su potpune [za sada dimenzije]
                                                        Me.IntelliSenseForm.FunctionMode = FunctionMode.Elements
                                                        Me.IntelliSenseForm.lastElement = Me.IntelliSenseForm.sveDimenzije.FindElement(Me.IntelliSenseForm.sveDimenzije, textBuffer)
                                                        Me.IntelliSenseForm.PopulateElements(Me.IntelliSenseForm.lastElement)
                                                        If Not Me.IntelliSenseForm.lastElement Is Nothing Then
                                                            found = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                Else
                                    'Potrebna intellisens cijele forme


                                    found = TraziKrozListu(textBuffer, "mdxF")

                                    ' A bare word with no dot and no closing bracket is looked up
                                    ' as an MDX function first and as an element function second.
                                    If Not found Then
                                        found = TraziKrozListu(textBuffer, "elementF")
                                    End If

                                    If Not found Then       ' provjeravaj mjere samo ako nisi nasao dimenzije

                                        ' Measure names are tried in three spellings. Example:
                                        ' "Measures.Sales" is rebuilt as "[Measures].Sales",
                                        ' because Substring(9) drops the nine characters of
                                        ' "MEASURES.". A plain "Sal" is wrapped as
                                        ' "[Measures].[Sal]".
                                        If textBuffer.ToUpper.StartsWith("[MEASURES].") Then
                                            found = SamoMEASURE(textBuffer)
                                        ElseIf textBuffer.ToUpper.StartsWith("MEASURES.") Then
                                            Dim textBufferNew As String = "[Measures]." & textBuffer.Substring(9, textBuffer.Length - 9)
                                            found = SamoMEASURE(textBufferNew)
                                        Else
                                            If Not found Then
                                                found = TraziKrozMjere("[Measures].[" & textBuffer & "]")
                                                If found Then
                                                    ' On a hit through the wrapped name,
                                                    ' BufferAndBackBufferIspravi is given the word as
                                                    ' typed, not the wrapped form.
                                                    Me.BufferAndBackBufferIspravi(textBuffer)
                                                End If
                                            End If

                                            If Not found Then
                                                found = TraziKrozKalkuliraneMjere("[Measures].[" & textBuffer & "]")
                                                If found Then
                                                    Me.BufferAndBackBufferIspravi(textBuffer)
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                Else
                    'uglata zagrada
                    If Me.IntelliSenseForm.IsProcessing Then
                        Me.ResetBufereStopIntelisense()
                    Else
                        Me.IntelliSenseForm.TextBackBuffer = ""
                        Me.IntelliSenseForm.TextBuffer = ""
                    End If
                    Exit Sub
                End If


                ' Every path that reaches this point without a match closes the popup.
                If Not found Then
                    Me.ResetBufereStopIntelisense()
                    Exit Sub
                End If
            Else
                'opcije
                'ne trazi Intellisense
                Me.IntelliSenseForm.TextBuffer = ""
                Me.IntelliSenseForm.TextBackBuffer = ""
                Me.IntelliSenseForm.IsProcessing = False
            End If

        Catch ex As System.Exception
            MessageBox.Show("Error while selecting on carret Change Row" & Chr(13) & Chr(10) & "Click OK to continue to work.", "CubePlayer - ProvjeriIntellisense", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.ResetBufereStopIntelisense()
        End Try
    End Sub

    ''' <summary>
    ''' Procedure for populattion of  intellisense list. But silently dude it didn't show up.
    ''' Otherwise the same as the procedure above
    ''' </summary>
    Private Sub ProvjeriIntellisenseTiho()
        ' Silent counterpart of ProvjeriIntellisense, using the Tiho lookups. It has no
        ' IsCursorInBracket check and no last-character cases. A name is collected only when
        ' TekstLijevo ends in ]; any other text leaves textBuffer empty when it is passed to
        ' ZrcalniString.
        Dim textBuffer As String
        Dim currentCharacter As Char = Me.MdxQueryEditor.CurrentCharacter

        textBuffer = ""
        Dim brojac As Integer = 0
        Dim found As Boolean = False
        Dim strukturaPuna As Boolean

        Dim baratioZaTackom As Boolean = False

        Dim zaZagradu As Boolean = False
        Dim zaVitice As Boolean = False
        Dim zaZarez As Boolean = False
        Dim zaElementZagrada As Boolean = False

        Dim brojacStruktura As Integer = 0

        If Me.MdxQueryEditor.CurrentCharacter = Nothing Then Exit Sub

        Try


            If Me.intelEnabled Then


                If Not ProvjeriUglateBool(Me.TekstLijevo) Then

                    If Not Me.TekstLijevo = "" Then
                        If Me.TekstLijevo(Me.TekstLijevo.Length - 1) = "]" Then

                            ' Same backward scan as in the visible method, so "[Time].[2004]"
                            ' again collects the whole text, with one joint counted.
                            For brojac = Me.TekstLijevo.Length - 1 To 0 Step -1
                                If Me.TekstLijevo(brojac) = "[" Then
                                    textBuffer &= "["
                                    strukturaPuna = True
                                    If brojac - 1 >= 0 AndAlso Me.TekstLijevo(brojac - 1) = "." AndAlso brojac - 2 >= 0 AndAlso Me.TekstLijevo(brojac - 2) = "]" Then
                                        'vjerovatno .[]
                                        brojacStruktura += 1
                                    Else
                                        Exit For
                                    End If
                                Else
                                    textBuffer &= Me.TekstLijevo(brojac)
                                End If
                            Next

                        End If

                        textBuffer = Me.ZrcalniString(textBuffer)

                        If String.IsNullOrEmpty(textBuffer) Then
                            Me.ResetBufereStopIntelisense()
                            Exit Sub
                        Else

                            If baratioZaTackom Then
                                found = Me.TraziKrozListuTiho(textBuffer, "elementF")

                                If textBuffer.ToUpper = "[Measures]".ToUpper Then
                                    found = Me.SamoMEASURETiho(textBuffer)
                                ElseIf Not found Then
                                    found = TraziKrozMjereTiho(textBuffer)
                                    If Not found Then
                                        found = TraziKrozKalkuliraneMjereTiho(textBuffer)
                                    End If
                                End If


                            Else
                                'nije bilo tanke zato sto je korisnik stao nakon forme [nesto iza]
                                If textBuffer(textBuffer.Length - 1) = "]" Then
                                    ' Failures in this block are swallowed, and found keeps its
                                    ' last value.
                                    Try
                                        'nadjen je kraj

                                        If textBuffer.ToUpper = "[Measures]".ToUpper Then
                                            found = Me.SamoMEASURETiho(textBuffer)
                                        ElseIf Not found Then
                                            found = TraziKrozMjereTiho(textBuffer)
                                            If Not found Then
                                                found = TraziKrozKalkuliraneMjereTiho(textBuffer)
                                                If Not found Then
                                                    If brojacStruktura >= 0 Then
                                                        ' uslov da postoje strukture koje su potpune [za sada dimenzije]
                                                        Me.IntelliSenseForm.FunctionMode = FunctionMode.Elements
                                                        Me.IntelliSenseForm.lastElement = Me.IntelliSenseForm.sveDimenzije.FindElement(Me.IntelliSenseForm.sveDimenzije, textBuffer)
                                                        Me.IntelliSenseForm.PopulateElements(Me.IntelliSenseForm.lastElement)
                                                        If Not Me.IntelliSenseForm.lastElement Is Nothing Then
                                                            found = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If
                                    Catch ex As System.Exception
                                    End Try
                                Else
                                    ' Without a closing ], only the mdxF and elementF lists are
                                    ' searched. Unlike the visible method, no measure spelling is
                                    ' tried here.
                                    found = Me.TraziKrozListuTiho(textBuffer, "mdxF")

                                    If Not found Then
                                        found = Me.TraziKrozListuTiho(textBuffer, "elementF")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    'uglata zagrada
                    If Me.IntelliSenseForm.IsProcessing Then
                        ' Handles an unclosed [ as the visible method does: an active popup is
                        ' stopped, and an idle one only has its buffers emptied.
                        Me.ResetBufereStopIntelisense()
                    Else
                        Me.IntelliSenseForm.TextBackBuffer = ""
                        Me.IntelliSenseForm.TextBuffer = ""
                    End If
                    Exit Sub
                End If

                If Not found Then
                    Me.ResetBufereStopIntelisense()
                    Exit Sub
                End If
            Else
                'opcije

                'ne trazi Intellisense
                Me.IntelliSenseForm.TextBuffer = ""
                Me.IntelliSenseForm.TextBackBuffer = ""
                Me.IntelliSenseForm.IsProcessing = False

            End If
        Catch ex As System.Exception
            MessageBox.Show("Error while selecting on carret Change Row" & Chr(13) & Chr(10) & "Click OK to continue to work.", "CubePlayer - ProvjeriIntellisense", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.ResetBufereStopIntelisense()
        End Try
    End Sub

    ''' <summary>
    ''' Checking text for uneven brackets number
    ''' </summary>
    ''' <param name="TekstLijevo">String</param>
    ''' <returns>Boolean</returns>
    Private Function ProvjeriUglateBool(ByVal TekstLijevo As String) As Boolean
        ' Decides whether the caret sits after an unclosed [ by finding the nearest bracket to its
        ' left.
        Dim znakBuffer As Char
        Dim brojac As Integer
        Dim jeLiUglata As Boolean = False

        Dim Buffer As String
        ' Escaped "]]" and the "].[" joints are masked first, so neither counts as a bracket.
        ' Example: "[Time].[20" becomes "[Time€€20", the nearest bracket is the [ at the start,
        ' and the result is True. "[Time]" gives False, and an empty string gives False because
        ' the loop never runs.
        Buffer = TekstLijevo.Replace("]]", "||")
        Buffer = Buffer.Replace("].[", "€€")

        For brojac = Buffer.Length - 1 To 0 Step -1
            znakBuffer = Buffer(brojac)
            If znakBuffer = "]" Then
                Exit For
            ElseIf znakBuffer = "[" Then
                jeLiUglata = True
                Exit For
            End If
        Next
        Return jeLiUglata
    End Function

    ''' <summary>
    ''' Provides information of what is first sign on left of cursor when text add
    ''' Is it [ or .[ 
    ''' </summary>
    ''' <param name="TekstLijevo">String</param>
    ''' <returns>string</returns>
    Private Function KojiJePrviZnak(ByVal TekstLijevo As String) As String
        Dim znakBuffer As Char
        Dim brojac As Integer
        Dim textBuffer As String = ""

        Dim jeLiUglata As Boolean = False
        Dim jeLiPrvoZatvorena As Boolean = True

        Dim jeLiPrvoOtvorena As Boolean = False
        Dim jeLiPrvoTacka As Boolean = False

        Dim replaceBuffer As String

        ' Masks escaped "]]" and "].[" joints in the same way as ProvjeriUglateBool.
        replaceBuffer = TekstLijevo.Replace("]]", "||")
        replaceBuffer = replaceBuffer.Replace("].[", "€€")

        ' Reading the last character needs a non-empty argument. An empty string throws
        ' IndexOutOfRangeException here.
        znakBuffer = replaceBuffer(replaceBuffer.Length - 1)

        ' The scan stops at the nearest ], [ or dot and sets the matching flag.
        For brojac = replaceBuffer.Length - 1 To 0 Step -1
            znakBuffer = replaceBuffer(brojac)
            If znakBuffer = "]" Then
                jeLiPrvoZatvorena = True
                Exit For
            ElseIf znakBuffer = "[" Then
                jeLiPrvoOtvorena = True
                Exit For
            ElseIf znakBuffer = "." Then
                jeLiPrvoTacka = True
                Exit For
            End If
        Next

        Dim dotStructures() As String = Split(replaceBuffer, "].[")
        If dotStructures.Length > 1 Then jeLiPrvoZatvorena = True
        Return textBuffer
    End Function

#End Region

#Region "Caret Change events for Intelisense"

    Private Property JeLiIntellisenseProvjerio() As Boolean
        Get
            Return Me.IntellisenseProvjerio
        End Get
        Set(ByVal Value As Boolean)
            Me.IntellisenseProvjerio = Value
        End Set
    End Property

    ''' <summary>
    ''' TekstLijevo and TekstDesno expose the caret split made in OnCaretPositionChanged. A value
    ''' set from outside lasts until the next caret event overwrites it.
    ''' </summary>
    Public Property TekstLijevo() As String
        Get
            Return Me.TekstL
        End Get
        Set(ByVal Value As String)
            Me.TekstL = Value
        End Set
    End Property

    Public Property TekstDesno() As String
        Get
            Return Me.TekstD
        End Get
        Set(ByVal Value As String)
            Me.TekstD = Value
        End Set
    End Property

    ''' <summary>
    ''' Line and column of the caret as last stored by OnCaretPositionChanged.
    ''' </summary>
    Public Property TrenutnaLinija() As Integer
        Get
            Return Me.TrenutnaL
        End Get
        Set(ByVal Value As Integer)
            Me.TrenutnaL = Value
        End Set
    End Property

    Public Property TrenutnaKolona() As Integer
        Get
            Return Me.TrenutnaC
        End Get
        Set(ByVal Value As Integer)
            Me.TrenutnaC = Value
        End Set
    End Property

#End Region

    Private Sub OnCaretModeChanged(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Every content change checks syntax, whether or not the auto-check button is pressed.
    ''' </summary>
    Private Sub OnTextContentChanged(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)
        CheckSyntax(False)
    End Sub

    ''' <summary>
    ''' Reading returns the editor's current command; assigning a value always throws.
    ''' </summary>
    Public Property MultidimensionalExpression() As String Implements Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            Return Me.MdxQueryEditor.MdxCommand
        End Get
        Set(ByVal value As String)
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    ''' <summary>
    ''' The query editor this form edits.
    ''' </summary>
    Public ReadOnly Property QueryEditor() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
        Get
            Return Me.mvarQueryEditor
        End Get
    End Property

    ''' <summary>
    ''' LastTab is only stored here and returned unchanged.
    ''' </summary>
    Public Property LastTab() As String Implements Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

    ''' <summary>
    ''' ServerName, DatabaseName and CubeName are read straight from mvarQueryEditor, so that field
    ''' must be set before they are used.
    ''' </summary>
    Public ReadOnly Property ServerName() As String Implements Utility.Documents.ISavableDocument.ServerName
        Get
            Return Me.mvarQueryEditor.ServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements Utility.Documents.ISavableDocument.DatabaseName
        Get
            Return Me.mvarQueryEditor.DatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements Utility.Documents.ISavableDocument.CubeName
        Get
            Return Me.mvarQueryEditor.CubeName
        End Get
    End Property

    ''' <summary>
    ''' Writes the edited MDX back into the query editor this form edits.
    ''' </summary>
    Public Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements Utility.Documents.ISavableDocument.OnSave
        ' Without a query editor, saving does nothing. Otherwise the stored command is overwritten
        ' with the editor's text.
        If Me.mvarQueryEditor Is Nothing Then Exit Sub
        Me.mvarQueryEditor.MdxCommand = Me.MdxQueryEditor.MdxCommand
    End Sub

    ''' <summary>
    ''' DocumentType values not listed do nothing and return False. Listed types return True once
    ''' their save has been started.
    ''' </summary>
    Public Function Save(ByVal type As Utility.Management.DocumentType) As Boolean Implements Utility.Documents.ISavableDocument.Save
        ' MDox writes the text back through OnSave, and MDynamicDoc goes to
        ' OnSaveAsDynamicDocument. RDLX_Table is handed to the main form together with this form
        ' and the type.
        Select Case type
            Case Utility.Management.DocumentType.MDox
                OnSave(Nothing, New System.EventArgs)
                Return True
            Case Utility.Management.DocumentType.MDynamicDoc
                OnSaveAsDynamicDocument()
                Return True

            Case Utility.Management.DocumentType.RDLX_Table
                FormMain.MainForm.Save(Me, type)
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Runs MyMdx, or the editor's text when it is Nothing, in a results window of its own through
    ''' the query editor this form edits. A given MDX runs once; the editor keeps its own command.
    ''' </summary>
    Friend Sub Execute(ByVal MyMdx As String)
        If Me.mvarQueryEditor Is Nothing Then Exit Sub
        If MyMdx Is Nothing Then
            ' With no argument, the editor's text becomes the stored command for good, as in
            ' OnSave, before it runs.
            Me.mvarQueryEditor.MdxCommand = Me.MdxQueryEditor.MdxCommand
            FormMain.MainForm.RunItem(Me.mvarQueryEditor)
        Else
            ' The stored command is set aside and put back in Finally, so it is restored even when
            ' RunItem throws.
            Dim MyOwnCommand As String = Me.mvarQueryEditor.MdxCommand
            Me.mvarQueryEditor.MdxCommand = MyMdx
            Try
                FormMain.MainForm.RunItem(Me.mvarQueryEditor)
            Finally
                Me.mvarQueryEditor.MdxCommand = MyOwnCommand
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Previews the selected set by asking the cube for 20 of its members and showing their
    ''' captions in the editor's tooltip. getOnlyCaptions picks the first 20 (head) instead of the
    ''' default last 20 (tail).
    ''' </summary>
    Public Sub ExecuteSelectedMdxFragment(Optional ByVal getOnlyCaptions As Boolean = False)
        Dim SelectedMDX As String = Me.MdxQueryEditor.SelectedText
        Dim contextInfoList As String = Nothing
        ' With no selection the cursor is left alone and the tooltip gets Nothing. A selection
        ' made only of spaces also ends with Nothing.
        If Not SelectedMDX Is Nothing Then
            Dim selectedMDX2 As String = SelectedMDX.Trim
            Dim mvarCube As AdomdCube
            Dim elements As List(Of IBaseOlapElement)
            Dim MDXStatement As String
            Me.Cursor = Cursors.WaitCursor

            If selectedMDX2.Length > 0 Then
                Try
                    mvarCube = mvarQueryEditor.Cube
                    elements = Nothing

                    If getOnlyCaptions Then
                        ' Doubled braces in the format give literal braces, which turn the
                        ' selection into a set. Example: selection "[Time].Children" on cube
                        ' "Sales" gives "select head({[Time].Children}, 20) on axis(0) from
                        ' [Sales]".
                        MDXStatement = String.Format("select head({{{0}}}, 20) on axis(0) from [{1}]", selectedMDX2, mvarCube.Name)
                    Else
                        MDXStatement = String.Format("select tail({{{0}}}, 20) on axis(0) from [{1}]", selectedMDX2, mvarCube.Name)
                    End If

                    elements = mvarCube.GetMembers(MDXStatement, 0)

                    If Not elements Is Nothing Then
                        Dim el As IBaseOlapElement

                        ' Each caption is cut to at most 100 characters and ended with vbCrLf.
                        For Each el In elements
                            If el.Caption.Length > 100 Then
                                contextInfoList &= String.Format("{0}{1}", el.Caption.Substring(0, 100), vbCrLf)
                            Else
                                contextInfoList &= String.Format("{0}{1}", el.Caption, vbCrLf)
                            End If
                        Next

                        If Not contextInfoList Is Nothing Then
                            If getOnlyCaptions Then
                                ' Substring drops the last two characters, the trailing vbCrLf,
                                ' before the list is framed by the close hint and the title line.
                                contextInfoList = String.Format("X  <--  Click to close{0} {0} {0}First 20 elements{0}----------------------------------{0}{1}{0}-------------------------------------{0}", vbCrLf, contextInfoList.Substring(0, contextInfoList.Length - 2))
                            Else
                                contextInfoList = String.Format("X  <--  Click to close{0} {0} {0}Last 20 elements{0}----------------------------------{0}{1}{0}-------------------------------------{0}", vbCrLf, contextInfoList.Substring(0, contextInfoList.Length - 2))
                            End If
                        End If
                    End If
                Catch ex As System.Exception
                    ' A failed query is passed to Utility.Ostalo.E, and the tooltip shows whatever
                    ' text was built before the failure.
                    Utility.Ostalo.E(ex)
                End Try
            End If
            Me.Cursor = Cursors.Default
        End If
        ' The tooltip is shown on every call, with Nothing when no member text was built.
        Me.MdxQueryEditor.ShowToolTip(contextInfoList)

    End Sub


    Public Sub EmptyMDX()
        Dim tekst As String = ""

        ' The warning joins two localized texts with an empty line between them.
        tekst = CubePlayerLocalization.Z00033_SELECTED_MDX_EMPTY & vbCrLf
        tekst = tekst & vbCrLf
        tekst = tekst & CubePlayerLocalization.Z00033_SELECTED_MDX_EMPTY1

        MessageBox.Show(tekst, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Shows the given server, database and cube next to those of mvarQueryEditor and returns the
    ''' Yes or No chosen in the prompt, so mvarQueryEditor must be set.
    ''' </summary>
    Public Function ServerDBCube(ByVal Mserver As String, ByVal MDB As String, ByVal Mcube As String) As DialogResult
        Dim poruka As String


        poruka = CubePlayerLocalization.Z00033_SERVER_DB_C_DOES_NOT_MATCH & " " & CubePlayerLocalization.ELEMENT_SERVER_NAME & "." & CubePlayerLocalization.ELEMENT_DATABASE_NAME & "." & CubePlayerLocalization.ELEMENT_CUBE_NAME & vbCrLf
        poruka = poruka & " " & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_SERVER_NAME & vbCrLf & "        " & Mserver & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_DATABASE_NAME & vbCrLf & "        " & MDB & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_CUBE_NAME & vbCrLf & "        " & Mcube & vbCrLf
        poruka = poruka & " " & vbCrLf
        poruka = poruka & CubePlayerLocalization.Z00033_SERVER_DB_C_DOES_NOT_MATCH1 & vbCrLf
        poruka = poruka & " " & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_SERVER_NAME & vbCrLf & "        " & Me.mvarQueryEditor.ServerName & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_DATABASE_NAME & vbCrLf & "        " & Me.mvarQueryEditor.DatabaseName & vbCrLf
        poruka = poruka & CubePlayerLocalization.ELEMENT_CUBE_NAME & vbCrLf & "        " & Me.mvarQueryEditor.CubeName & vbCrLf
        poruka = poruka & " " & vbCrLf
        poruka = poruka & "     " & CubePlayerLocalization.Z00032_CONTINUE


        Return MessageBox.Show(poruka, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function


End Class
End Namespace
