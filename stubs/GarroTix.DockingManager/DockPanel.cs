// Stand-in for the missing docking library GarroTix.DockingManager: a panel that docks its contents
// in panes on its left, right, top and bottom edges (auto-hide simply docks) and tabs documents in
// the middle, and saves and loads that layout as an XML file.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;

namespace GarroTix.DockingManager
{
    /// <summary>
    /// Keeps every content and pane, an area with a splitter on each edge sized by a portion (a
    /// share of the panel below 1, otherwise pixels), and a filling document area that panes join
    /// by their dock state. UpdateLayout disposes panes left empty, hides edges with nothing shown
    /// and splits each area's length among its shown panes by weight. Activation passes through
    /// SetActiveContent; ActiveDocument is derived on each read, and ActiveDocumentChanged fires
    /// only when it differs from the one seen last. LoadFromXml rebuilds the saved layout with
    /// Loading set, so tab selection and focus do not activate contents meanwhile.
    /// </summary>
    public class DockPanel : Panel
    {
        readonly List<DockContent> contents = new List<DockContent>();
        readonly List<DockPane> panes = new List<DockPane>();
        readonly Dictionary<DockStyle, Panel> areas = new Dictionary<DockStyle, Panel>();
        readonly Dictionary<DockStyle, Splitter> splitters = new Dictionary<DockStyle, Splitter>();
        readonly Dictionary<DockStyle, double> portions = new Dictionary<DockStyle, double>();
        readonly Panel documentArea = new Panel { Dock = DockStyle.Fill };
        DockContent activeContent;

        public DockPanel()
        {
            Controls.Add(documentArea);
            documentArea.Layout += (s, e) => LayoutPanes(documentArea, false);
            foreach (var edge in new[] { DockStyle.Top, DockStyle.Bottom, DockStyle.Left, DockStyle.Right })
            {
                var area = new Panel { Dock = edge, Visible = false };
                bool vertical = edge == DockStyle.Left || edge == DockStyle.Right;
                area.Layout += (s, e) => LayoutPanes(area, vertical);
                splitters[edge] = new Splitter { Dock = edge, Visible = false };
                splitters[edge].SplitterMoved += (s, e) => KeepPortion(edge);
                Controls.Add(splitters[edge]);
                Controls.Add(area);
                areas[edge] = area;
                portions[edge] = 0.25;
            }
        }

        public event EventHandler ActiveContentChanged;
        /// <summary>The active document changed: another tab chosen, a document opened or closed.</summary>
        public event EventHandler ActiveDocumentChanged;
        IDockContent lastDocument;

        public IDockContent ActiveAutoHideContent { get; set; }
        public DocumentStyle DocumentStyle { get; set; }
        public Skins Skins { get; set; }
        public bool ShowDocumentIcon { get; set; }
        public double DockLeftPortion { get { return portions[DockStyle.Left]; } set { SetPortion(DockStyle.Left, value); } }
        public double DockRightPortion { get { return portions[DockStyle.Right]; } set { SetPortion(DockStyle.Right, value); } }
        public double DockTopPortion { get { return portions[DockStyle.Top]; } set { SetPortion(DockStyle.Top, value); } }
        public double DockBottomPortion { get { return portions[DockStyle.Bottom]; } set { SetPortion(DockStyle.Bottom, value); } }

        /// <summary>The content activated last, in any state.</summary>
        public IDockContent ActiveContent { get { return activeContent; } }

        /// <summary>The shown tab of the document pane activated last.</summary>
        public IDockContent ActiveDocument
        {
            get
            {
                var pane = activeContent != null && activeContent.PanelPane != null && activeContent.PanelPane.DockState == DockState.Document
                    ? activeContent.PanelPane : panes.FirstOrDefault(p => p.DockState == DockState.Document && p.HasVisibleContent);
                return pane == null ? null : pane.ActiveContent;
            }
        }

        public Form ActiveForm { get { return ActiveDocument == null ? null : ActiveDocument.DockHandler.Form; } }
        public bool HasActiveForm { get { return ActiveForm != null; } }

