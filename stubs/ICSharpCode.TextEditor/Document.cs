// Stand-in for the text editor's document model: written from the calls the program makes, not
// the library itself. The text lives in the editor's first view; offsets count characters.
using System;
using System.Drawing;
using System.Windows.Forms;
using ICSharpCode.TextEditor.Undo;

namespace ICSharpCode.TextEditor.Document
{
    public class LineSegment
    {
        internal LineSegment(int offset, int length) { Offset = offset; Length = length; }
        public int Offset { get; private set; }
        public int Length { get; private set; }
    }

    public interface ISelection
    {
        int Offset { get; }
        int Length { get; }
    }

    internal class DefaultSelection : ISelection
    {
        internal DefaultSelection(int offset, int length) { Offset = offset; Length = length; }
        public int Offset { get; private set; }
        public int Length { get; private set; }
    }

    public interface IDocument
    {
        string TextContent { get; set; }
        int TextLength { get; }
        int TotalNumberOfLines { get; }
        UndoStack UndoStack { get; }
        string GetText(int offset, int length);
        string GetText(LineSegment segment);
        LineSegment GetLineSegment(int line);
        LineSegment GetLineSegmentForOffset(int offset);
        int GetLineNumberForOffset(int offset);
        Point OffsetToPosition(int offset);
        int PositionToOffset(Point position);
        void Replace(int offset, int length, string text);
    }

    internal class TextDocument : IDocument
    {
        private readonly TextEditorControl _editor;
        internal TextDocument(TextEditorControl editor) { _editor = editor; UndoStack = new UndoStack(editor); }

        private RichTextBox Box { get { return _editor.ActiveTextAreaControl.TextArea; } }
        private string Text { get { return Box.Text; } }

        /// <summary>
        /// The text is read back from the first view's RichTextBox, which gives each line break as
        /// a single \n, so a text set with \r\n comes back shorter and every later offset shifts by
        /// one per line; the library's document keeps the text as it was set.
        /// </summary>
        public string TextContent { get { return Text; } set { Box.Text = value ?? ""; } }
        public int TextLength { get { return Text.Length; } }
        public int TotalNumberOfLines { get { return Text.Split('\n').Length; } }
        public UndoStack UndoStack { get; private set; }

        public string GetText(int offset, int length) { return Text.Substring(offset, length); }
        public string GetText(LineSegment segment) { return GetText(segment.Offset, segment.Length); }

        public LineSegment GetLineSegment(int line)
        {
            string t = Text; int start = 0;
            for (int i = 0; i < line; i++)
            {
                int nl = t.IndexOf('\n', start);
                if (nl < 0) throw new ArgumentOutOfRangeException("line");
                start = nl + 1;
            }
            int end = t.IndexOf('\n', start);
            if (end < 0) end = t.Length;
            int len = end - start;
            if (len > 0 && t[start + len - 1] == '\r') len--;
            return new LineSegment(start, len);
        }

        public int GetLineNumberForOffset(int offset)
        {
            string t = Text; int line = 0;
            for (int i = 0; i < Math.Min(offset, t.Length); i++) if (t[i] == '\n') line++;
            return line;
        }

        public LineSegment GetLineSegmentForOffset(int offset) { return GetLineSegment(GetLineNumberForOffset(offset)); }

        public Point OffsetToPosition(int offset)
        {
            int line = GetLineNumberForOffset(offset);
            return new Point(Math.Min(offset, Text.Length) - GetLineSegment(line).Offset, line);
        }

        public int PositionToOffset(Point position)
        {
            LineSegment s = GetLineSegment(Math.Max(0, Math.Min(position.Y, TotalNumberOfLines - 1)));
            return s.Offset + Math.Max(0, Math.Min(position.X, s.Length));
        }

        /// <summary>
        /// This works by selecting the range in the first view and typing over it, so that view's
        /// caret moves to the end of the new text and any selection there is lost; the library's
        /// document changes its text without touching any view's caret or selection.
        /// </summary>
        public void Replace(int offset, int length, string text)
        {
            Box.Select(offset, length);
            Box.SelectedText = text ?? "";
        }
    }
}

namespace ICSharpCode.TextEditor.Undo
{
    public class UndoStack
    {
        private readonly TextEditorControl _editor;
        internal UndoStack(TextEditorControl editor) { _editor = editor; }
        public bool CanUndo { get { return _editor.ActiveTextAreaControl.TextArea.CanUndo; } }
        public bool CanRedo { get { return _editor.ActiveTextAreaControl.TextArea.CanRedo; } }
    }
}

namespace ICSharpCode.TextEditor.Actions
{
    using ICSharpCode.TextEditor.Document;

    public class SelectWholeDocument
    {
        public void Execute(TextArea textArea) { textArea.SelectAll(); }
    }

    /// <summary>Puts "--" before each selected line (or the caret's line), or takes it away when all have it.</summary>
    public class ToggleComment
    {
        public void Execute(TextArea textArea)
        {
            var doc = textArea.Document;
            int first = doc.GetLineNumberForOffset(textArea.SelectionStart);
            int last = doc.GetLineNumberForOffset(textArea.SelectionStart + Math.Max(0, textArea.SelectionLength - 1));
            bool all = true;
            for (int l = first; l <= last; l++) all &= doc.GetText(doc.GetLineSegment(l)).TrimStart().StartsWith("--");
            for (int l = last; l >= first; l--)
            {
                LineSegment s = doc.GetLineSegment(l);
                string t = doc.GetText(s);
                if (!all) doc.Replace(s.Offset, 0, "--");
                else { int i = t.IndexOf("--", StringComparison.Ordinal); doc.Replace(s.Offset + i, 2, ""); }
            }
        }
    }

    /// <summary>The stand-in folds nothing, so there is nothing to toggle.</summary>
    public class ToggleAllFoldings
    {
        public void Execute(TextArea textArea) { }
    }
}
