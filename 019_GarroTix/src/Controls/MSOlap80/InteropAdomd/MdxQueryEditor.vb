Imports System.ComponentModel
Imports ICSharpCode.TextEditor
Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' The MDX text editor of the editors and dialogs: the text editor control with the query as
    ''' MdxCommand, a popup menu, caret helpers and a tool tip for context information.
    ''' </summary>
    Public Class MdxQueryEditor
        Inherits TextEditorControl

        Private mvarAllowToolTip As Boolean
        Private mvarPopupMenu As ContextMenuStrip
        Private ReadOnly mvarToolTip As New ToolTip()

        <Category("MdxQueryEditor"), DefaultValue("")> _
        Public Property MdxCommand() As String
            Get
                Return Text
            End Get
            Set(ByVal Value As String)
                Text = If(Value, "")
            End Set
        End Property

        <Category("MdxQueryEditor"), DefaultValue(False)> _
        Public Property AllowToolTip() As Boolean
            Get
                Return mvarAllowToolTip
            End Get
            Set(ByVal Value As Boolean)
                mvarAllowToolTip = Value
                If Not Value Then mvarToolTip.Hide(Me)
            End Set
        End Property

        <Browsable(False)> _
        Public Property PopupMenu() As ContextMenuStrip
            Get
                Return mvarPopupMenu
            End Get
            Set(ByVal Value As ContextMenuStrip)
                mvarPopupMenu = Value
            End Set
        End Property

        ''' <summary>
        ''' The character before the caret, or Nothing at the start of the text.
        ''' </summary>
        <Browsable(False)> _
        Public ReadOnly Property CurrentCharacter() As Char
            Get
                Dim offset As Integer = ActiveTextAreaControl.Caret.Offset
                If offset <= 0 OrElse offset > Text.Length Then Return Nothing
                Return Text(offset - 1)
            End Get
        End Property

        ''' <summary>
        ''' The text of line MyLine (0-based), or "" when there is no such line.
        ''' </summary>
        Public Function CurrentLine(ByVal MyLine As Integer) As String
            Dim lines() As String = Text.Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            If MyLine < 0 OrElse MyLine >= lines.Length Then Return ""
            Return lines(MyLine)
        End Function

        Public Function GetLineFromCharIndex(ByVal MyIndex As Integer) As Integer
            Return Document.GetLineNumberForOffset(System.Math.Max(0, System.Math.Min(MyIndex, Text.Length)))
        End Function

        ''' <summary>
        ''' Puts the caret at character offset MyPosition and scrolls it into view.
        ''' </summary>
        Public Sub SetPosition(ByVal MyPosition As Integer)
            Dim offset As Integer = System.Math.Max(0, System.Math.Min(MyPosition, Text.Length))
            ActiveTextAreaControl.Caret.Offset = offset
            ActiveTextAreaControl.TextArea.ScrollTo(Document.GetLineNumberForOffset(offset))
        End Sub

        ''' <summary>
        ''' Puts the caret at the start of line MyLine (0-based).
        ''' </summary>
        Public Sub SetLine(ByVal MyLine As Integer)
            ActiveTextAreaControl.JumpTo(System.Math.Max(0, MyLine), 0)
        End Sub

        Public Sub Paste()
            If IsReadOnly OrElse Not Clipboard.ContainsText() Then Exit Sub
            ActiveTextAreaControl.TextArea.InsertString(Clipboard.GetText())
        End Sub

        ''' <summary>
        ''' Shows MyText beside the caret while AllowToolTip is set.
        ''' </summary>
        Public Sub ShowToolTip(ByVal MyText As String)
            If Not mvarAllowToolTip OrElse String.IsNullOrEmpty(MyText) Then Exit Sub
            Dim position As Point = PointToClient(ActiveTextAreaControl.TextArea.PointToScreen(ActiveTextAreaControl.Caret.ScreenPosition))
            mvarToolTip.Show(MyText, Me, position.X, position.Y + Font.Height + 2)
        End Sub

        ''' <summary>
        ''' Counts the brackets of the query: "(;);{;};[;]" as six numbers separated by ';'.
        ''' </summary>
        Public Function zagrade() As String
            Dim counts(5) As Integer
            For Each character As Char In Text
                Dim index As Integer = "(){}[]".IndexOf(character)
                If index >= 0 Then counts(index) += 1
            Next
            Return String.Join(";", counts)
        End Function

    End Class
End Namespace