        /// <summary>The contents of the document panes, hidden ones included.</summary>
        public IDockContent[] Documents
        {
            get { return contents.Where(c => c.PanelPane != null && c.PanelPane.DockState == DockState.Document).ToArray(); }
        }

        public int DocumentsCount { get { return Documents.Length; } }

        internal bool Loading { get; private set; }
        internal List<DockContent> Contents { get { return contents; } }

        void SetPortion(DockStyle edge, double value)
        {
            portions[edge] = value;
            SizeArea(edge);
        }

        void SizeArea(DockStyle edge)
        {
            double portion = portions[edge];
            bool vertical = edge == DockStyle.Left || edge == DockStyle.Right;
            int length = vertical ? Width : Height;
            int size = (int)(portion < 1 ? portion * length : portion);
            if (vertical) areas[edge].Width = size; else areas[edge].Height = size;
        }

        /// <summary>After a splitter drag the edge keeps its new share of the panel.</summary>
        void KeepPortion(DockStyle edge)
        {
            bool vertical = edge == DockStyle.Left || edge == DockStyle.Right;
            double length = vertical ? Width : Height;
            if (portions[edge] < 1 && length > 0) portions[edge] = (vertical ? areas[edge].Width : areas[edge].Height) / length;
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            foreach (var edge in areas.Keys) SizeArea(edge);
            base.OnSizeChanged(e);
        }

        static DockStyle EdgeOf(DockState state)
        {
            switch (state)
            {
                case DockState.DockLeft: case DockState.DockLeftAutoHide: return DockStyle.Left;
                case DockState.DockRight: case DockState.DockRightAutoHide: return DockStyle.Right;
                case DockState.DockTop: case DockState.DockTopAutoHide: return DockStyle.Top;
                case DockState.DockBottom: case DockState.DockBottomAutoHide: return DockStyle.Bottom;
                default: return DockStyle.Fill;
            }
        }

        /// <summary>The pane a content docked in this state joins: documents share the active
        /// document pane, every other state gets a new pane on its edge.</summary>
        internal DockPane PaneFor(DockState state)
        {
            if (state == DockState.Document)
            {
                var active = ActiveDocument;
                var pane = active != null ? active.DockHandler.PanelPane : panes.FirstOrDefault(p => p.DockState == state);
                if (pane != null) return pane;
            }
            return NewPane(state, null);
        }

        /// <summary>A new pane on the state's edge, after the given pane or at the end.</summary>
        internal DockPane NewPane(DockState state, DockPane after)
        {
            var pane = new DockPane(this, state);
            var edge = EdgeOf(state);
            var area = edge == DockStyle.Fill ? documentArea : areas[edge];
            panes.Insert(after == null ? panes.Count : panes.IndexOf(after) + 1, pane);
            area.Controls.Add(pane);
            return pane;
        }

        /// <summary>Drops panes left empty, hides panes and edges with nothing shown, lays out.</summary>
        internal void UpdateLayout()
        {
            foreach (var pane in panes.Where(p => p.Contents.Count == 0).ToList())
            {
                panes.Remove(pane);
                pane.Parent.Controls.Remove(pane);
                pane.Dispose();
            }
            foreach (var pane in panes) pane.Visible = pane.HasVisibleContent;
            foreach (var edge in areas.Keys)
            {
                bool shown = panes.Any(p => p.Parent == areas[edge] && p.HasVisibleContent);
                areas[edge].Visible = splitters[edge].Visible = shown;
                areas[edge].PerformLayout();
            }
            documentArea.PerformLayout();
        }

        void LayoutPanes(Panel area, bool vertical)
        {
            var shown = panes.Where(p => p.Parent == area && p.HasVisibleContent).ToList();
            double total = shown.Sum(p => p.Weight), done = 0;
            int length = vertical ? area.ClientSize.Height : area.ClientSize.Width;
            foreach (var pane in shown)
            {
                int start = (int)(length * done / total);
                done += pane.Weight;
                int size = (int)(length * done / total) - start;
                pane.Bounds = vertical ? new Rectangle(0, start, area.ClientSize.Width, size) : new Rectangle(start, 0, size, area.ClientSize.Height);
            }
        }

