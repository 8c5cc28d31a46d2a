// Stand-in for the text editor control: written from the calls the program makes, not the
// library itself. Each view (TextArea) is a RichTextBox; a split shows a second view of the same
// document. Folding, highlighting and the icon bar are not rebuilt: their switches are kept.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using ICSharpCode.TextEditor.Document;

namespace ICSharpCode.TextEditor
{
    public class TextEditorControl : UserControl
    {
        private readonly SplitContainer _split = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal, Panel2Collapsed = true };
        private bool _readOnly;

        public TextEditorControl()
        {
            Document = new TextDocument(this);
            ActiveTextAreaControl = new TextAreaControl(this) { Dock = DockStyle.Fill };
            _split.Panel1.Controls.Add(ActiveTextAreaControl);
            Controls.Add(_split);
        }

        /// <summary>Raised when focus moves into a view other than the one that had it last.</summary>
        public event EventHandler ActiveTextAreaControlChanged;
        private TextAreaControl _lastFocused;

        internal void ViewEntered(TextAreaControl view)
        {
            if (view == _lastFocused) return;
            _lastFocused = view;
            if (ActiveTextAreaControlChanged != null) ActiveTextAreaControlChanged(this, EventArgs.Empty);
        }

        public IDocument Document { get; private set; }
        /// <summary>
        /// This always returns the first view, even after focus has moved into the second:
        /// ViewEntered raises ActiveTextAreaControlChanged but never changes this property. Text,
        /// SelectedText, SelectionStart, Select, Undo and Redo therefore always act on the first
        /// view, whereas in the library they follow the view that has focus.
        /// </summary>
        public TextAreaControl ActiveTextAreaControl { get; private set; }
        public TextAreaControl SecondaryActiveTextAreaControl { get; private set; }
        internal IEnumerable<TextAreaControl> Views { get { yield return ActiveTextAreaControl; if (SecondaryActiveTextAreaControl != null) yield return SecondaryActiveTextAreaControl; } }

        public bool EnableFolding { get; set; }
        public Encoding Encoding { get; set; } = Encoding.UTF8;
        public bool IsIconBarVisible { get; set; }
        public bool ShowEOLMarkers { get; set; }
        public bool ShowInvalidLines { get; set; }
        public bool ShowSpaces { get; set; }
        public bool ShowTabs { get; set; }
        public bool ShowVRuler { get; set; }

        public bool IsReadOnly
        {
            get { return _readOnly; }
            set { _readOnly = value; foreach (var v in Views) v.TextArea.ReadOnly = value; }
        }

        public override string Text
        {
            get { return ActiveTextAreaControl.TextArea.Text; }
            set { ActiveTextAreaControl.TextArea.Text = value ?? ""; }
        }

        public override Font Font
        {
            get { return base.Font; }
            set { base.Font = value; foreach (var v in Views) v.TextArea.Font = value; }
        }

        public string SelectedText
        {
            get { return ActiveTextAreaControl.TextArea.SelectedText; }
            set { ActiveTextAreaControl.TextArea.SelectedText = value ?? ""; }
        }

        public int SelectionStart
        {
            get { return ActiveTextAreaControl.TextArea.SelectionStart; }
            set { ActiveTextAreaControl.TextArea.SelectionStart = value; }
        }

        public void Select(int start, int length) { ActiveTextAreaControl.TextArea.Select(start, length); }

        /// <summary>Shows or hides a second view of the document below the first.</summary>
        public void Split()
        {
            if (SecondaryActiveTextAreaControl == null)
            {
                SecondaryActiveTextAreaControl = new TextAreaControl(this) { Dock = DockStyle.Fill };
                SecondaryActiveTextAreaControl.TextArea.Text = Text;
                _split.Panel2.Controls.Add(SecondaryActiveTextAreaControl);
                _split.Panel2Collapsed = false;
            }
            else
            {
                _split.Panel2.Controls.Remove(SecondaryActiveTextAreaControl);
                SecondaryActiveTextAreaControl.Dispose();
                SecondaryActiveTextAreaControl = null;
                _split.Panel2Collapsed = true;
            }
        }

        public void Undo() { if (ActiveTextAreaControl.TextArea.CanUndo) ActiveTextAreaControl.TextArea.Undo(); }
        public void Redo() { ActiveTextAreaControl.TextArea.Redo(); }

