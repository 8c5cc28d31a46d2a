// Stand-in for the ComponentOne grid: merging, sorting, subtotals, auto-sizing, filtering, data binding, XML and Excel loading.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using ExcelDataReader;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGridBase
    {
        // ---------------- merging ----------------
        /// <summary>The range shown as one cell with (row, col), by the AllowMerging mode.</summary>
        public CellRange GetMergedRange(int row, int col)
        {
            var single = new CellRange(this, row, col, row, col);
            if (row < 0 || col < 0 || row >= rows.Count || col >= cols.Count) return single;
            switch (allowMerging)
            {
                case AllowMergingEnum.None: return single;
                case AllowMergingEnum.Custom:
                    int i = mergedRanges.IndexOf(row, col);
                    if (i < 0) return single;
                    CellRange rg = mergedRanges[i];
                    rg.grid = this;
                    return rg;
                case AllowMergingEnum.Fixed: case AllowMergingEnum.FixedOnly:
                    if (row >= rows.Fixed && col >= cols.Fixed) return single;
                    break;
                case AllowMergingEnum.Nodes:
                    if (!rows[row].isNode) return single;
                    break;
                case AllowMergingEnum.Spill:
                    return SpillRange(row, col);
            }
            string text = MergeText(row, col);
            if (text.Length == 0) return single;
            int c1 = col, c2 = col, r1 = row, r2 = row;
            if (rows[row].AllowMerging)
            {
                int lo = col < cols.Fixed ? 0 : cols.Fixed, hi = col < cols.Fixed ? cols.Fixed - 1 : cols.Count - 1;
                while (c1 - 1 >= lo && MergeText(row, c1 - 1) == text) c1--;
                while (c2 + 1 <= hi && MergeText(row, c2 + 1) == text) c2++;
            }
            if (c1 == c2 && cols[col].AllowMerging)
            {
                int lo = row < rows.Fixed ? 0 : rows.Fixed, hi = row < rows.Fixed ? rows.Fixed - 1 : rows.Count - 1;
                bool restrict = allowMerging == AllowMergingEnum.RestrictCols || allowMerging == AllowMergingEnum.RestrictAll;
                restrict = restrict && col > 0 && cols[col - 1].AllowMerging;
                CellRange left = restrict ? GetMergedRange(row, col - 1) : single;
                if (restrict) { lo = Math.Max(lo, left.TopRow); hi = Math.Min(hi, left.BottomRow); if (left.IsSingleCell) { lo = hi = row; } }
                while (r1 - 1 >= lo && MergeText(r1 - 1, col) == text) r1--;
                while (r2 + 1 <= hi && MergeText(r2 + 1, col) == text) r2++;
            }
            return new CellRange(this, r1, c1, r2, c2);
        }

        string MergeText(int r, int c)
        {
            GridCellData cell = CellAt(r, c, false);
            if (cell == null || cell.Data == null) return "";
            return Convert.ToString(cell.Data, CultureInfo.CurrentCulture);
        }

        CellRange SpillRange(int row, int col)
        {
            int c2 = col;
            if (MergeText(row, col).Length > 0)
                while (c2 + 1 < cols.Count && MergeText(row, c2 + 1).Length == 0 && c2 + 1 >= cols.Fixed) c2++;
            int c1 = col;
            if (MergeText(row, col).Length == 0)
            {
                while (c1 - 1 >= cols.Fixed && MergeText(row, c1 - 1).Length == 0) c1--;
                if (c1 - 1 >= cols.Fixed && c1 - 1 >= 0) c1--; else return new CellRange(this, row, col, row, col);
                c2 = c1;
                while (c2 + 1 < cols.Count && MergeText(row, c2 + 1).Length == 0) c2++;
            }
            return new CellRange(this, row, c1, row, c2);
        }

        // ---------------- sorting ----------------
        public void Sort(SortFlags order, int col) { Sort(order, col, col); }

        public void Sort(SortFlags order, int col1, int col2) { Sort(order, new CellRange(this, rows.Fixed, col1, rows.Count - 1, col2)); }

        /// <summary>Reorders the range's rows by its columns, left to right.</summary>
        public void Sort(SortFlags order, CellRange rg)
        {
            FinishEditing();
            int top = Math.Max(rows.Fixed, rg.TopRow), bottom = Math.Min(rows.Count - 1, rg.BottomRow);
            if (bottom <= top) return;
            var keys = new List<int>();
            for (int c = rg.LeftCol; c <= rg.RightCol; c++) if (c >= 0 && c < cols.Count) keys.Add(c);
            var list = new List<Row>();
            for (int r = top; r <= bottom; r++) list.Add(rows[r]);
            var order0 = Enumerable.Range(0, list.Count).ToList();
            order0.Sort((a, b) =>
            {
                foreach (int c in keys)
                {
                    // This stub compares every key column with the same flags and ignores
                    // SortFlags.UseColSort. In the library, that flag sorts each column by its own
                    // Column.Sort setting.
                    SortFlags f = order;
                    int k = CompareCells(list[a], list[b], c, f);
                    if ((f & SortFlags.Descending) != 0) k = -k;
                    if (k != 0) return k;
                }
                return a.CompareTo(b);
            });
            var sorted = order0.Select(i => list[i]).ToList();
            rows.Reorder(top, sorted);
            LayoutChanged();
        }

        /// <summary>Reorders count rows from row on by a comparer of Row objects; equal rows keep their order.</summary>
        public void Sort(int row, int count, IComparer comparer)
        {
            FinishEditing();
            int top = Math.Max(0, row), bottom = Math.Min(rows.Count - 1, row + count - 1);
            if (bottom <= top || comparer == null) return;
            var list = new List<Row>();
            for (int r = top; r <= bottom; r++) list.Add(rows[r]);
            var sorted = list.OrderBy(r => r, Comparer<Row>.Create((a, b) => comparer.Compare(a, b))).ToList();
            rows.Reorder(top, sorted);
            LayoutChanged();
        }

        int CompareCells(Row a, Row b, int c, SortFlags f)
        {
            if ((f & SortFlags.AsDisplayed) != 0)
                return string.Compare(GetDataDisplay(a.Index, c), GetDataDisplay(b.Index, c), (f & SortFlags.IgnoreCase) != 0, CultureInfo.CurrentCulture);
            GridCellData ca = a.GetCell(c, false), cb = b.GetCell(c, false);
            object x = ca == null ? null : ca.Data, y = cb == null ? null : cb.Data;
            if (x == null || x == DBNull.Value) return y == null || y == DBNull.Value ? 0 : -1;
            if (y == null || y == DBNull.Value) return 1;
            double dx, dy;
            if (IsNumber(x, out dx) && IsNumber(y, out dy)) return dx.CompareTo(dy);
            if (x is DateTime && y is DateTime) return ((DateTime)x).CompareTo((DateTime)y);
            return string.Compare(Convert.ToString(x), Convert.ToString(y), (f & SortFlags.IgnoreCase) != 0, CultureInfo.CurrentCulture);
        }

        static bool IsNumber(object v, out double d)
        {
            d = 0;
            if (v == null || v is string || v is bool || v is DateTime || v is char) return false;
            if (!(v is IConvertible)) return false;
            try { d = Convert.ToDouble(v, CultureInfo.InvariantCulture); return true; } catch (Exception) { return false; }
        }

        // ---------------- subtotals ----------------
        /// <summary>AggregateEnum.Clear removes the subtotal rows; other values need the overloads with columns.</summary>
        public void Subtotal(AggregateEnum function)
        {
            if (function != AggregateEnum.Clear) return;
            for (int r = rows.Count - 1; r >= rows.Fixed; r--) if (rows[r].isSubtotal) rows.RemoveAt(r, false);
            CountChanged();
        }

        public void Subtotal(AggregateEnum function, int level, int groupOn, int totalOn) { Subtotal(function, level, groupOn, groupOn, totalOn, null); }
        public void Subtotal(AggregateEnum function, int level, int groupOn, int totalOn, string caption) { Subtotal(function, level, groupOn, groupOn, totalOn, caption); }
        public void Subtotal(AggregateEnum function, int level, int groupFrom, int groupTo, int totalOn) { Subtotal(function, level, groupFrom, groupTo, totalOn, null); }

        /// <summary>
        /// Adds (or reuses) a node row of the given level for each run of data rows whose values in columns
        /// groupFrom..groupTo are the same, and puts the aggregate of column totalOn over the run in it.
        /// A negative groupFrom makes one grand total over all data rows.
        /// </summary>
        public void Subtotal(AggregateEnum function, int level, int groupFrom, int groupTo, int totalOn, string caption)
        {
            if (function == AggregateEnum.Clear) { Subtotal(function); return; }
            if (function == AggregateEnum.None) return;
            bool above = SubtotalPosition == SubtotalPositionEnum.AboveData;
            int captionCol = Math.Max(0, groupTo);
            // runs of data rows: [first, last, key]
            var runs = new List<Tuple<int, int, string>>();
            int start = -1, end = -1; string key = null;
            for (int r = rows.Fixed; r < rows.Count; r++)
            {
                if (rows[r].isSubtotal)
                {
                    // a total of this or a higher level closes the run; deeper totals are skipped
                    if (rows[r].level <= level && start >= 0) { runs.Add(Tuple.Create(start, end, key)); start = -1; }
                    continue;
                }
                string k = groupFrom < 0 ? "" : GroupKey(r, groupFrom, groupTo);
                if (start >= 0 && k != key) { runs.Add(Tuple.Create(start, end, key)); start = -1; }
                if (start < 0) { start = r; key = k; }
                end = r;
            }
            if (start >= 0) runs.Add(Tuple.Create(start, end, key));
            BeginUpdate();
            try
            {
                for (int i = runs.Count - 1; i >= 0; i--)
                {
                    int first = runs[i].Item1, last = runs[i].Item2;
                    Row node = FindSubtotalRow(first, last, level, runs[i].Item3, above);
                    if (node == null)
                    {
                        int at = above ? first : last + 1;
                        if (above) while (at - 1 >= rows.Fixed && rows[at - 1].isSubtotal && rows[at - 1].level > level) at--;
                        else while (at < rows.Count && rows[at].isSubtotal && rows[at].level > level) at++;
                        node = rows.InsertAt(at, false);
                        node.isNode = true; node.isSubtotal = true; node.level = level; node.subtotalKey = runs[i].Item3;
                        if (above) { first++; last++; }
                        object groupValue = groupFrom < 0 ? null : GetData(first, captionCol);
                        string text = string.Format(caption ?? "{0}", groupValue);
                        // A caption given goes to the tree column, where the node's caption shows (Row.Caption).
                        SetData(node.Index, caption != null && tree.Column >= 0 ? tree.Column : captionCol, text, false);
                    }
                    SetData(node.Index, totalOn, Aggregate(function, first, last, totalOn), false);
                }
            }
            finally { EndUpdate(); }
            CountChanged();
        }

        string GroupKey(int r, int from, int to)
        {
            var sb = new System.Text.StringBuilder();
            for (int c = from; c <= to && c < cols.Count; c++) sb.Append(MergeText(r, c)).Append('\u0001');
            return sb.ToString();
        }

        Row FindSubtotalRow(int first, int last, int level, string key, bool above)
        {
            if (above) { for (int r = first - 1; r >= rows.Fixed && rows[r].isSubtotal; r--) if (rows[r].level == level && rows[r].subtotalKey == key) return rows[r]; }
            else { for (int r = last + 1; r < rows.Count && rows[r].isSubtotal; r++) if (rows[r].level == level && rows[r].subtotalKey == key) return rows[r]; }
            return null;
        }

        /// <summary>The aggregate of column col over the data rows first..last.</summary>
        double Aggregate(AggregateEnum function, int first, int last, int col)
        {
            var values = new List<double>();
            int count = 0;
            for (int r = first; r <= last; r++)
            {
                if (rows[r].isSubtotal) continue;
                GridCellData cell = CellAt(r, col, false);
                object v = cell == null ? null : cell.Data;
                if (v == null || v == DBNull.Value || (v is string && ((string)v).Length == 0)) continue;
                count++;
                double d;
                if (IsNumber(v, out d) || (v is string && double.TryParse((string)v, NumberStyles.Any, CultureInfo.CurrentCulture, out d))) values.Add(d);
            }
            switch (function)
            {
                case AggregateEnum.Count: return count;
                case AggregateEnum.Sum: return values.Sum();
                case AggregateEnum.Average: return values.Count == 0 ? 0 : values.Average();
                case AggregateEnum.Max: return values.Count == 0 ? 0 : values.Max();
                case AggregateEnum.Min: return values.Count == 0 ? 0 : values.Min();
                case AggregateEnum.Percent:
                    double all = Aggregate(AggregateEnum.Sum, rows.Fixed, rows.Count - 1, col);
                    return all == 0 ? 0 : values.Sum() / all;
                case AggregateEnum.Var: case AggregateEnum.Std:
                    if (values.Count < 2) return 0;
                    double mean = values.Average(), var = values.Sum(x => (x - mean) * (x - mean)) / (values.Count - 1);
                    return function == AggregateEnum.Var ? var : Math.Sqrt(var);
            }
            return 0;
        }

        // ---------------- auto-sizing ----------------
        public void AutoSizeCol(int col) { AutoSizeCols(0, col, rows.Count - 1, col, 0, AutoSizeFlags.None); }
        public void AutoSizeCols() { AutoSizeCols(0, 0, rows.Count - 1, cols.Count - 1, 0, AutoSizeFlags.None); }

        /// <summary>Widens or narrows columns c1..c2 to fit the text of rows r1..r2.</summary>
        public void AutoSizeCols(int r1, int c1, int r2, int c2, int extraSpace, AutoSizeFlags flags)
        {
            if (rows.Count == 0) return;
            r1 = Math.Max(0, r1); r2 = Math.Min(rows.Count - 1, r2); c1 = Math.Max(0, c1); c2 = Math.Min(cols.Count - 1, c2);
            using (Graphics g = CreateGraphics())
                for (int c = c1; c <= c2; c++)
                {
                    int w = 0;
                    for (int r = r1; r <= r2; r++)
                    {
                        if ((flags & AutoSizeFlags.IgnoreHidden) != 0 && !rows[r].Visible) continue;
                        if ((flags & AutoSizeFlags.IgnoreMerged) != 0 && !GetMergedRange(r, c).IsSingleCell) continue;
                        w = Math.Max(w, MeasureCell(g, r, c, 0).Width);
                    }
                    if (w > 0)
                    {
                        w += extraSpace;
                        if (cols.MinSize > 0) w = Math.Max(w, cols.MinSize);
                        if (cols.MaxSize > 0) w = Math.Min(w, cols.MaxSize);
                        cols[c].Width = w;
                    }
                }
        }

        public void AutoSizeRow(int row) { AutoSizeRows(row, 0, row, cols.Count - 1, 0, AutoSizeFlags.None); }
        public void AutoSizeRows() { AutoSizeRows(0, 0, rows.Count - 1, cols.Count - 1, 0, AutoSizeFlags.None); }

        /// <summary>Makes rows r1..r2 tall enough for the (wrapped) text of columns c1..c2.</summary>
        public void AutoSizeRows(int r1, int c1, int r2, int c2, int extraSpace, AutoSizeFlags flags)
        {
            if (cols.Count == 0) return;
            r1 = Math.Max(0, r1); r2 = Math.Min(rows.Count - 1, r2); c1 = Math.Max(0, c1); c2 = Math.Min(cols.Count - 1, c2);
            using (Graphics g = CreateGraphics())
                for (int r = r1; r <= r2; r++)
                {
                    int h = 0;
                    for (int c = c1; c <= c2; c++)
                    {
                        if ((flags & AutoSizeFlags.IgnoreHidden) != 0 && !cols[c].Visible) continue;
                        if ((flags & AutoSizeFlags.IgnoreMerged) != 0 && !GetMergedRange(r, c).IsSingleCell) continue;
                        CellStyle s = GetCellStyleDisplay(r, c);
                        h = Math.Max(h, MeasureCell(g, r, c, s.WordWrap ? cols[c].WidthDisplay : 0).Height);
                    }
                    if (h > 0)
                    {
                        h += extraSpace;
                        if (rows.MinSize > 0) h = Math.Max(h, rows.MinSize);
                        if (rows.MaxSize > 0) h = Math.Min(h, rows.MaxSize);
                        rows[r].Height = h;
                    }
                }
        }

        Size MeasureCell(Graphics g, int r, int c, int wrapWidth)
        {
            CellStyle s = GetCellStyleDisplay(r, c);
            string text = GetDataDisplay(r, c);
            var m = s.Margins;
            SizeF size = text.Length == 0 ? SizeF.Empty : wrapWidth > 0 ? g.MeasureString(text, s.Font, Math.Max(1, wrapWidth - m.Left - m.Right)) : g.MeasureString(text, s.Font);
            if (s.TextDirection != TextDirectionEnum.Normal) size = new SizeF(size.Height, size.Width);
            Image img = GetCellImage(r, c);
            int w = (int)Math.Ceiling(size.Width), h = (int)Math.Ceiling(size.Height);
            if (img != null) { w += img.Width + s.ImageSpacing; h = Math.Max(h, img.Height); }
            if (c == tree.Column) w += (Math.Max(0, rows[r].level) + 1) * tree.Indent;
            if (w == 0 && h == 0) return Size.Empty;
            return new Size(w + m.Left + m.Right + 2, h + m.Top + m.Bottom + 2);
        }

        // ---------------- filtering ----------------
        readonly Dictionary<int, string> filters = new Dictionary<int, string>();

        internal ColumnFilter FilterOf(int col) { string f; return filters.TryGetValue(col, out f) ? new ColumnFilter(f) : null; }
        string FilterText(int col) { string f; return filters.TryGetValue(col, out f) ? f : ""; }

        /// <summary>The column filters as XML: one Column element per filtered column with its text.</summary>
        [Browsable(false)]
        public string FilterDefinition
        {
            get
            {
                if (filters.Count == 0) return "";
                var doc = new XmlDocument();
                XmlElement root = doc.CreateElement("ColumnFilters");
                doc.AppendChild(root);
                foreach (var kv in filters)
                {
                    // This stub keeps one Contains text per column as an attribute. The library
                    // instead stores value and condition filters inside each ColumnFilter element.
                    // A library definition read here has no Contains attribute, so it gives an
                    // empty text that every row contains.
                    XmlElement e = doc.CreateElement("ColumnFilter");
                    e.SetAttribute("ColumnIndex", kv.Key.ToString(CultureInfo.InvariantCulture));
                    e.SetAttribute("Contains", kv.Value);
                    root.AppendChild(e);
                }
                return doc.OuterXml;
            }
            set
            {
                filters.Clear();
                if (!string.IsNullOrEmpty(value))
                {
                    var doc = new XmlDocument();
                    try { doc.LoadXml(value); } catch (XmlException) { doc = null; }
                    if (doc != null)
                        foreach (XmlElement e in doc.GetElementsByTagName("ColumnFilter"))
                        {
                            int c;
                            if (int.TryParse(e.GetAttribute("ColumnIndex"), out c)) filters[c] = e.GetAttribute("Contains");
                        }
                }
                ApplyFilter();
            }
        }

        /// <summary>Shows only the data rows whose text contains each filtered column's text; BeforeFilter may cancel.</summary>
        public void ApplyFilter()
        {
            var be = new CancelEventArgs();
            if (BeforeFilter != null) BeforeFilter(this, be);
            if (be.Cancel) return;
            for (int r = rows.Fixed; r < rows.Count; r++)
            {
                if (rows[r].isSubtotal) continue;
                // A row shows only when, for every filtered column that still exists, its display
                // text contains the filter text, ignoring case. For example, a filter "ab" keeps
                // "Cab" and drops "xa". The library's condition filters, such as comparisons, have
                // no counterpart here.
                bool show = true;
                foreach (var kv in filters)
                    if (kv.Key < cols.Count && GetDataDisplay(r, kv.Key).IndexOf(kv.Value, StringComparison.CurrentCultureIgnoreCase) < 0) { show = false; break; }
                rows[r].Visible = show;
            }
            LayoutChanged();
            if (AfterFilter != null) AfterFilter(this, EventArgs.Empty);
        }

        /// <summary>Asks for the column's filter text and applies it.</summary>
        public void EditFilter(int col)
        {
            // In place of the library's drop-down filter editor, this stub opens a one-line text
            // box under the column header. Pressing Enter triggers the zero-size OK button. An
            // empty text removes the column's filter.
            using (var f = new Form { Text = cols[col].Caption, FormBorderStyle = FormBorderStyle.FixedToolWindow, StartPosition = FormStartPosition.Manual, ClientSize = new Size(180, 28), ShowInTaskbar = false })
            {
                var tb = new TextBox { Dock = DockStyle.Fill, Text = FilterText(col) };
                var ok = new Button { DialogResult = DialogResult.OK, Width = 0, Height = 0 };
                f.Controls.Add(tb); f.Controls.Add(ok); f.AcceptButton = ok;
                Rectangle rc = GetCellRect(rows.Fixed - 1, col);
                f.Location = PointToScreen(new Point(rc.X, rc.Bottom));
                if (f.ShowDialog(FindForm()) != DialogResult.OK) return;
                if (tb.Text.Length == 0) filters.Remove(col); else filters[col] = tb.Text;
            }
            ApplyFilter();
        }

        // ---------------- data binding ----------------
        object dataSource;
        IList boundList;
        PropertyDescriptorCollection boundProps;

        /// <summary>A DataTable, DataView, BindingSource or list: its rows become the grid's rows, its fields its columns.</summary>
        [Browsable(false)]
        public object DataSource
        {
            get { return dataSource; }
            set
            {
                var old = boundList as IBindingList;
                if (old != null) old.ListChanged -= BoundListChanged;
                dataSource = value;
                boundList = value == null ? null : ListBindingHelper.GetList(value) as IList;
                var bl = boundList as IBindingList;
                if (bl != null) bl.ListChanged += BoundListChanged;
                LoadBoundData(true);
            }
        }

        // Rows follow their items: a deleted item takes its row (and the row's styles) along, an added
        // one gets a row of its own. Columns and their captions are made again only when the source is
        // set, reset or its fields change.
        void BoundListChanged(object sender, ListChangedEventArgs e)
        {
            if (loadingBound) return;
            int row = rows.Fixed + e.NewIndex;
            if (e.ListChangedType == ListChangedType.ItemDeleted && row < rows.Count) rows.Remove(row);
            if (e.ListChangedType == ListChangedType.ItemAdded && row <= rows.Count) rows.Insert(row);
            LoadBoundData(e.ListChangedType == ListChangedType.Reset || e.ListChangedType >= ListChangedType.PropertyDescriptorAdded);
        }
        bool loadingBound;

        void LoadBoundData(bool columns)
        {
            if (boundList == null) return;
            loadingBound = true;
            BeginUpdate();
            try
            {
                boundProps = ListBindingHelper.GetListItemProperties(dataSource);
                if (AutoGenerateColumns && columns)
                {
                    cols.Count = cols.Fixed + boundProps.Count;
                    for (int i = 0; i < boundProps.Count; i++)
                    {
                        Column c = cols[cols.Fixed + i];
                        c.Name = boundProps[i].Name;
                        c.DataType = boundProps[i].PropertyType;
                        if (rows.Fixed > 0) SetData(rows.Fixed - 1, c.Index, boundProps[i].DisplayName, false);
                    }
                }
                // AllowAddNew keeps an empty row at the end; a value typed in it adds an item
                rows.Count = rows.Fixed + boundList.Count + (AllowAddNew && boundList is IBindingList && ((IBindingList)boundList).AllowNew ? 1 : 0);
                if (rows.Count > rows.Fixed + boundList.Count) rows[rows.Count - 1].cells.Clear();
                for (int r = 0; r < boundList.Count; r++)
                    for (int c = cols.Fixed; c < cols.Count; c++)
                    {
                        PropertyDescriptor p = BoundProperty(c);
                        if (p != null) rows[rows.Fixed + r].GetCell(c, true).Data = p.GetValue(boundList[r]);
                    }
            }
            finally { EndUpdate(); loadingBound = false; }
        }

        PropertyDescriptor BoundProperty(int col)
        {
            if (boundProps == null) return null;
            string name = cols[col].Name;
            if (name != null) { PropertyDescriptor p = boundProps.Find(name, true); if (p != null) return p; }
            int i = col - cols.Fixed;
            return i >= 0 && i < boundProps.Count && AutoGenerateColumns ? boundProps[i] : null;
        }

        void BeginInvokeReload()
        {
            if (IsHandleCreated) BeginInvoke(new MethodInvoker(() => LoadBoundData(false))); else LoadBoundData(false);
        }

        /// <summary>Writes an edited value back to the bound item.</summary>
        void WriteBack(int row, int col, object value)
        {
            if (boundList == null || loadingBound || row < rows.Fixed || row - rows.Fixed > boundList.Count) return;
            PropertyDescriptor p = BoundProperty(col);
            if (p == null || p.IsReadOnly) return;
            bool adding = row - rows.Fixed == boundList.Count;
            var bl = boundList as IBindingList;
            if (adding && (!AllowAddNew || bl == null || !bl.AllowNew)) return;
            loadingBound = true;
            try
            {
                object item = adding ? bl.AddNew() : boundList[row - rows.Fixed];
                p.SetValue(item, value ?? DBNull.Value);
                if (adding && item is IEditableObject) ((IEditableObject)item).EndEdit();
                if (adding && bl is ICancelAddNew) ((ICancelAddNew)bl).EndNew(boundList.Count - 1);
            }
            catch (Exception) { }
            finally { loadingBound = false; }
            if (adding) BeginInvokeReload();
        }

        // ---------------- XML ----------------
        /// <summary>Writes counts, sizes and cell values (with their types) as XML.</summary>
        public void WriteXml(Stream stream)
        {
            var settings = new XmlWriterSettings { Indent = true, CloseOutput = false };
            using (XmlWriter w = XmlWriter.Create(stream, settings))
            {
                // This stub writes its own "Grid" layout, which ReadXml reads back. The library's
                // WriteXml writes the C1FlexGrid layout instead, and this stub reads only part of
                // that layout.
                w.WriteStartElement("Grid");
                w.WriteAttributeString("Rows", rows.Count.ToString(CultureInfo.InvariantCulture));
                w.WriteAttributeString("Cols", cols.Count.ToString(CultureInfo.InvariantCulture));
                w.WriteAttributeString("FixedRows", rows.Fixed.ToString(CultureInfo.InvariantCulture));
                w.WriteAttributeString("FixedCols", cols.Fixed.ToString(CultureInfo.InvariantCulture));
                w.WriteElementString("Styles", styles.BuildAll());
                foreach (Column c in cols.items)
                {
                    w.WriteStartElement("Col");
                    w.WriteAttributeString("Width", c.Width.ToString(CultureInfo.InvariantCulture));
                    w.WriteAttributeString("Visible", c.Visible.ToString());
                    if (c.Name != null) w.WriteAttributeString("Name", c.Name);
                    w.WriteEndElement();
                }
                foreach (Row r in rows.items)
                {
                    w.WriteStartElement("Row");
                    w.WriteAttributeString("Height", r.Height.ToString(CultureInfo.InvariantCulture));
                    w.WriteAttributeString("Visible", r.Visible.ToString());
                    for (int c = 0; c < r.cells.Count; c++)
                    {
                        GridCellData cell = r.cells[c];
                        if (cell == null || (cell.Data == null && cell.Style == null) || cell.Data is Image) continue;
                        w.WriteStartElement("Cell");
                        w.WriteAttributeString("Col", c.ToString(CultureInfo.InvariantCulture));
                        if (cell.Style != null) w.WriteAttributeString("Style", cell.Style.Name);
                        if (cell.Data != null && cell.Data != DBNull.Value)
                        {
                            w.WriteAttributeString("Type", cell.Data.GetType().FullName);
                            w.WriteString(Convert.ToString(cell.Data, CultureInfo.InvariantCulture));
                        }
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                w.WriteEndElement();
            }
        }

        /// <summary>Reads what WriteXml wrote, or a grid in the library's own XML layout (C1FlexGrid root).</summary>
        public void ReadXml(Stream stream)
        {
            if (stream.CanSeek && stream.Position == stream.Length) stream.Position = 0;
            var doc = new XmlDocument();
            doc.Load(stream);
            XmlElement root = doc.DocumentElement;
            if (root.Name == "C1FlexGrid") { ReadGridLayout(root); return; }
            BeginUpdate();
            try
            {
                Clear();
                rows.Count = int.Parse(root.GetAttribute("Rows"), CultureInfo.InvariantCulture);
                cols.Count = int.Parse(root.GetAttribute("Cols"), CultureInfo.InvariantCulture);
                rows.Fixed = int.Parse(root.GetAttribute("FixedRows"), CultureInfo.InvariantCulture);
                cols.Fixed = int.Parse(root.GetAttribute("FixedCols"), CultureInfo.InvariantCulture);
                XmlNode st = root.SelectSingleNode("Styles");
                if (st != null) styles.ParseAll(st.InnerText);
                int ci = 0, ri = 0;
                foreach (XmlElement e in root.SelectNodes("Col"))
                {
                    Column c = cols[ci++];
                    c.Width = int.Parse(e.GetAttribute("Width"), CultureInfo.InvariantCulture);
                    c.Visible = bool.Parse(e.GetAttribute("Visible"));
                    if (e.HasAttribute("Name")) c.Name = e.GetAttribute("Name");
                }
                foreach (XmlElement e in root.SelectNodes("Row"))
                {
                    Row r = rows[ri++];
                    r.Height = int.Parse(e.GetAttribute("Height"), CultureInfo.InvariantCulture);
                    r.Visible = bool.Parse(e.GetAttribute("Visible"));
                    foreach (XmlElement ce in e.SelectNodes("Cell"))
                    {
                        GridCellData cell = r.GetCell(int.Parse(ce.GetAttribute("Col"), CultureInfo.InvariantCulture), true);
                        if (ce.HasAttribute("Style")) cell.Style = styles[ce.GetAttribute("Style")];
                        if (ce.HasAttribute("Type"))
                        {
                            Type t = Type.GetType(ce.GetAttribute("Type"));
                            try { cell.Data = t == null || t == typeof(string) ? ce.InnerText : Convert.ChangeType(ce.InnerText, t, CultureInfo.InvariantCulture); }
                            catch (Exception) { cell.Data = ce.InnerText; }
                        }
                    }
                }
            }
            finally { EndUpdate(); }
        }

        /// <summary>
        /// The library's layout: column and row counts with their fixed parts, the merging of the grid,
        /// its columns and rows, and cells by their "row,col" index with their data and user data.
        /// </summary>
        void ReadGridLayout(XmlElement root)
        {
            // Only the counts, the fixed parts, AllowMerging, the row and column merge flags, and
            // cell data and user data are taken from the layout. Sizes and styles stored in it are
            // left at their defaults, unlike the library's ReadXml, which restores them. A missing
            // Count or Fixed element makes SelectSingleNode give null, so number throws.
            Func<string, int> number = path => int.Parse(root.SelectSingleNode(path).InnerText, CultureInfo.InvariantCulture);
            BeginUpdate();
            try
            {
                Clear();
                cols.Count = number("ColumnInfo/Count");
                cols.Fixed = number("ColumnInfo/Fixed");
                rows.Count = number("RowInfo/Count");
                rows.Fixed = number("RowInfo/Fixed");
                XmlNode merging = root.SelectSingleNode("Control/AllowMerging");
                if (merging != null) AllowMerging = (AllowMergingEnum)Enum.Parse(typeof(AllowMergingEnum), merging.InnerText);
                foreach (XmlElement e in root.SelectNodes("Columns/Column|Rows/Row"))
                {
                    int i = int.Parse(e.GetAttribute("index"), CultureInfo.InvariantCulture);
                    RowCol rc = e.Name == "Column" ? (RowCol)cols[i] : rows[i];
                    rc.AllowMerging = e.SelectSingleNode("AllowMerging")?.InnerText == "True";
                }
                foreach (XmlElement e in root.SelectNodes("Cells/Cell"))
                {
                    string[] at = e.GetAttribute("index").Split(',');
                    int r = int.Parse(at[0], CultureInfo.InvariantCulture), c = int.Parse(at[1], CultureInfo.InvariantCulture);
                    this[r, c] = e.SelectSingleNode("Data")?.InnerText;
                    XmlNode user = e.SelectSingleNode("UserData");
                    if (user != null) SetUserData(r, c, user.InnerText);
                }
            }
            finally { EndUpdate(); }
        }

        // ---------------- Excel ----------------
        /// <summary>The names of the workbook's sheets.</summary>
        public string[] LoadExcelSheetNames(string fileName)
        {
            var names = new List<string>();
            using (var s = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (IExcelDataReader reader = ExcelReaderFactory.CreateReader(s))
                do names.Add(reader.Name); while (reader.NextResult());
            return names.ToArray();
        }

        /// <summary>Loads a sheet (the first when sheetName is empty): its cell A1 lands on the first scrollable cell.</summary>
        public void LoadExcel(string fileName, string sheetName)
        {
            var data = new List<object[]>();
            using (var s = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (IExcelDataReader reader = ExcelReaderFactory.CreateReader(s))
            {
                bool found = false;
                do
                {
                    if (string.IsNullOrEmpty(sheetName) || string.Equals(reader.Name, sheetName, StringComparison.OrdinalIgnoreCase))
                    {
                        found = true;
                        while (reader.Read())
                        {
                            var values = new object[reader.FieldCount];
                            for (int i = 0; i < values.Length; i++) values[i] = reader.GetValue(i);
                            data.Add(values);
                        }
                        break;
                    }
                } while (reader.NextResult());
                if (!found) throw new ArgumentException("No sheet named " + sheetName);
            }
            BeginUpdate();
            try
            {
                Clear();
                rows.Count = rows.Fixed + data.Count;
                cols.Count = cols.Fixed + (data.Count == 0 ? 0 : data.Max(d => d.Length));
                for (int r = 0; r < data.Count; r++)
                    for (int c = 0; c < data[r].Length; c++)
                        if (data[r][c] != null) rows[rows.Fixed + r].GetCell(cols.Fixed + c, true).Data = data[r][c];
            }
            finally { EndUpdate(); }
        }
    }
}