        internal void SetActiveContent(DockContent content)
        {
            if (content == activeContent) return;
            activeContent = content;
            if (content != null) content.RaiseActivated();
            if (ActiveContentChanged != null) ActiveContentChanged(this, EventArgs.Empty);
            CheckActiveDocument();
        }

        void CheckActiveDocument()
        {
            var document = ActiveDocument;
            if (document == lastDocument) return;
            lastDocument = document;
            if (ActiveDocumentChanged != null) ActiveDocumentChanged(this, EventArgs.Empty);
        }

        /// <summary>Called when a content is hidden or leaves: the shown tab of its pane, else the
        /// active document, becomes active; a document leaving while a tool pane is active still
        /// changes the active document.</summary>
        internal void ContentLeft(DockContent content, DockPane pane)
        {
            if (activeContent != content) { CheckActiveDocument(); return; }
            activeContent = null;
            var next = (pane != null ? pane.ActiveContent : null) ?? (DockContent)ActiveDocument;
            if (next != null && next != content) SetActiveContent(next);
            else if (ActiveContentChanged != null) ActiveContentChanged(this, EventArgs.Empty);
            CheckActiveDocument();
        }

        /// <summary>Writes the edge sizes and each pane's state, size share, shown tab and contents,
        /// a content by its type name.</summary>
        public void SaveAsXml(string fileName, Encoding encoding)
        {
            var root = new XElement("DockPanel");
            foreach (var edge in areas.Keys) root.SetAttributeValue(edge + "Portion", portions[edge]);
            foreach (var pane in panes)
            {
                root.Add(new XElement("Pane", new XAttribute("DockState", pane.DockState), new XAttribute("Weight", pane.Weight),
                    new XAttribute("Selected", pane.Contents.IndexOf(pane.ActiveContent)),
                    pane.Contents.Select(c => new XElement("Content", new XAttribute("PersistString", c.GetType().FullName),
                        new XAttribute("IsHidden", c.DockHandler.IsHidden)))));
            }
            using (var writer = XmlWriter.Create(fileName, new XmlWriterSettings { Encoding = encoding, Indent = true }))
                root.Save(writer);
        }

        /// <summary>Rebuilds the saved panes; each content comes from the given delegate, and one
        /// it answers Nothing for is left out.</summary>
        public void LoadFromXml(string fileName, DeserializeDockContent deserializeContent)
        {
            var root = XElement.Load(fileName);
            foreach (var edge in areas.Keys)
            {
                var portion = root.Attribute(edge + "Portion");
                if (portion != null) SetPortion(edge, double.Parse(portion.Value, CultureInfo.InvariantCulture));
            }
            Loading = true;
            try
            {
                foreach (var paneElement in root.Elements("Pane"))
                {
                    var state = (DockState)Enum.Parse(typeof(DockState), paneElement.Attribute("DockState").Value);
                    DockPane pane = null;
                    DockContent selected = null;
                    int index = 0, selectedIndex = int.Parse(paneElement.Attribute("Selected").Value);
                    foreach (var element in paneElement.Elements("Content"))
                    {
                        var content = deserializeContent(element.Attribute("PersistString").Value) as DockContent;
                        if (index++ == selectedIndex) selected = content;
                        if (content == null) continue;
                        content.DockPanel = this;
                        if (pane == null) pane = NewPane(state, null);
                        content.Place(pane, -1, bool.Parse(element.Attribute("IsHidden").Value));
                    }
                    if (pane == null) continue;
                    pane.Weight = double.Parse(paneElement.Attribute("Weight").Value, CultureInfo.InvariantCulture);
                    if (selected != null && !selected.IsHidden) pane.SelectedTab = selected.Page;
                }
            }
            finally { Loading = false; }
            UpdateLayout();
        }
    }
}
