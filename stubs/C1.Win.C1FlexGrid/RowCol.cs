// Stand-in for the ComponentOne grid: rows, columns, their collections and tree nodes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns share.</summary>
    public abstract class RowCol
    {
        internal C1FlexGridBase grid;
        internal int index;
        bool visible = true;
        CellStyle style;

        public int Index { get { return index; } }
        public bool Visible { get { return visible; } set { if (visible != value) { visible = value; Changed(); } } }
        public bool AllowMerging { get; set; }
        public bool AllowEditing { get; set; } = true;
        public bool AllowResizing { get; set; } = true;
        internal bool AllowDragging = true, AllowSorting = true;
        public object UserData { get; set; }
        public Type DataType { get; set; }
        public string Format { get { return style == null ? "" : style.Format; } set { StyleNew.Format = value; } }
        public string ComboList { get; set; }
        public TextAlignEnum TextAlign { get { return StyleDisplay.TextAlign; } set { StyleNew.TextAlign = value; } }
        internal abstract bool IsFixed { get; }

        /// <summary>The style set on this row or column, Nothing if none.</summary>
        public CellStyle Style { get { return style; } set { style = value; Changed(); } }

        /// <summary>The style of this row or column, made when there is none.</summary>
        public CellStyle StyleNew
        {
            get
            {
                if (style == null && grid != null)
                    style = grid.Styles.Add("_" + GetType().Name + "_" + Guid.NewGuid().ToString("N"));
                return style;
            }
        }

        public CellStyle StyleDisplay
        {
            get { return style ?? (grid == null ? null : (IsFixed ? grid.Styles.Fixed : grid.Styles.Normal)); }
        }

        public abstract bool Selected { get; set; }

        internal void Changed() { if (grid != null) grid.LayoutChanged(); }
    }

    /// <summary>A grid row; holds its cells.</summary>
    public class Row : RowCol
    {
        internal readonly List<GridCellData> cells = new List<GridCellData>();
        int height = -1;
        internal bool isNode;
        internal int level;
        internal bool collapsed;
        internal bool isSubtotal;
        internal string subtotalKey;
        Node node;

        /// <summary>The row's height; the collection's DefaultSize until one is set (-1 sets it back).</summary>
        public int Height { get { return height < 0 && grid != null ? grid.Rows.DefaultSize : height; } set { height = value; Changed(); } }

        public int HeightDisplay
        {
            get
            {
                if (!Visible || grid == null) return 0;
                return height < 0 ? grid.Rows.DefaultSize : height;
            }
            set { Height = value; }
        }

        internal override bool IsFixed { get { return grid != null && index < grid.Rows.Fixed; } }

        public bool IsNode
        {
            get { return isNode; }
            set { isNode = value; Changed(); }
        }

        /// <summary>The node of this row (the row itself when it is a node row, else its parent node).</summary>
        public Node Node
        {
            get
            {
                if (isNode) return node ?? (node = new Node(this));
                return grid == null ? null : grid.ParentNodeOf(index);
            }
        }

        /// <summary>The text of the row's first cell.</summary>
        public string Caption
        {
            get { return Convert.ToString(grid.GetData(index, 0)); }
            set { grid.SetData(index, 0, value); }
        }

        public override bool Selected
        {
            get { var s = grid.Selection; return index >= s.TopRow && index <= s.BottomRow && s.LeftCol <= grid.Cols.Fixed && s.RightCol == grid.Cols.Count - 1; }
            // Setting False does nothing in this stub, and True replaces the whole selection with
            // one range over this row's cells from the first scrollable column to the last. In the
            // ComponentOne grid, in ListBox selection mode, False deselects the row and True adds
            // it to the rows already selected.
            set { if (value) grid.Select(index, grid.Cols.Fixed, index, grid.Cols.Count - 1); }
        }

        internal GridCellData GetCell(int col, bool create)
        {
            if (col < cells.Count && cells[col] != null) return cells[col];
            if (!create) return null;
            while (cells.Count <= col) cells.Add(null);
            return cells[col] = new GridCellData();
        }
    }

    /// <summary>A grid column.</summary>
    public class Column : RowCol
    {
        int width = -1;
        string name;

        /// <summary>The column's width; the collection's DefaultSize until one is set (-1 sets it back).</summary>
        public int Width { get { return width < 0 && grid != null ? grid.Cols.DefaultSize : width; } set { width = value; Changed(); } }
        internal bool HasWidth { get { return width >= 0; } }

        public int WidthDisplay
        {
            get
            {
                if (!Visible || grid == null) return 0;
                return width < 0 ? grid.Cols.DefaultSize : width;
            }
            set { Width = value; }
        }

        internal override bool IsFixed { get { return grid != null && index < grid.Cols.Fixed; } }

        public string Name { get { return name; } set { name = value; } }

        /// <summary>The text of the column's first (header) cell.</summary>
        public string Caption
        {
            get { return grid.Rows.Count > 0 ? Convert.ToString(grid.GetData(0, index)) : ""; }
            set { if (grid.Rows.Count > 0) grid.SetData(0, index, value, false); }
        }

        /// <summary>The filter applied to this column, Nothing when none.</summary>
        public ColumnFilter ActiveFilter { get { return grid.FilterOf(index); } }

        public override bool Selected
        {
            get { var s = grid.Selection; return index >= s.LeftCol && index <= s.RightCol && s.TopRow <= grid.Rows.Fixed && s.BottomRow == grid.Rows.Count - 1; }
            set { if (value) grid.Select(grid.Rows.Fixed, index, grid.Rows.Count - 1, index); }
        }

        public void Move(int newIndex) { grid.Cols.Move(index, newIndex); }

        /// <summary>Left and right edges in the grid's client coordinates.</summary>
        public int Right { get { return grid.ColLeft(index) + WidthDisplay; } }
    }

    /// <summary>The content of one cell.</summary>
    internal sealed class GridCellData
    {
        public object Data;
        public CellStyle Style;
        public object UserData;
        public Image Image;
    }

    /// <summary>What the row and column collections share.</summary>
    public abstract class RowColCollection<T> : IEnumerable where T : RowCol
    {
        internal readonly List<T> items = new List<T>();
        internal readonly C1FlexGridBase grid;
        int fixedCount, frozen, defaultSize;

        internal RowColCollection(C1FlexGridBase grid, int defaultSize) { this.grid = grid; this.defaultSize = defaultSize; }

        internal abstract T Make();
        internal virtual void OnInserted(int index) { }
        internal virtual void OnRemoved(int index) { }
        internal virtual void OnMoved(int from, int to) { }

        public int Count
        {
            get { return items.Count; }
            set
            {
                if (value < 0) value = 0;
                while (items.Count > value) RemoveAt(items.Count - 1, false);
                while (items.Count < value) InsertAt(items.Count, false);
                grid.CountChanged();
            }
        }

        public int Fixed
        {
            get { return fixedCount; }
            set { fixedCount = Math.Max(0, value); if (Count < fixedCount) Count = fixedCount; grid.CountChanged(); }
        }

        public int Frozen { get { return frozen; } set { frozen = Math.Max(0, value); grid.LayoutChanged(); } }
        public int DefaultSize { get { return defaultSize; } set { defaultSize = value; grid.LayoutChanged(); } }
        public int MinSize { get; set; }
        public int MaxSize { get; set; }

        public T this[int index] { get { return items[index]; } }

        public T Add() { return InsertAt(items.Count, true); }
        public T Insert(int index) { return InsertAt(index, true); }
        public void Remove(int index) { RemoveAt(index, true); }

        internal T InsertAt(int index, bool notify)
        {
            T item = Make();
            item.grid = grid;
            items.Insert(index, item);
            Renumber(index);
            OnInserted(index);
            if (notify) grid.CountChanged();
            return item;
        }

        internal void RemoveAt(int index, bool notify)
        {
            items.RemoveAt(index);
            Renumber(index);
            OnRemoved(index);
            if (notify) grid.CountChanged();
        }

        public void Move(int from, int to)
        {
            if (from == to) return;
            T item = items[from];
            items.RemoveAt(from);
            items.Insert(to, item);
            Renumber(Math.Min(from, to));
            OnMoved(from, to);
            grid.LayoutChanged();
        }

        /// <summary>Puts the items in a new order (used by sorting).</summary>
        internal void Reorder(int start, IList<T> ordered)
        {
            for (int i = 0; i < ordered.Count; i++) items[start + i] = ordered[i];
            Renumber(start);
        }

        internal void Renumber(int from) { for (int i = from; i < items.Count; i++) items[i].index = i; }

        /// <summary>Pixel position of an item's start, counted from the first item.</summary>
        internal int Position(int index)
        {
            int p = 0;
            for (int i = 0; i < index && i < items.Count; i++) p += SizeOf(items[i]);
            return p;
        }

        internal abstract int SizeOf(T item);

        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class RowCollection : RowColCollection<Row>
    {
        internal RowCollection(C1FlexGridBase grid) : base(grid, 17) { }
        internal override Row Make() { return new Row(); }
        internal override int SizeOf(Row item) { return item.HeightDisplay; }
        internal override void OnInserted(int index) { grid.RowsInserted(index); }
        internal override void OnRemoved(int index) { grid.RowsRemoved(index); }
    }

    public class ColumnCollection : RowColCollection<Column>
    {
        internal ColumnCollection(C1FlexGridBase grid) : base(grid, 75) { }
        internal override Column Make() { return new Column(); }
        internal override int SizeOf(Column item) { return item.WidthDisplay; }

        public Column this[string name]
        {
            get
            {
                foreach (Column c in items) if (string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)) return c;
                return null;
            }
        }

        internal override void OnInserted(int index)
        {
            foreach (Row r in grid.Rows.items) if (index < r.cells.Count) r.cells.Insert(index, null);
            grid.ColsInserted(index);
        }

        internal override void OnRemoved(int index)
        {
            foreach (Row r in grid.Rows.items) if (index < r.cells.Count) r.cells.RemoveAt(index);
            grid.ColsRemoved(index);
        }

        internal override void OnMoved(int from, int to)
        {
            foreach (Row r in grid.Rows.items)
            {
                GridCellData c = r.GetCell(from, false);
                if (from < r.cells.Count) r.cells.RemoveAt(from);
                while (r.cells.Count < to) r.cells.Add(null);
                r.cells.Insert(to, c);
            }
        }
    }

    /// <summary>A node row of the grid's outline tree.</summary>
    public class Node
    {
        readonly Row row;
        readonly C1FlexGridBase grid;
        internal Node(Row row) { this.row = row; grid = row.grid; }

        public Row Row { get { return row; } }
        public int Level { get { return row.level; } set { row.level = value; row.Changed(); } }

        public bool Expanded { get { return !row.collapsed; } set { grid.SetCollapsed(row, !value); } }

        List<Node> Children
        {
            get
            {
                var list = new List<Node>();
                int first, last;
                grid.NodeSpan(row, out first, out last);
                int min = int.MaxValue;
                for (int i = first; i <= last; i++) { Row r = grid.Rows[i]; if (r.isNode && r.level > row.level) min = Math.Min(min, r.level); }
                for (int i = first; i <= last; i++) { Row r = grid.Rows[i]; if (r.isNode && r.level == min) list.Add(r.Node); }
                return list;
            }
        }

        public Node FirstChild { get { var c = Children; return c.Count == 0 ? null : c[0]; } }
        public Node LastChild { get { var c = Children; return c.Count == 0 ? null : c[c.Count - 1]; } }
    }

    /// <summary>A column's filter: the rows shown are those whose text contains Text.</summary>
    public class ColumnFilter
    {
        internal ColumnFilter(string text) { Text = text; }
        public string Text { get; private set; }
        public bool IsActive { get { return !string.IsNullOrEmpty(Text); } }
    }

    /// <summary>How the grid shows its outline tree.</summary>
    public class GridTree
    {
        readonly C1FlexGridBase grid;
        int column = -1;
        internal GridTree(C1FlexGridBase grid) { this.grid = grid; }

        public int Column { get { return column; } set { column = value; grid.Invalidate(); } }
        public TreeStyleFlags Style { get; set; } = TreeStyleFlags.Complete;
        public Color LineColor { get; set; } = Color.DarkGray;
        internal int Indent = 12;

        /// <summary>Expands nodes up to level, collapses the deeper ones (-1 collapses all).</summary>
        public void Show(int level)
        {
            grid.BeginUpdate();
            foreach (Row r in grid.Rows.items) if (r.isNode) grid.SetCollapsed(r, r.level >= level);
            grid.EndUpdate();
        }
    }
}