        /// <summary>Copies a view's text to the other view after an edit.</summary>
        internal void Sync(TextArea from)
        {
            foreach (var v in Views)
                if (v.TextArea != from && v.TextArea.Text != from.Text) v.TextArea.SetTextQuietly(from.Text);
            OnTextChanged(EventArgs.Empty);
        }
    }

    public class TextAreaControl : Panel
    {
        internal TextAreaControl(TextEditorControl editor)
        {
            TextArea = new TextArea(editor) { Dock = DockStyle.Fill, ReadOnly = editor.IsReadOnly, Font = editor.Font };
            TextArea.Enter += (s, e) => editor.ViewEntered(this);
            Controls.Add(TextArea);
        }

        public TextArea TextArea { get; private set; }
        public Caret Caret { get { return TextArea.Caret; } }
        public IDocument Document { get { return TextArea.Document; } }
        public SelectionManager SelectionManager { get { return TextArea.SelectionManager; } }

        public void JumpTo(int line, int column)
        {
            TextArea.Caret.Position = new Point(column, line);
            TextArea.ScrollToCaret();
        }
    }

    public class TextView
    {
        internal TextView(IDocument document) { Document = document; }
        /// <summary>Raised when focus moves into a view other than the one that had it last.</summary>
        public event EventHandler ActiveTextAreaControlChanged;
        private TextAreaControl _lastFocused;

        internal void ViewEntered(TextAreaControl view)
        {
            if (view == _lastFocused) return;
            _lastFocused = view;
            if (ActiveTextAreaControlChanged != null) ActiveTextAreaControlChanged(this, EventArgs.Empty);
        }

        public IDocument Document { get; private set; }
    }

    public class TextArea : RichTextBox
    {
        private readonly TextEditorControl _editor;
        private bool _quiet;

        internal TextArea(TextEditorControl editor)
        {
            _editor = editor;
            Multiline = true; WordWrap = false; AcceptsTab = true; DetectUrls = false; ScrollBars = RichTextBoxScrollBars.Both;
            Caret = new Caret(this);
            SelectionManager = new SelectionManager(this);
            TextView = new TextView(editor.Document);
            SelectionChanged += (s, e) => Caret.RaisePositionChanged();
        }

        public Caret Caret { get; private set; }
        public SelectionManager SelectionManager { get; private set; }
        public TextView TextView { get; private set; }
        public IDocument Document { get { return _editor.Document; } }

        internal void SetTextQuietly(string text) { _quiet = true; try { Text = text; } finally { _quiet = false; } }

        /// <summary>The Insert key switches between inserting and overwriting.</summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Insert && !e.Modifiers.HasFlag(Keys.Control) && !e.Modifiers.HasFlag(Keys.Shift)) Caret.RaiseCaretModeChanged();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (!_quiet) _editor.Sync(this);
        }

        /// <summary>Puts the text in place of the selection, or at the caret.</summary>
        public void InsertString(string text)
        {
            SelectedText = text ?? "";
        }

        /// <summary>Puts the text in place of the given number of characters before the caret.</summary>
        public void InsertString(string text, int replaceLength, bool flag)
        {
            int caret = Caret.Offset, n = Math.Max(0, Math.Min(replaceLength, caret));
            Select(caret - n, n);
            SelectedText = text ?? "";
        }

        /// <summary>
        /// Scrolling works by moving the caret to the start of the line and dropping the selection;
        /// the library scrolls the view and leaves the caret and selection where they were.
        /// </summary>
        public void ScrollTo(int line)
        {
            int i = GetFirstCharIndexFromLine(Math.Max(0, Math.Min(line, Lines.Length - 1)));
            if (i >= 0) { SelectionStart = i; SelectionLength = 0; ScrollToCaret(); }
        }

        /// <summary>Does what the key does in the editor: Back and Delete remove the selection or one character.</summary>
        public bool ExecuteDialogKey(Keys keyData)
        {
            // Only Back and Delete are carried out here. Any other key goes to the RichTextBox's
            // own dialog-key handling, which is not the library's behaviour: the library runs the
            // editing action that is bound to the key.
            if (keyData != Keys.Back && keyData != Keys.Delete) return ProcessDialogKey(keyData);
            if (SelectionLength == 0)
            {
                int at = SelectionStart;
                bool back = keyData == Keys.Back;
                if (back ? at == 0 : at >= TextLength) return true;
                int n = back ? (at > 1 && Text.Substring(at - 2, 2) == "\r\n" ? 2 : 1) : (at + 1 < TextLength && Text.Substring(at, 2) == "\r\n" ? 2 : 1);
                Select(back ? at - n : at, n);
            }
            SelectedText = "";
            return true;
        }
    }

    public class Caret
    {
        private readonly TextArea _area;
        internal Caret(TextArea area) { _area = area; }

        public event EventHandler PositionChanged;
        public event EventHandler CaretModeChanged;
        internal void RaisePositionChanged() { if (PositionChanged != null) PositionChanged(this, EventArgs.Empty); }
        internal void RaiseCaretModeChanged() { if (CaretModeChanged != null) CaretModeChanged(this, EventArgs.Empty); }

        public int Offset
        {
            get { return _area.SelectionStart; }
            set { _area.Select(Math.Max(0, Math.Min(value, _area.TextLength)), 0); }
        }

        public int Line
        {
            get { return _area.GetLineFromCharIndex(Offset); }
            set { Position = new Point(Column, value); }
        }

        public int Column
        {
            get { return Offset - _area.GetFirstCharIndexFromLine(Line); }
            set { Position = new Point(value, Line); }
        }

        /// <summary>X is the column, Y the line.</summary>
        public Point Position
        {
            get { return new Point(Column, Line); }
            set { Offset = _area.Document.PositionToOffset(value); }
        }

        public Point ScreenPosition { get { return _area.GetPositionFromCharIndex(Offset); } }
    }

    public class SelectionManager
    {
        private readonly TextArea _area;
        internal SelectionManager(TextArea area) { _area = area; }

        public string SelectedText { get { return _area.SelectedText; } }

        public List<ISelection> SelectionCollection
        {
            get
            {
                var l = new List<ISelection>();
                if (_area.SelectionLength > 0) l.Add(new DefaultSelection(_area.SelectionStart, _area.SelectionLength));
                return l;
            }
        }

        /// <summary>Selects from one position (X column, Y line) to another.</summary>
        public void SetSelection(Point start, Point end)
        {
            int a = _area.Document.PositionToOffset(start), b = _area.Document.PositionToOffset(end);
            _area.Select(Math.Min(a, b), Math.Abs(b - a));
        }

        public void RemoveSelectedText() { if (_area.SelectionLength > 0) _area.SelectedText = ""; }
    }
}
