// Stand-in for the ComponentOne grid: cell editing with a text box or a combo box.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        Control editor;
        int editRow = -1, editCol = -1;
        bool finishing;

        /// <summary>The editor control while a cell is edited, else Nothing.</summary>
        [System.ComponentModel.Browsable(false)]
        public Control Editor { get { return editor; } }

        /// <summary>Opens the cell's editor; BeforeEdit and StartEdit may cancel.</summary>
        public bool StartEditing(int r, int c)
        {
            if (editor != null) FinishEditing();
            if (r < rows.Fixed || c < cols.Fixed || r >= rows.Count || c >= cols.Count) return false;
            if (!AllowEditing || !cols[c].AllowEditing || !rows[r].AllowEditing) return false;
            if (r != row || c != col) Select(r, c);
            var be = new RowColEventArgs(r, c);
            Raise(BeforeEdit, this, be);
            if (be.Cancel) return false;
            var se = new RowColEventArgs(r, c);
            Raise(StartEdit, this, se);
            if (se.Cancel) return false;
            ShowCell(r, c);
            EnsureLayout();
            string list = cols[c].ComboList;
            CellStyle style = GetCellStyleDisplay(r, c);
            string text = GetDataDisplay(r, c);
            // Here a ComboList of exactly "..." gets a plain text box with no button and raises no
            // CellButtonClick. In the library, that value shows an ellipsis button in the cell. A
            // list that starts with "|" makes the combo box editable, and any other list makes a
            // drop-down list.
            if (!string.IsNullOrEmpty(list) && list != "...")
            {
                bool editable = list.StartsWith("|");
                var cb = new ComboBox { DropDownStyle = editable ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList };
                foreach (string item in list.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries)) cb.Items.Add(item);
                if (editable) cb.Text = text; else cb.SelectedItem = cb.Items.Contains(text) ? text : null;
                cb.DropDownClosed += (s, e) => Raise(ComboCloseUp, this, new RowColEventArgs(editRow, editCol));
                editor = cb;
            }
            else
            {
                var tb = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.None, Text = text, Multiline = style.WordWrap };
                editor = tb;
            }
            editRow = r; editCol = c;
            editor.Font = style.Font;
            editor.BackColor = styles.Editor.BackColor;
            editor.ForeColor = style.ForeColor;
            Rectangle rect = GetCellRect(r, c);
            CellRange merged = GetMergedRange(r, c);
            if (!merged.IsSingleCell) rect = RangeRect(merged);
            editor.Bounds = new Rectangle(rect.X + 1, rect.Y + 1, Math.Max(10, rect.Width - 2), Math.Max(10, rect.Height - 2));
            editor.KeyDown += EditorKeyDown;
            editor.KeyUp += (s, e) => { if (KeyUpEdit != null) KeyUpEdit(this, new KeyEditEventArgs(editRow, editCol, e.KeyData)); };
            editor.KeyPress += (s, e) =>
            {
                if (KeyPressEdit == null) return;
                var ke = new KeyPressEditEventArgs(editRow, editCol, e.KeyChar);
                KeyPressEdit(this, ke);
                e.Handled = ke.Handled;
            };
            editor.Leave += (s, e) => FinishEditing();
            Controls.Add(editor);
            Raise(SetupEditor, this, new RowColEventArgs(r, c));
            if (editor != null)
            {
                editor.Focus();
                if (editor is TextBox) ((TextBox)editor).SelectAll();
            }
            return true;
        }

        void EditorKeyDown(object sender, KeyEventArgs e)
        {
            if (KeyDownEdit != null)
            {
                var ke = new KeyEditEventArgs(editRow, editCol, e.KeyData);
                KeyDownEdit(this, ke);
                if (ke.Handled) { e.Handled = true; return; }
            }
            if (e.KeyCode == Keys.Escape) { FinishEditing(true); e.Handled = true; Focus(); }
            else if (e.KeyCode == Keys.Enter && !(editor is TextBox && ((TextBox)editor).Multiline && e.Shift)) { FinishEditing(false); e.Handled = true; e.SuppressKeyPress = true; Focus(); }
            else if (e.KeyCode == Keys.Tab) { FinishEditing(false); e.Handled = true; Focus(); }
        }

        public bool FinishEditing() { return FinishEditing(false); }

        /// <summary>Closes the editor; unless cancel, ValidateEdit may refuse, then the value is stored and AfterEdit raised.</summary>
        internal bool FinishEditing(bool cancel)
        {
            if (editor == null || finishing) return true;
            finishing = true;
            try
            {
                int r = editRow, c = editCol;
                if (!cancel)
                {
                    var ve = new ValidateEditEventArgs(r, c);
                    if (ValidateEdit != null) ValidateEdit(this, ve);
                    if (ve.Cancel) { editor.Focus(); return false; }
                    var cb = editor as ComboBox;
                    bool picked = cb == null || cb.DropDownStyle != ComboBoxStyle.DropDownList || cb.SelectedIndex >= 0;
                    if (picked && editor.Text != GetDataDisplay(r, c)) SetData(r, c, editor.Text, true);
                }
                Control ed = editor;
                editor = null;
                Controls.Remove(ed);
                ed.Dispose();
                Raise(LeaveEdit, this, new RowColEventArgs(r, c));
                if (!cancel) Raise(AfterEdit, this, new RowColEventArgs(r, c));
                Invalidate();
                return true;
            }
            finally { finishing = false; }
        }
    }
}
