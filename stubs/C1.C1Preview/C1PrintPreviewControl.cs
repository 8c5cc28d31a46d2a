// Stand-in for the print preview control: written from the calls the program makes, not the
// maker's library. It draws a C1PrintDocument's pages itself (the framework's preview needs an
// installed printer under Mono), under a tool strip whose Print button prints them and whose Page Setup button changes the paper.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using C1.C1Preview;

namespace C1.Win.C1Preview
{
    public class C1PrintPreviewControl : UserControl, ISupportInitialize
    {
        public class PreviewToolBar
        {
            public ToolStrip ToolStrip { get; private set; } = new ToolStrip();
        }

        public class FileToolBar : PreviewToolBar
        {
            /// <summary>
            /// Open and Save stay disabled and have no click handlers in this stub, unlike the
            /// library's control, where they open a saved document and save the current one.
            /// </summary>
            public ToolStripButton Open { get; private set; } = new ToolStripButton("Open") { Enabled = false };
            public ToolStripButton Save { get; private set; } = new ToolStripButton("Save") { Enabled = false };
            public ToolStripButton PageSetup { get; private set; } = new ToolStripButton("Page Setup");
            public ToolStripButton Print { get; private set; } = new ToolStripButton("Print");
            public ToolStripButton Reflow { get; private set; } = new ToolStripButton("Reflow");
        }

        public class PreviewToolBars
        {
            public FileToolBar File { get; private set; } = new FileToolBar();
        }

        /// <summary>Draws the document's pages one under another, fitted to the pane's width.</summary>
        public class PreviewPaneControl : Panel
        {
            private C1PrintDocument _document;
            public PreviewPaneControl() { AutoScroll = true; DoubleBuffered = true; BackColor = SystemColors.AppWorkspace; }

            public C1PrintDocument Document
            {
                get { return _document; }
                set
                {
                    if (_document != null) _document.PagesChanged -= OnPagesChanged;
                    _document = value;
                    if (value != null) value.PagesChanged += OnPagesChanged;
                    if (value != null && value.Pages.Count == 0 && !value.IsGenerating) value.Generate();
                    Relayout();
                }
            }

            private void OnPagesChanged(object sender, EventArgs e) { if (!IsDisposed) Relayout(); }

            private float Zoom(Graphics g, Page p) { return Math.Max(0.05f, (ClientSize.Width - 30) / (p.Size.Width * g.DpiX / 72f)); }

            private void Relayout()
            {
                float h = 10;
                if (_document != null)
                    using (Graphics g = CreateGraphics())
                        foreach (Page p in _document.Pages) h += p.Size.Height * g.DpiY / 72f * Zoom(g, p) + 10;
                AutoScrollMinSize = new Size(0, (int)h);
                Invalidate();
            }

            protected override void OnResize(EventArgs e) { base.OnResize(e); Relayout(); }

            protected override void OnPaint(PaintEventArgs e)
            {
                base.OnPaint(e);
                if (_document == null) return;
                Graphics g = e.Graphics;
                float y = 10 + AutoScrollPosition.Y;
                foreach (Page p in _document.Pages)
                {
                    float z = Zoom(g, p), w = p.Size.Width * g.DpiX / 72f * z, h = p.Size.Height * g.DpiY / 72f * z;
                    if (y + h > 0 && y < ClientSize.Height)
                    {
                        g.FillRectangle(Brushes.White, 15, y, w, h);
                        g.DrawRectangle(Pens.Black, 15, y, w, h);
                        var state = g.Save();
                        g.TranslateTransform(15, y);
                        g.ScaleTransform(z, z);
                        _document.DrawPage(g, p.Index);
                        g.Restore(state);
                    }
                    y += h + 10;
                }
            }
        }

        public C1PrintPreviewControl()
        {
            PreviewPane = new PreviewPaneControl { Dock = DockStyle.Fill };
            Controls.Add(PreviewPane);
            ToolStrip strip = ToolBars.File.ToolStrip;
            strip.Dock = DockStyle.Top;
            strip.Items.AddRange(new ToolStripItem[] { ToolBars.File.Open, ToolBars.File.Save, ToolBars.File.PageSetup, ToolBars.File.Print, ToolBars.File.Reflow });
            Controls.Add(strip);
            ToolBars.File.Print.Click += (s, e) => PrintDocument();
            // Reflow here only sets the same document again: the pane lays the pages out anew and
            // generates only a document that has no pages and is not generating. The library's
            // Reflow regenerates the document with its current page settings.
            ToolBars.File.Reflow.Click += (s, e) => Document = Document;
            ToolBars.File.PageSetup.Click += (s, e) => PageSetup();
        }

        public PreviewPaneControl PreviewPane { get; private set; }
        public PreviewToolBars ToolBars { get; private set; } = new PreviewToolBars();
        /// <summary>
        /// The outline, search and thumbnail panes are hidden and never added to the control in
        /// this stub, while the library's control shows them beside the pages.
        /// </summary>
        public TreeView PreviewOutlineView { get; private set; } = new TreeView { Visible = false };
        public Panel PreviewTextSearchPanel { get; private set; } = new Panel { Visible = false };
        public Panel PreviewThumbnailView { get; private set; } = new Panel { Visible = false };

        public C1PrintDocument Document { get { return PreviewPane.Document; } set { PreviewPane.Document = value; } }

        private void PrintDocument()
        {
            var d = Document;
            if (d == null) return;
            using (var dlg = new PrintDialog { PrinterSettings = d.PageLayout.PageSettings.ToPageSettings().PrinterSettings })
                if (dlg.ShowDialog(this) == DialogResult.OK) d.Print(dlg.PrinterSettings, true);
        }

        private void PageSetup()
        {
            var d = Document;
            if (d == null) return;
            C1PageSettings ps = d.PageLayout.PageSettings;
            using (var dlg = new PageSetupDialog { PageSettings = ps.ToPageSettings() })
            {
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                ps.Landscape = dlg.PageSettings.Landscape;
                ps.PaperWidth = dlg.PageSettings.PaperSize.Width; ps.PaperHeight = dlg.PageSettings.PaperSize.Height;
                ps.Left = dlg.PageSettings.Margins.Left; ps.Right = dlg.PageSettings.Margins.Right;
                ps.Top = dlg.PageSettings.Margins.Top; ps.Bottom = dlg.PageSettings.Margins.Bottom;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
