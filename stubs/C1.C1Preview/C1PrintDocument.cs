// Stand-in for the print document library's document: written from the calls the program makes,
// not the maker's library. Between StartDoc and EndDoc each rendered block is placed on pages at
// once (Generate places the Body's blocks); pages are drawn and printed with System.Drawing.Printing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;

namespace C1.C1Preview
{
    public class Page
    {
        internal readonly List<Action<Graphics>> Drawing = new List<Action<Graphics>>();
        internal SizeF Size;
        public int Index { get; internal set; }
        public List<RenderFragment> Fragments { get; private set; } = new List<RenderFragment>();
    }

    public class PageCollection : IEnumerable<Page>
    {
        internal readonly List<Page> Items = new List<Page>();
        public int Count { get { return Items.Count; } }
        public Page this[int index] { get { return Items[index]; } }
        public int MaxPageX { get; internal set; }
        public int MaxPageY { get; internal set; }
        public IEnumerator<Page> GetEnumerator() { return Items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class C1PrintDocument : Component
    {
        private sealed class PageBreak : RenderObject { }

        private PageLayout _pageLayout;
        private readonly PageLayouts _pageLayouts = new PageLayouts();
        private readonly LayoutContext _ctx = new LayoutContext();
        private Page _page;
        private float _left, _top, _width, _bottom, _y;
        private bool _pageUsed;

        public C1PrintDocument() { }

        public event EventHandler DocumentStarting;

        public DocumentInfo DocumentInfo { get; private set; } = new DocumentInfo();
        public Style Style { get; private set; } = new Style();
        public RenderArea Body { get; private set; } = new RenderArea();
        public PageCollection Pages { get; private set; } = new PageCollection();
        public UnitTypeEnum DefaultUnit { get; set; } = UnitTypeEnum.Inch;
        public bool AllowNonReflowableDocs { get; set; }
        public bool IsGenerating { get; private set; }
        public bool IsStartEndDocMode { get; private set; }

        public PageLayouts PageLayouts
        {
            get { _pageLayouts.Default.PageSettings.Unit = DefaultUnit; return _pageLayouts; }
        }

        public PageLayout PageLayout
        {
            get { var l = _pageLayout ?? PageLayouts.Default; l.PageSettings.Unit = DefaultUnit; return l; }
            set { _pageLayout = value; }
        }

        private void Begin()
        {
            if (DocumentStarting != null) DocumentStarting(this, EventArgs.Empty);
            Pages = new PageCollection();
            _ctx.Unit = DefaultUnit;
            _ctx.DocFont = Style.Font;
            _page = null;
            IsGenerating = true;
        }

        public void StartDoc()
        {
            Begin();
            Body.Children.Clear();
            IsStartEndDocMode = true;
        }

        /// <summary>Raised when a generation ends, for the preview to show the new pages.</summary>
        internal event EventHandler PagesChanged;

        public void EndDoc()
        {
            if (_page == null) StartPage();
            IsStartEndDocMode = false;
            IsGenerating = false;
            if (PagesChanged != null) PagesChanged(this, EventArgs.Empty);
        }

        /// <summary>Lays the Body's blocks out on pages anew.</summary>
        public void Generate()
        {
            Begin();
            foreach (var o in Body.Children) Place(o);
            EndDoc();
        }

        public void RenderBlock(RenderObject obj)
        {
            obj.Document = this;
            Body.Children.Add(obj);
            if (IsStartEndDocMode) Place(obj);
        }

        public void RenderBlockText(string text) { RenderBlockText(text, Style); }

        public void RenderBlockText(string text, Style style)
        {
            var t = new RenderText(text, null, Color.Black, AlignHorzEnum.Left);
            t.Style.AssignNonInheritedFrom(style);
            RenderBlock(t);
        }

        public void RenderBlockImage(Image image, Unit width, Unit height, ImageAlign align)
        {
            RenderBlock(new RenderImage(image, align) { Width = width, Height = height });
        }

        /// <summary>Text at a place of the current page, not in the flow of blocks.</summary>
        public void RenderDirectText(Unit x, Unit y, string text, Unit width, Font font, Color color, AlignHorzEnum align)
        {
            RenderBlock(new RenderText(text, font, color, align) { DirectX = x, DirectY = y, Width = width });
        }

        public void NewPage() { RenderBlock(new PageBreak()); }

        public void Print(PrinterSettings printerSettings, bool showProgress)
        {
            using (PrintDocument pd = CreatePrintDocument())
            {
                pd.PrinterSettings = printerSettings;
                if (!showProgress) pd.PrintController = new StandardPrintController();
                pd.Print();
            }
        }

        protected override void Dispose(bool disposing) { base.Dispose(disposing); }

        // ---- layout ----

        private void StartPage()
        {
            PageLayout layout = Pages.Count == 0 && PageLayouts.FirstPage != null ? PageLayouts.FirstPage : PageLayout;
            C1PageSettings ps = layout.PageSettings;
            float pw = (ps.Landscape ? ps.PaperHeight : ps.PaperWidth) * 0.72f, ph = (ps.Landscape ? ps.PaperWidth : ps.PaperHeight) * 0.72f;
            _left = ps.Left * 0.72f; _width = pw - _left - ps.Right * 0.72f;
            float top = ps.Top * 0.72f, bottom = ph - ps.Bottom * 0.72f;
            _page = new Page { Index = Pages.Count, Size = new SizeF(pw, ph) };
            Pages.Items.Add(_page);
            _ctx.BodyHeight = bottom - top;
            if (layout.PageHeader != null)
            {
                RenderObject h = layout.PageHeader; float hh = (float)h.Measure(_ctx, _width), l = _left, w = _width, t0 = top;
                _page.Drawing.Add(g => h.Draw(g, _ctx, new RectangleF(l, t0, w, hh)));
                top += hh;
            }
            if (layout.PageFooter != null)
            {
                RenderObject f = layout.PageFooter; float fh = (float)f.Measure(_ctx, _width), l = _left, w = _width, b0 = bottom - fh;
                _page.Drawing.Add(g => f.Draw(g, _ctx, new RectangleF(l, b0, w, fh)));
                bottom -= fh;
            }
            _top = top; _bottom = bottom; _y = top; _pageUsed = false;
            _ctx.BodyHeight = Math.Max(10, bottom - top);
        }

        private void Place(RenderObject obj)
        {
            if (_page == null) StartPage();
            if (obj is PageBreak) { if (_pageUsed) StartPage(); return; }
            var text = obj as RenderText;
            if (text != null && text.DirectY.HasValue)
            {
                float x = (float)text.DirectX.Value.ToPoints(_ctx.Unit, _width, 0), y = _top + (float)text.DirectY.Value.ToPoints(_ctx.Unit, _bottom - _top, 0);
                float w = (float)text.ResolveWidth(_ctx, _width), h = (float)text.Measure(_ctx, w);
                _page.Drawing.Add(g => text.Draw(g, _ctx, new RectangleF(x, y, w, h)));
                _pageUsed = true;
                return;
            }
            RenderC1Printable printable = obj as RenderC1Printable;
            if (printable != null)
            {
                RenderObject content = printable.Build();
                if (content is RenderTable) { PlaceTable((RenderTable)content, printable); return; }
                if (content == null) return;
                obj = content;
            }
            if (obj is RenderTable) { PlaceTable((RenderTable)obj, null); return; }
            float bw = (float)obj.ResolveWidth(_ctx, _width), bh = (float)obj.Measure(_ctx, bw);
            if (_y + bh > _bottom && _pageUsed) { StartPage(); bh = (float)obj.Measure(_ctx, bw); }
            bh = Math.Min(bh, _bottom - _y);
            float bx = _left, by = _y;
            _page.Drawing.Add(g => obj.Draw(g, _ctx, new RectangleF(bx, by, bw, bh)));
            // Fragments in this stub are empty placeholders whose count follows the blocks and
            // table cells placed on the page. The library's fragments record where each part of a
            // render object lies on the page.
            var frag = new RenderFragment();
            if (printable != null) { frag = new RenderC1PrintableFragment(); frag.Children.Add(new RenderFragment()); }
            _page.Fragments.Add(frag);
            _y += bh;
            _pageUsed = true;
        }

        /// <summary>
        /// Places a table by rows; a table wider than the page and allowed to split is cut into
        /// column groups, each chunk of rows printing its groups on pages one after another.
        /// </summary>
        private void PlaceTable(RenderTable t, RenderC1Printable printable)
        {
            bool split = printable != null && printable.SplitHorzBehavior != SplitBehaviorEnum.Never;
            double[] widths = t.ColumnWidths(_ctx, _width, split);
            var groups = new List<List<int>>();
            double run = 0;
            for (int c = 0; c < widths.Length; c++)
            {
                if (groups.Count == 0 || run + widths[c] > _width && groups[groups.Count - 1].Count > 0) { groups.Add(new List<int>()); run = 0; }
                groups[groups.Count - 1].Add(c); run += widths[c];
            }
            if (groups.Count == 0) return;
            var heights = new double[t.Rows.VectorCount];
            for (int r = 0; r < heights.Length; r++) heights[r] = t.RowHeight(_ctx, r, widths);
            int row = 0, chunk = 0;
            while (row < heights.Length || chunk == 0)
            {
                float space = _bottom - _y;
                int end = row; double used = 0;
                while (end < heights.Length && (used + heights[end] <= space || end == row && !_pageUsed)) used += heights[end++];
                if (end == row && row < heights.Length) { StartPage(); continue; }
                for (int gi = 0; gi < groups.Count; gi++)
                {
                    if (gi > 0) StartPage();
                    var tf = new RenderTableFragment();
                    float y = _y;
                    for (int r = row; r < end; r++)
                    {
                        float x = _left, h = (float)heights[r];
                        foreach (int c in groups[gi])
                        {
                            int rr = r, cc = c; float xx = x, yy = y, ww = (float)widths[c], hh = h;
                            TableCell cell = t.Cells.Find(r, c);
                            if (cell != null)
                            {
                                // A merged cell spans the rows and columns it covers on this page.
                                for (int k = 1; k < cell.SpanCols && groups[gi].Contains(c + k); k++) ww += (float)widths[c + k];
                                for (int k = 1; k < cell.SpanRows && r + k < end; k++) hh += (float)heights[r + k];
                            }
                            if (cell == null || !cell.Covered || !OwnerShown(t, r, c, row, groups[gi]))
                                _page.Drawing.Add(g => t.DrawCell(g, _ctx, rr, cc, new RectangleF(xx, yy, ww, hh)));
                            tf.Children.Add(new RenderFragment());
                            x += (float)widths[c];
                        }
                        y += h;
                    }
                    RenderFragment frag = tf;
                    if (printable != null) { frag = new RenderC1PrintableFragment(); frag.Children.Add(tf); }
                    _page.Fragments.Add(frag);
                    _y = y; _pageUsed = true;
                }
                Pages.MaxPageX = Math.Max(Pages.MaxPageX, groups.Count - 1);
                Pages.MaxPageY = Math.Max(Pages.MaxPageY, chunk);
                row = end; chunk++;
                if (row < heights.Length) StartPage();
            }
        }

        /// <summary>Whether the merged cell covering (r, c) is drawn in this chunk of rows and group of columns.</summary>
        private static bool OwnerShown(RenderTable t, int r, int c, int firstRow, List<int> group)
        {
            for (int a = r; a >= 0; a--)
                for (int b = c; b >= 0; b--)
                {
                    TableCell o = t.Cells.Find(a, b);
                    if (o != null && !o.Covered && a + o.SpanRows > r && b + o.SpanCols > c) return a >= firstRow && group.Contains(b);
                }
            return false;
        }

        // ---- drawing ----

        internal void DrawPage(Graphics g, int index)
        {
            var state = g.Save();
            g.PageUnit = GraphicsUnit.Pixel;
            g.ScaleTransform(g.DpiX / 72f, g.DpiY / 72f);
            foreach (var a in Pages[index].Drawing) a(g);
            g.Restore(state);
        }

        /// <summary>A framework print document that draws these pages, for printing and the preview.</summary>
        internal PrintDocument CreatePrintDocument()
        {
            if (Pages.Count == 0 && !IsGenerating) Generate();
            var pd = new PrintDocument { DocumentName = DocumentInfo.Title ?? "" };
            pd.DefaultPageSettings = PageLayout.PageSettings.ToPageSettings();
            int next = 0;
            pd.BeginPrint += (s, e) => next = 0;
            pd.PrintPage += (s, e) =>
            {
                if (next < Pages.Count) DrawPage(e.Graphics, next);
                next++;
                e.HasMorePages = next < Pages.Count;
            };
            return pd;
        }
    }
}
