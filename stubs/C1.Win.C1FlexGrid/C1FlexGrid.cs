// Stand-in for the ComponentOne grid: the grid control's data, styles, selection and events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>The grid control: rows and columns of cells with values, styles and images.</summary>
    public partial class C1FlexGridBase : Control, ISupportInitialize
    {
        readonly RowCollection rows;
        readonly ColumnCollection cols;
        readonly CellStyleCollection styles;
        readonly CellRangeCollection mergedRanges;
        readonly GridTree tree;
        int row = -1, col = -1, rowSel = -1, colSel = -1;
        int updateCount;
        bool redraw = true;

        public C1FlexGridBase()
        {
            rows = new RowCollection(this);
            cols = new ColumnCollection(this);
            styles = new CellStyleCollection(this);
            mergedRanges = new CellRangeCollection(this);
            tree = new GridTree(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable | ControlStyles.SupportsTransparentBackColor, true);
            InitView();
            rows.Count = 50; rows.Fixed = 1;
            cols.Count = 10; cols.Fixed = 1;
            Select(1, 1);
        }

        // ---- structure ----
        public RowCollection Rows { get { return rows; } }
        public ColumnCollection Cols { get { return cols; } }
        public CellStyleCollection Styles { get { return styles; } }
        public CellRangeCollection MergedRanges { get { return mergedRanges; } }
        public GridTree Tree { get { return tree; } }

        // ---- settings read by the painting, mouse and keyboard code ----
        public AllowMergingEnum AllowMerging { get { return allowMerging; } set { allowMerging = value; Invalidate(); } }
        AllowMergingEnum allowMerging = AllowMergingEnum.None;
        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;
        public AllowDraggingEnum AllowDragging { get; set; } = AllowDraggingEnum.Columns;
        public AllowResizingEnum AllowResizing { get; set; } = AllowResizingEnum.Columns;
        public AllowFreezingEnum AllowFreezing { get; set; } = AllowFreezingEnum.None;
        public bool AllowEditing { get; set; } = true;
        public bool AllowAddNew { get; set; }
        public bool AllowDelete { get; set; }
        public bool AllowFiltering { get { return allowFiltering; } set { allowFiltering = value; Invalidate(); } }
        bool allowFiltering;
        public bool AutoGenerateColumns { get; set; } = true;
        public bool AutoClipboard { get; set; }
        public ClipboardCopyModeEnum ClipboardCopyMode { get; set; } = ClipboardCopyModeEnum.DataOnly;
        public AutoSearchEnum AutoSearch { get; set; }
        public bool ExtendLastCol { get { return extendLastCol; } set { extendLastCol = value; LayoutChanged(); } }
        bool extendLastCol;
        public bool ShowSort { get; set; } = true;
        public ShowSortPositionEnum ShowSortPosition { get; set; } = ShowSortPositionEnum.Auto;
        public ShowThemedHeadersEnum ShowThemedHeaders { get; set; }
        public bool ShowCellLabels { get; set; }
        public DrawModeEnum DrawMode { get { return drawMode; } set { drawMode = value; Invalidate(); } }
        DrawModeEnum drawMode;
        public FocusRectEnum FocusRect { get; set; } = FocusRectEnum.Light;
        public HighLightEnum HighLight { get { return highLight; } set { highLight = value; Invalidate(); } }
        HighLightEnum highLight = HighLightEnum.Always;
        public SelectionModeEnum SelectionMode { get { return selectionMode; } set { selectionMode = value; Select(row, col); } }
        SelectionModeEnum selectionMode;
        public SubtotalPositionEnum SubtotalPosition { get; set; }
        public EditFlags EditOptions { get; set; }
        /// <summary>Manual lets the grid take drops (the DragEnter/DragOver/DragDrop events).</summary>
        public DropModeEnum DropMode { get { return dropMode; } set { dropMode = value; AllowDrop = value != DropModeEnum.None; } }
        DropModeEnum dropMode;
        public VisualStyle VisualStyle { get; set; }
        public Util.BaseControls.BorderStyleEnum BorderStyle { get { return borderStyle; } set { borderStyle = value; Invalidate(); } }
        Util.BaseControls.BorderStyleEnum borderStyle = Util.BaseControls.BorderStyleEnum.Fixed3D;

        public override Font Font
        {
            get { return base.Font; }
            set { base.Font = value; if (styles != null) styles.Normal.Font = value; }
        }

        public override Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; if (styles != null) styles.Normal.BackColor = value; }
        }

        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = value; if (styles != null) styles.Normal.ForeColor = value; }
        }

        /// <summary>The styles as "Name{Key:Value;}" text.</summary>
        [Browsable(false)]
        public string StyleInfo
        {
            get { return styles.BuildAll(); }
            set { styles.ParseAll(value); }
        }

        /// <summary>Column layout text: "count,fixed,frozen,min,max,default,Columns:index{Key:Value;...}...".</summary>
        [Browsable(false)]
        public string ColumnInfo
        {
            get
            {
                var sb = new System.Text.StringBuilder();
                sb.AppendFormat("{0},{1},{2},{3},{4},{5},Columns:", cols.Count, cols.Fixed, cols.Frozen, cols.MinSize, cols.MaxSize, cols.DefaultSize);
                // The text this getter builds holds only Width, Name, Visible and AllowEditing for
                // each column, while ApplyColumnInfo below also reads Caption, DataType, Format,
                // TextAlign, Style and more, so a caption set on a column does not survive a
                // get-then-set round trip in this stub. The ComponentOne grid writes more column
                // properties, such as caption, data type and alignment, into ColumnInfo.
                foreach (Column c in cols.items)
                {
                    sb.Append(c.Index).Append('{');
                    if (c.HasWidth) sb.Append("Width:").Append(c.Width).Append(';');
                    if (c.Name != null) sb.Append("Name:\"").Append(c.Name).Append("\";");
                    if (!c.Visible) sb.Append("Visible:False;");
                    if (!c.AllowEditing) sb.Append("AllowEditing:False;");
                    sb.Append('}');
                }
                return sb.ToString();
            }
            set
            {
                if (string.IsNullOrEmpty(value)) return;
                int at = value.IndexOf("Columns:", StringComparison.Ordinal);
                string head = at < 0 ? value : value.Substring(0, at);
                string[] p = head.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                int n;
                if (p.Length > 0 && int.TryParse(p[0], out n)) cols.Count = n;
                if (p.Length > 1 && int.TryParse(p[1], out n)) cols.Fixed = n;
                if (p.Length > 2 && int.TryParse(p[2], out n)) cols.Frozen = n;
                if (p.Length > 3 && int.TryParse(p[3], out n)) cols.MinSize = n;
                if (p.Length > 4 && int.TryParse(p[4], out n)) cols.MaxSize = n;
                if (p.Length > 5 && int.TryParse(p[5], out n) && n > 0) cols.DefaultSize = n;
                if (at < 0) return;
                string rest = value.Substring(at + 8);
                int pos = 0;
                while (pos < rest.Length)
                {
                    int open = rest.IndexOf('{', pos), close = open < 0 ? -1 : rest.IndexOf('}', open);
                    if (close < 0) break;
                    int ci;
                    if (int.TryParse(rest.Substring(pos, open - pos).Trim(), out ci) && ci >= 0 && ci < cols.Count)
                        ApplyColumnInfo(cols[ci], rest.Substring(open + 1, close - open - 1));
                    pos = close + 1;
                }
            }
        }

        void ApplyColumnInfo(Column c, string text)
        {
            foreach (string pair in CellStyle.SplitPairs(text))
            {
                int i = pair.IndexOf(':');
                if (i <= 0) continue;
                string k = pair.Substring(0, i).Trim(), v = pair.Substring(i + 1).Trim();
                bool b = !v.Equals("False", StringComparison.OrdinalIgnoreCase);
                int n;
                switch (k)
                {
                    case "Width": if (int.TryParse(v, out n)) c.Width = n; break;
                    case "Name": c.Name = v; break;
                    case "Caption": c.Caption = v; break;
                    case "Visible": c.Visible = b; break;
                    case "AllowEditing": c.AllowEditing = b; break;
                    case "AllowSorting": c.AllowSorting = b; break;
                    case "AllowDragging": c.AllowDragging = b; break;
                    case "AllowResizing": c.AllowResizing = b; break;
                    case "AllowMerging": c.AllowMerging = b; break;
                    case "ComboList": c.ComboList = v; break;
                    case "DataType": c.DataType = Type.GetType(v); break;
                    case "Format": c.Format = v; break;
                    case "TextAlign": TextAlignEnum ta; if (Enum.TryParse(v, out ta)) c.TextAlign = ta; break;
                    case "Style": c.StyleNew.ParseString(v); break;
                }
            }
        }

        // ---- cell content ----
        internal GridCellData CellAt(int r, int c, bool create)
        {
            if (r < 0 || r >= rows.Count || c < 0 || c >= cols.Count)
            {
                if (create) throw new ArgumentOutOfRangeException(r < 0 || r >= rows.Count ? "row" : "col");
                return null;
            }
            return rows[r].GetCell(c, create);
        }

        public object this[int row, int col] { get { return GetData(row, col); } set { SetData(row, col, value); } }

        public object GetData(int row, int col)
        {
            if (row < 0 || row >= rows.Count || col < 0 || col >= cols.Count) throw new ArgumentOutOfRangeException(row < 0 || row >= rows.Count ? "row" : "col");
            GridCellData cell = CellAt(row, col, false);
            return cell == null ? null : cell.Data;
        }

        public object GetData(int row, string colName) { return GetData(row, ColIndex(colName)); }

        int ColIndex(string name)
        {
            Column c = cols[name];
            if (c == null) throw new ArgumentException("No column named " + name);
            return c.Index;
        }

        public bool SetData(int row, int col, object value) { return SetData(row, col, value, true); }
        public bool SetData(int row, string colName, object value) { return SetData(row, ColIndex(colName), value, true); }

        /// <summary>Stores a value; with coerce it is converted to the column's DataType when it can be.</summary>
        public bool SetData(int row, int col, object value, bool coerce)
        {
            GridCellData cell = CellAt(row, col, true);
            Type t = cols[col].DataType;
            if (coerce && t != null && value != null && value != DBNull.Value && !t.IsInstanceOfType(value))
            {
                try
                {
                    if (value is string && ((string)value).Length == 0) value = null;
                    else value = Convert.ChangeType(value, Nullable.GetUnderlyingType(t) ?? t, CultureInfo.CurrentCulture);
                }
                catch (Exception) { return false; }
            }
            cell.Data = value;
            WriteBack(row, col, value);
            OnCellChanged(new RowColEventArgs(row, col));
            CellChangedInvalidate();
            return true;
        }


        /// <summary>The value as the cell shows it, formatted by its style.</summary>
        public string GetDataDisplay(int row, int col)
        {
            object v = GetData(row, col);
            return FormatValue(v, GetCellStyleDisplay(row, col), cols[col]);
        }

        internal static string FormatValue(object v, CellStyle style, Column column)
        {
            if (v == null || v == DBNull.Value || v is Image) return "";
            string fmt = style == null ? "" : style.Format;
            if (string.IsNullOrEmpty(fmt) && column != null) fmt = column.Format;
            var f = v as IFormattable;
            if (!string.IsNullOrEmpty(fmt) && f != null)
            {
                try { return f.ToString(fmt, CultureInfo.CurrentCulture); } catch (FormatException) { }
            }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        public object GetUserData(int row, int col) { GridCellData c = CellAt(row, col, false); return c == null ? null : c.UserData; }
        public void SetUserData(int row, int col, object value) { CellAt(row, col, true).UserData = value; }

        public Image GetCellImage(int row, int col)
        {
            GridCellData c = CellAt(row, col, false);
            return c == null ? null : (c.Image ?? c.Data as Image);
        }

        public void SetCellImage(int row, int col, Image image) { CellAt(row, col, true).Image = image; CellChangedInvalidate(); }

        /// <summary>The style set on the cell itself, Nothing if none.</summary>
        public CellStyle GetCellStyle(int row, int col) { GridCellData c = CellAt(row, col, false); return c == null ? null : c.Style; }

        public void SetCellStyle(int row, int col, CellStyle style) { CellAt(row, col, true).Style = style; CellChangedInvalidate(); }
        public void SetCellStyle(int row, int col, string styleName) { SetCellStyle(row, col, styles[styleName]); }

        /// <summary>The style the cell is painted with: its own, else its row's, column's, or the grid's.</summary>
        public CellStyle GetCellStyleDisplay(int row, int col)
        {
            // In this stub the first style found wins: the cell's own style, else the row's, else
            // the column's, else Fixed or Normal. Their settings are not merged, so a cell style
            // that sets only a back color gives a style with none of the column's format or
            // alignment. The ComponentOne grid's GetCellStyleDisplay returns a combined style in
            // which unset values fall back to the row, column and base styles.
            GridCellData c = CellAt(row, col, false);
            if (c != null && c.Style != null) return c.Style;
            Row r = rows[row];
            if (r.Style != null) return r.Style;
            if (r.isNode && r.isSubtotal) return r.level < 0 ? styles.GrandTotal : styles["Subtotal" + Math.Min(5, r.level)];
            Column cl = cols[col];
            if (cl.Style != null && row >= rows.Fixed) return cl.Style;
            if (row < rows.Fixed || col < cols.Fixed) return styles.Fixed;
            return styles.Normal;
        }

        /// <summary>The selection's text (tab between columns, new line between rows); setting it fills the selection.</summary>
        [Browsable(false)]
        public string Clip
        {
            get { return Selection.Clip; }
            set { CellRange s = Selection; s.Clip = value; }
        }

        public CellRange GetCellRange(int row, int col) { return new CellRange(this, row, col, row, col); }
        public CellRange GetCellRange(int r1, int c1, int r2, int c2) { return new CellRange(this, r1, c1, r2, c2); }

        /// <summary>Empties every cell's content, style and user data, and makes every row a plain data row again.</summary>
        public void Clear()
        {
            Clear(ClearFlags.All);
            foreach (Row r in rows.items) { r.isNode = r.isSubtotal = r.collapsed = false; r.level = 0; r.subtotalKey = null; r.Visible = true; }
        }

        internal void Clear(ClearFlags flags) { Clear(flags, GetCellRange(0, 0, rows.Count - 1, cols.Count - 1)); }

        internal void Clear(ClearFlags flags, CellRange rg)
        {
            if (rows.Count == 0 || cols.Count == 0) return;
            for (int r = Math.Max(0, rg.TopRow); r <= Math.Min(rows.Count - 1, rg.BottomRow); r++)
                for (int c = Math.Max(0, rg.LeftCol); c <= Math.Min(cols.Count - 1, rg.RightCol); c++)
                {
                    GridCellData cell = CellAt(r, c, false);
                    if (cell == null) continue;
                    if ((flags & ClearFlags.Content) != 0) { cell.Data = null; cell.Image = null; }
                    if ((flags & ClearFlags.Style) != 0) cell.Style = null;
                    if ((flags & ClearFlags.UserData) != 0) cell.UserData = null;
                }
            CellChangedInvalidate();
        }

        /// <summary>Adds a row whose cells take the tab-separated parts of the text.</summary>
        public Row AddItem(string item) { return AddItem(item, rows.Count); }

        public Row AddItem(string item, int index)
        {
            Row r = rows.Insert(index);
            string[] parts = (item ?? "").Split('\t');
            for (int i = 0; i < parts.Length && i < cols.Count; i++) SetData(index, i, parts[i]);
            return r;
        }

        public void RemoveItem() { if (rows.Count > rows.Fixed) rows.Remove(rows.Count - 1); }
        public void RemoveItem(int index) { rows.Remove(index); }

        // ---- selection ----
        [Browsable(false)]
        public int Row { get { return row; } set { Select(value, col); } }
        [Browsable(false)]
        public int Col { get { return col; } set { Select(row, value); } }
        [Browsable(false)]
        public int RowSel { get { return rowSel; } set { Select(row, col, value, colSel); } }
        [Browsable(false)]
        public int ColSel { get { return colSel; } set { Select(row, col, rowSel, value); } }

        /// <summary>The selected cells; in the row and column modes whole rows or columns.</summary>
        [Browsable(false)]
        public CellRange Selection { get { return ModeRange(row, col, rowSel, colSel); } }

        CellRange ModeRange(int r, int c, int rs, int cs)
        {
            if (r >= 0 && c >= 0)
                switch (selectionMode)
                {
                    case SelectionModeEnum.Row: case SelectionModeEnum.RowRange: case SelectionModeEnum.ListBox:
                        c = Math.Min(cols.Fixed, cols.Count - 1); cs = cols.Count - 1; break;
                    case SelectionModeEnum.Column: case SelectionModeEnum.ColumnRange:
                        r = Math.Min(rows.Fixed, rows.Count - 1); rs = rows.Count - 1; break;
                }
            return new CellRange(this, r, c, rs, cs);
        }

        public void Select(int row, int col) { Select(row, col, row, col); }

        /// <summary>Moves the cursor to (row, col) and extends the selection to (rowSel, colSel).</summary>
        public void Select(int row, int col, int rowSel, int colSel)
        {
            if (rows == null) return;
            int maxR = rows.Count - 1, maxC = cols.Count - 1;
            row = Math.Min(row, maxR); rowSel = Math.Min(rowSel, maxR);
            col = Math.Min(col, maxC); colSel = Math.Min(colSel, maxC);
            if (row < 0 || col < 0) { row = col = rowSel = colSel = -1; }
            switch (selectionMode)
            {
                case SelectionModeEnum.Cell: rowSel = row; colSel = col; break;
                case SelectionModeEnum.Row: rowSel = row; break;
                case SelectionModeEnum.Column: colSel = col; break;
            }
            if (rowSel < 0) rowSel = row;
            if (colSel < 0) colSel = col;
            if (row == this.row && col == this.col && rowSel == this.rowSel && colSel == this.colSel) return;
            CellRange old = Selection, next = ModeRange(row, col, rowSel, colSel);
            bool cursorMoves = row != this.row || col != this.col;
            if (cursorMoves)
            {
                FinishEditing();
                if (this.row >= 0 && this.col >= 0) OnLeaveCell(EventArgs.Empty);
            }
            this.row = row; this.col = col; this.rowSel = rowSel; this.colSel = colSel;
            if (cursorMoves)
            {
                OnRowColChange(EventArgs.Empty);
                OnEnterCell(EventArgs.Empty);
            }
            OnSelChange(EventArgs.Empty);
            OnAfterSelChange(new RangeEventArgs(old, next));
            Invalidate();
        }

        /// <summary>Selects the range; show scrolls its first cell into view.</summary>
        public void Select(CellRange rg, bool show)
        {
            Select(rg.r1, rg.c1, rg.r2, rg.c2);
            if (show && rg.r1 >= 0 && rg.c1 >= 0) ShowCell(rg.r1, rg.c1);
        }

        // ---- update control ----
        [Browsable(false)]
        public bool Redraw
        {
            get { return redraw && updateCount == 0; }
            set { redraw = value; if (Redraw) { LayoutChanged(); Invalidate(); } }
        }

        public void BeginUpdate() { updateCount++; }
        public void EndUpdate() { if (updateCount > 0) updateCount--; if (Redraw) { LayoutChanged(); Invalidate(); } }

        void ISupportInitialize.BeginInit() { BeginUpdate(); }
        void ISupportInitialize.EndInit() { EndUpdate(); }

        internal void StyleChanged() { if (Redraw) Invalidate(); }
        void CellChangedInvalidate() { if (Redraw) Invalidate(); }

        /// <summary>Keeps the cursor on a scrollable cell after rows or columns come or go.</summary>
        internal void CountChanged()
        {
            int r = rows.Count > rows.Fixed ? Math.Min(Math.Max(row, rows.Fixed), rows.Count - 1) : -1;
            int c = cols.Count > cols.Fixed ? Math.Min(Math.Max(col, cols.Fixed), cols.Count - 1) : -1;
            if (r != row || c != col) Select(r, c);
            else if (rowSel >= rows.Count || colSel >= cols.Count) Select(row, col);
            LayoutChanged();
        }

        internal void RowsInserted(int index)
        {
            mergedRanges.Shift(true, index, 1);
            if (row >= 0 && index <= row) row++;
            if (rowSel >= 0 && index <= rowSel) rowSel++;
        }

        internal void RowsRemoved(int index)
        {
            mergedRanges.Shift(true, index + 1, -1);
            if (index < row) row--;
            if (index < rowSel) rowSel--;
        }

        internal void ColsInserted(int index) { mergedRanges.Shift(false, index, 1); if (col >= 0 && index <= col) col++; if (colSel >= 0 && index <= colSel) colSel++; }
        internal void ColsRemoved(int index) { mergedRanges.Shift(false, index + 1, -1); if (index < col) col--; if (index < colSel) colSel--; }

        // ---- tree ----
        /// <summary>First and last row below (or above, for subtotals below the data) a node row.</summary>
        internal void NodeSpan(Row node, out int first, out int last)
        {
            if (node.isSubtotal && SubtotalPosition == SubtotalPositionEnum.BelowData)
            {
                last = node.Index - 1; first = last + 1;
                while (first - 1 >= rows.Fixed && !(rows[first - 1].isNode && rows[first - 1].level <= node.level)) first--;
            }
            else
            {
                first = node.Index + 1; last = first - 1;
                while (last + 1 < rows.Count && !(rows[last + 1].isNode && rows[last + 1].level <= node.level)) last++;
            }
        }

        internal Node ParentNodeOf(int index)
        {
            Row me = rows[index];
            int lvl = me.isNode ? me.level : int.MaxValue;
            bool below = SubtotalPosition == SubtotalPositionEnum.BelowData && me.isSubtotal;
            if (below)
            {
                for (int i = index + 1; i < rows.Count; i++) if (rows[i].isNode && rows[i].level < lvl) return rows[i].Node;
            }
            else
            {
                for (int i = index - 1; i >= rows.Fixed; i--) if (rows[i].isNode && rows[i].level < lvl) return rows[i].Node;
            }
            return null;
        }

        internal void SetCollapsed(Row node, bool collapsed)
        {
            if (!node.isNode) return;
            node.collapsed = collapsed;
            int first, last;
            NodeSpan(node, out first, out last);
            for (int i = first; i <= last; i++)
            {
                Row r = rows[i];
                r.Visible = !collapsed && !HiddenByAncestor(r, node);
            }
            LayoutChanged();
        }

        bool HiddenByAncestor(Row r, Row top)
        {
            for (Node p = ParentNodeOf(r.Index); p != null && p.Row != top; p = ParentNodeOf(p.Row.Index))
                if (p.Row.collapsed) return true;
            return false;
        }

        // ---- events ----
        public event RowColEventHandler CellChanged, BeforeEdit, StartEdit, AfterEdit, LeaveEdit, SetupEditor,
            ComboCloseUp, CellButtonClick, BeforeResizeColumn, AfterResizeColumn, AfterResizeRow,
            AfterFreezeColumn, MouseEnterCell, MouseLeaveCell;
        public event ValidateEditEventHandler ValidateEdit;
        public event KeyEditEventHandler KeyDownEdit, KeyUpEdit;
        public event KeyPressEditEventHandler KeyPressEdit;
        public event DragRowColEventHandler BeforeDragColumn, AfterDragColumn, AfterDragRow;
        public event SortColEventHandler BeforeSort, AfterSort;
        public event RangeEventHandler AfterSelChange;
        public event EventHandler RowColChange, SelChange, EnterCell, LeaveCell, AfterFilter;
        public event CancelEventHandler BeforeFilter;
        public event OwnerDrawCellEventHandler OwnerDrawCell;

        protected virtual void OnCellChanged(RowColEventArgs e) { if (CellChanged != null) CellChanged(this, e); }
        protected virtual void OnAfterSelChange(RangeEventArgs e) { if (AfterSelChange != null) AfterSelChange(this, e); }
        protected virtual void OnRowColChange(EventArgs e) { if (RowColChange != null) RowColChange(this, e); }
        protected virtual void OnSelChange(EventArgs e) { if (SelChange != null) SelChange(this, e); }
        protected virtual void OnEnterCell(EventArgs e) { if (EnterCell != null) EnterCell(this, e); }
        protected virtual void OnLeaveCell(EventArgs e) { if (LeaveCell != null) LeaveCell(this, e); }
        protected virtual void OnOwnerDrawCell(OwnerDrawCellEventArgs e) { if (OwnerDrawCell != null) OwnerDrawCell(this, e); }
        protected virtual void OnBeforeSort(SortColEventArgs e) { if (BeforeSort != null) BeforeSort(this, e); }
        protected virtual void OnAfterSort(SortColEventArgs e) { if (AfterSort != null) AfterSort(this, e); }

        internal static void Raise(RowColEventHandler h, object sender, RowColEventArgs e) { if (h != null) h(sender, e); }
        internal static void Raise(DragRowColEventHandler h, object sender, DragRowColEventArgs e) { if (h != null) h(sender, e); }
    }

    /// <summary>The grid control the forms place.</summary>
    public class C1FlexGrid : C1FlexGridBase
    {
    }
}
