// Stand-in for the ComponentOne ribbon, its tabs and groups, status bar and ribbon form
// (C1.Win.C1Ribbon), which no registry serves. Only the members the program calls, written from
// its callers. The ribbon is a panel docked at the top: a tool strip row with the application
// menu and the quick access items, a row with one button per tab and the config tool bar at the
// right, and below it the groups of the selected tab, each a tool strip over its caption.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Ribbon
{
    /// <summary>
    /// A plain Windows Forms form in this stub, unlike the library's ribbon form, whose caption bar
    /// is drawn in the Office style of its ribbon.
    /// </summary>
    public class C1RibbonForm : Form
    {
        private VisualStyle visualStyle = VisualStyle.Office2007Blue;

        /// <summary>The style of the form's ribbons, which take its colours.</summary>
        public VisualStyle VisualStyle
        {
            get => visualStyle;
            set { visualStyle = value; foreach (C1Ribbon ribbon in Controls.OfType<C1Ribbon>()) ribbon.VisualStyle = value; }
        }
        public VisualStyle VisualStyleHolder { get => VisualStyle; set => VisualStyle = value; }
        /// <summary>The form's background colour (the form's BackColor).</summary>
        public System.Drawing.Color BackgroundColor { get => BackColor; set => BackColor = value; }
    }

    public class RibbonTabCollection : RibbonCollectionBase<RibbonTab>
    {
        internal RibbonTabCollection(IItemOwner owner) : base(owner, true) { }
    }

    public class RibbonGroupCollection : RibbonCollectionBase<RibbonGroup>
    {
        internal RibbonGroupCollection(IItemOwner owner) : base(owner, true) { }
    }

    /// <summary>A group: its items in one tool strip with the group's text below.</summary>
    public class RibbonGroup : RibbonItem
    {
        private FlowLayoutPanel panel;
        private ToolStrip strip;
        private Label caption;

        public RibbonGroup() { Items = new RibbonItemCollection(this); }
        public RibbonGroup(string text) : this() { Text = text; }

        public RibbonItemCollection Items { get; }

        internal ToolStrip Strip { get { _ = Panel; return strip; } }

        internal Control Panel
        {
            get
            {
                if (panel != null) return panel;
                panel = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Margin = new Padding(2, 2, 2, 0) };
                strip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.None, AutoSize = true, CanOverflow = false, Margin = Padding.Empty };
                caption = new Label { AutoSize = false, Height = 15, TextAlign = ContentAlignment.MiddleCenter, Anchor = AnchorStyles.Left | AnchorStyles.Right, Margin = Padding.Empty };
                panel.Controls.Add(strip);
                panel.Controls.Add(caption);
                RibbonItemCollection.Fill(strip.Items, Items, false);
                Sync();
                return panel;
            }
        }

        internal override void ItemsChanged()
        {
            if (strip == null) return;
            RibbonItemCollection.Release(strip.Items);
            RibbonItemCollection.Fill(strip.Items, Items, false);
        }

        protected override void Sync()
        {
            if (panel == null) return;
            caption.Text = Text;
            caption.MinimumSize = new Size(TextRenderer.MeasureText(Text, caption.Font).Width + 8, 15);
            panel.Enabled = Enabled;
            panel.Visible = Visible;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && panel != null)
            {
                RibbonItemCollection.Release(strip.Items);
                panel.Dispose();
                panel = null;
                strip = null;
            }
            base.Dispose(disposing);
        }
    }

    /// <summary>A tab: its button in the ribbon's top row, and its groups shown while it is selected.</summary>
    public class RibbonTab : RibbonItem
    {
        public RibbonTab() { Groups = new RibbonGroupCollection(this); }

        public RibbonGroupCollection Groups { get; }
        public C1Ribbon Ribbon => Owner as C1Ribbon;

        public bool Selected
        {
            get => Ribbon != null && Ribbon.SelectedTab == this;
            set { if (Ribbon != null && value != Selected) Ribbon.SelectedTab = value ? this : null; }
        }

        protected override ToolStripItem MakeView(bool inMenu)
        {
            var view = new ToolStripButton { DoubleClickEnabled = true };
            view.DoubleClick += (s, e) => { if (Ribbon != null) Ribbon.Minimized = !Ribbon.Minimized; };
            return view;
        }

        protected override void SyncView(ToolStripItem view)
        {
            base.SyncView(view);
            ((ToolStripButton)view).Checked = Selected;
        }

        protected override void OnViewClick(ToolStripItem view) => Ribbon?.TabClicked(this);

        protected override void Sync()
        {
            base.Sync();
            Ribbon?.TabChanged(this);
        }

        internal void SyncViews() => base.Sync();

        internal override void ItemsChanged() => Ribbon?.TabChanged(this);
    }

    public class C1Ribbon : Panel, ISupportInitialize, IItemOwner
    {
        private readonly ToolStrip qatTop = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top };
        private readonly ToolStrip header = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top };
        private readonly ToolStrip qatBelow = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top };
        private readonly FlowLayoutPanel body = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 92, WrapContents = false, AutoScroll = true };
        private RibbonApplicationMenu applicationMenu;
        private RibbonConfigToolBar configToolBar;
        private RibbonQat qat;
        private RibbonTab selectedTab;
        private int initializing;
        private bool minimized, popped;
        private VisualStyle visualStyle = VisualStyle.Office2007Blue;

        public event EventHandler SelectedTabChanged;
        public event EventHandler MinimizedChanged;

        public C1Ribbon()
        {
            Dock = DockStyle.Top;
            Tabs = new RibbonTabCollection(this);
            Controls.Add(qatBelow);
            Controls.Add(body);
            Controls.Add(header);
            Controls.Add(qatTop);
            Rebuild();
        }

        /// <summary>Each style's own plain colours: the rows' back colour, the groups' back colour and the text colour.</summary>
        public VisualStyle VisualStyle
        {
            get => visualStyle;
            set
            {
                visualStyle = value;
                // Each style gets only three flat colours, painted by the system renderer, unlike
                // the library, which draws its themed Office look for each style.
                Color[] colors = StyleColors(value);
                foreach (ToolStrip row in new[] { qatTop, header, qatBelow })
                {
                    row.RenderMode = ToolStripRenderMode.System;
                    row.BackColor = colors[0];
                    row.ForeColor = colors[2];
                }
                BackColor = body.BackColor = colors[1];
                ForeColor = colors[2];
                RebuildBody();
            }
        }

        internal static Color[] StyleColors(VisualStyle style)
        {
            switch (style)
            {
                case VisualStyle.Office2007Black: case VisualStyle.Office2010Black: return new[] { Color.FromArgb(45, 45, 48), Color.FromArgb(83, 83, 87), Color.White };
                case VisualStyle.Office2007Blue: case VisualStyle.Office2010Blue: return new[] { Color.FromArgb(169, 202, 245), Color.FromArgb(219, 232, 249), Color.Black };
                case VisualStyle.Office2007Silver: case VisualStyle.Office2010Silver: return new[] { Color.FromArgb(198, 202, 209), Color.FromArgb(234, 235, 238), Color.Black };
                default: return new[] { SystemColors.Control, SystemColors.Control, SystemColors.ControlText };
            }
        }

        /// <summary>A ribbon placed on a ribbon form takes the form's style.</summary>
        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (Parent is C1RibbonForm form) VisualStyle = form.VisualStyle;
        }

        public RibbonTabCollection Tabs { get; }

        public RibbonApplicationMenu ApplicationMenuHolder { get => applicationMenu; set { applicationMenu = Hold(value); } }
        public RibbonConfigToolBar ConfigToolBarHolder { get => configToolBar; set { configToolBar = Hold(value); } }
        public RibbonQat QatHolder { get => qat; set { qat = Hold(value); } }
        public RibbonQat Qat => qat;

        private T Hold<T>(T item) where T : RibbonItem
        {
            if (item != null) item.Owner = this;
            RequestRebuild();
            return item;
        }

        private void RequestRebuild() => ((IItemOwner)this).ItemsChanged();

        public bool Minimized
        {
            get => minimized;
            set
            {
                if (minimized == value) return;
                minimized = value;
                popped = false;
                if (!minimized) EnsureSelection();
                UpdateHeight();
                if (initializing == 0) MinimizedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public RibbonTab SelectedTab
        {
            get => selectedTab;
            set
            {
                if (selectedTab == value) return;
                RibbonTab old = selectedTab;
                selectedTab = value;
                old?.SyncViews();
                value?.SyncViews();
                RebuildBody();
                if (initializing == 0) SelectedTabChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        void ISupportInitialize.BeginInit() => initializing++;

        void ISupportInitialize.EndInit()
        {
            if (initializing > 0 && --initializing == 0) Rebuild();
        }

        bool IItemOwner.Initializing => initializing > 0;

        void IItemOwner.ItemsChanged() { if (initializing == 0) Rebuild(); }

        internal void TabClicked(RibbonTab tab)
        {
            if (minimized)
            {
                popped = !(popped && selectedTab == tab);
                SelectedTab = tab;
                UpdateHeight();
            }
            else SelectedTab = tab;
        }

        internal void TabChanged(RibbonTab tab)
        {
            if (initializing > 0) return;
            RibbonTab before = selectedTab;
            if (tab == selectedTab && !tab.Visible) selectedTab = null;
            EnsureSelection();
            if (tab == selectedTab || (before != null && selectedTab == null)) RebuildBody();
        }

        private void EnsureSelection()
        {
            if (selectedTab != null && Tabs.Contains(selectedTab) && selectedTab.Visible) return;
            if (minimized) return;
            SelectedTab = Tabs.FirstOrDefault(t => t.Visible);
        }

        private void Rebuild()
        {
            RibbonItemCollection.Release(qatTop.Items);
            if (applicationMenu != null) qatTop.Items.Add(applicationMenu.CreateView(false));
            if (qat != null && !qat.BelowRibbon) qat.Fill(qatTop);
            header.SuspendLayout();
            RibbonItemCollection.Release(header.Items);
            foreach (RibbonTab tab in Tabs) header.Items.Add(tab.CreateView(false));
            if (configToolBar != null) C1StatusBar.AddRight(header.Items, configToolBar.Items);
            header.ResumeLayout();
            RibbonItemCollection.Release(qatBelow.Items);
            if (qat != null && qat.BelowRibbon) qat.Fill(qatBelow);
            if (selectedTab != null && !Tabs.Contains(selectedTab)) selectedTab = null;
            EnsureSelection();
            RebuildBody();
        }

        private void RebuildBody()
        {
            body.SuspendLayout();
            body.Controls.Clear();
            if (selectedTab != null)
                foreach (RibbonGroup group in selectedTab.Groups)
                {
                    group.Strip.ItemClicked -= OnGroupItemClicked;
                    group.Strip.ItemClicked += OnGroupItemClicked;
                    group.Strip.RenderMode = ToolStripRenderMode.System;
                    group.Strip.BackColor = body.BackColor;
                    group.Strip.ForeColor = ForeColor;
                    body.Controls.Add(group.Panel);
                }
            body.ResumeLayout();
            UpdateHeight();
        }

        private void OnGroupItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (popped && !(e.ClickedItem is ToolStripDropDownItem)) { popped = false; UpdateHeight(); }
        }

        private void UpdateHeight()
        {
            bool showBody = !minimized || popped, showQat = qat != null && qat.BelowRibbon;
            body.Visible = showBody;
            qatBelow.Visible = showQat;
            Height = qatTop.PreferredSize.Height + header.PreferredSize.Height + (showBody ? body.Height : 0) + (showQat ? qatBelow.PreferredSize.Height : 0);
        }
    }

    /// <summary>A status strip with the left pane's items, then the right pane's items at its right end.</summary>
    public class C1StatusBar : StatusStrip, ISupportInitialize, IItemOwner
    {
        private int initializing;

        public C1StatusBar()
        {
            LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
            LeftPaneItems = new RibbonItemCollection(this);
            RightPaneItems = new RibbonItemCollection(this);
        }

        public RibbonItemCollection LeftPaneItems { get; }
        public RibbonItemCollection RightPaneItems { get; }
        /// <summary>
        /// Stored only: this stub never uses it to size the right pane, unlike the library, where
        /// it sets the width of the status bar's right pane.
        /// </summary>
        public int RightPaneWidth { get; set; }

        void ISupportInitialize.BeginInit() => initializing++;
        void ISupportInitialize.EndInit() { if (initializing > 0 && --initializing == 0) Rebuild(); }
        bool IItemOwner.Initializing => initializing > 0;
        void IItemOwner.ItemsChanged() { if (initializing == 0) Rebuild(); }

        private void Rebuild()
        {
            SuspendLayout();
            RibbonItemCollection.Release(Items);
            RibbonItemCollection.Fill(Items, LeftPaneItems, false);
            AddRight(Items, RightPaneItems);
            ResumeLayout();
        }

        /// <summary>Adds views of the items at the right end of a strip, in their order from left to right.</summary>
        internal static void AddRight(ToolStripItemCollection target, IEnumerable<RibbonItem> items)
        {
            var views = new List<ToolStripItem>();
            RibbonItemCollection.Fill(views, items, false);
            for (int i = views.Count - 1; i >= 0; i--)
            {
                views[i].Alignment = ToolStripItemAlignment.Right;
                target.Add(views[i]);
            }
        }
    }
}
