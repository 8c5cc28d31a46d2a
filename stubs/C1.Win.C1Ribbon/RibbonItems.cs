// Stand-in for the ComponentOne ribbon items (C1.Win.C1Ribbon), which no registry serves.
// Only the members the program calls, written from its callers. Each item shows itself as one
// or more Windows Forms tool strip items ("views": in a group, a menu, the quick access bar)
// and keeps them in step with its Text, Enabled, Visible, images and pressed state.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Ribbon
{
    // Values 3, 4 and 5 are the black, blue and silver styles the forms cast from numbers.
    public enum VisualStyle
    {
        Custom, System, Office2003, Office2007Black, Office2007Blue, Office2007Silver,
        Office2010Black, Office2010Blue, Office2010Silver, Windows7,
        Office2007 = Office2007Blue, Office2010 = Office2010Blue,
        Black = Office2007Black, Blue = Office2007Blue, Silver = Office2007Silver
    }

    // 0 (no member named by the program) shows the image beside the text.
    public enum TextImageRelation { ImageAboveText = 1, Overlay = 2 }

    /// <summary>Something that holds ribbon items and rebuilds its views when they change.</summary>
    internal interface IItemOwner
    {
        void ItemsChanged();
        bool Initializing { get; }
    }

    /// <summary>A list of tabs, groups or items that tells its holder when it changes.</summary>
    public class RibbonCollectionBase<T> : Collection<T> where T : RibbonItem
    {
        private readonly IItemOwner owner;
        private readonly bool owns;

        internal RibbonCollectionBase(IItemOwner owner, bool owns) { this.owner = owner; this.owns = owns; }

        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); if (owns) item.Owner = owner; owner.ItemsChanged(); }
        protected override void SetItem(int index, T item) { base.SetItem(index, item); if (owns) item.Owner = owner; owner.ItemsChanged(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); owner.ItemsChanged(); }
        protected override void ClearItems() { base.ClearItems(); owner.ItemsChanged(); }
    }

    public class RibbonItemCollection : RibbonCollectionBase<RibbonItem>
    {
        internal RibbonItemCollection(IItemOwner owner, bool owns = true) : base(owner, owns) { }

        /// <summary>Adds a view of each item to a tool strip; toggle groups and tool bars lay out their items inline.</summary>
        internal static void Fill(System.Collections.IList target, IEnumerable<RibbonItem> items, bool inMenu)
        {
            foreach (RibbonItem item in items)
            {
                if (item is RibbonInlineGroup inline) Fill(target, inline.Items, inMenu);
                else target.Add(item.CreateView(inMenu));
            }
        }

        /// <summary>Drops a strip's views, so that their items no longer update them.</summary>
        internal static void Release(ToolStripItemCollection views)
        {
            foreach (ToolStripItem view in views)
            {
                (view.Tag as RibbonItem)?.Views.Remove(view);
                if (view is ToolStripDropDownItem drop) Release(drop.DropDownItems);
            }
            views.Clear();
        }
    }

    public class RibbonItem : Component, IItemOwner
    {
        private string text = "", toolTip;
        private bool enabled = true, visible = true;
        private Image smallImage, largeImage;
        private TextImageRelation relation;
        internal readonly List<ToolStripItem> Views = new List<ToolStripItem>();
        internal IItemOwner Owner;

        public string ID { get; set; } = "";
        public object Tag { get; set; }
        public string Description { get; set; }
        public string Text { get => text; set { text = value ?? ""; Sync(); } }
        public bool Enabled { get => enabled; set { enabled = value; Sync(); } }
        public bool Visible { get => visible; set { visible = value; Sync(); } }
        public string ToolTip { get => toolTip; set { toolTip = value; Sync(); } }
        public Image SmallImage { get => smallImage; set { smallImage = value; Sync(); } }
        public Image LargeImage { get => largeImage; set { largeImage = value; Sync(); } }
        public TextImageRelation TextImageRelation { get => relation; set { relation = value; Sync(); } }

        /// <summary>The group that holds this item, directly or through a menu or tool bar.</summary>
        public RibbonGroup Group
        {
            get
            {
                for (IItemOwner o = Owner; o != null; o = (o as RibbonItem)?.Owner)
                    if (o is RibbonGroup g) return g;
                return null;
            }
        }

        /// <summary>The item (menu, group, tool bar) that holds this one.</summary>
        public RibbonItem Parent => Owner as RibbonItem;

        /// <summary>True while the ribbon or status bar that holds this item is being initialized: no events then.</summary>
        internal bool Initializing => Owner != null && Owner.Initializing;
        bool IItemOwner.Initializing => Initializing;
        void IItemOwner.ItemsChanged() => ItemsChanged();

        internal ToolStripItem CreateView(bool inMenu)
        {
            ToolStripItem view = MakeView(inMenu);
            view.Tag = this;
            Views.Add(view);
            view.Click += (s, e) => OnViewClick((ToolStripItem)s);
            SyncView(view);
            return view;
        }

        protected virtual ToolStripItem MakeView(bool inMenu) => new ToolStripLabel();

        protected virtual void OnViewClick(ToolStripItem view) { }

        protected virtual void SyncView(ToolStripItem view)
        {
            view.Text = text;
            view.Enabled = enabled;
            view.Available = visible;
            view.ToolTipText = toolTip;
            bool above = relation == TextImageRelation.ImageAboveText && !(view is ToolStripMenuItem);
            Image image = above ? largeImage ?? smallImage : smallImage ?? largeImage;
            if (view is ToolStripSeparator || view is ToolStripControlHost) return;
            view.Image = image;
            view.ImageScaling = ToolStripItemImageScaling.None;
            view.DisplayStyle = image == null ? ToolStripItemDisplayStyle.Text : ToolStripItemDisplayStyle.ImageAndText;
            view.TextImageRelation = above ? System.Windows.Forms.TextImageRelation.ImageAboveText
                : relation == TextImageRelation.Overlay ? System.Windows.Forms.TextImageRelation.Overlay
                : System.Windows.Forms.TextImageRelation.ImageBeforeText;
        }

        protected virtual void Sync()
        {
            foreach (ToolStripItem view in Views.ToArray()) SyncView(view);
        }

        /// <summary>Items of menus: rebuild the drop-down of every view.</summary>
        internal virtual void ItemsChanged() { }

        internal void RebuildDropDowns(IEnumerable<RibbonItem> items)
        {
            foreach (ToolStripItem view in Views)
                if (view is ToolStripDropDownItem drop)
                {
                    RibbonItemCollection.Release(drop.DropDownItems);
                    RibbonItemCollection.Fill(drop.DropDownItems, items, true);
                }
        }

        protected void Raise(EventHandler handler) { if (handler != null && !Initializing) handler(this, EventArgs.Empty); }
    }

    public class RibbonButton : RibbonItem
    {
        public event EventHandler Click;
        public bool OwnerDraw { get; set; }
        public bool AllowSelection { get; set; }

        public RibbonButton() { }
        public RibbonButton(string text) { Text = text; }
        public RibbonButton(string text, Image smallImage) { Text = text; SmallImage = smallImage; }

        protected override ToolStripItem MakeView(bool inMenu) => inMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton();
        protected override void OnViewClick(ToolStripItem view) => Click?.Invoke(this, EventArgs.Empty);
    }

    public class RibbonToggleButton : RibbonButton
    {
        private bool pressed;
        public event EventHandler PressedChanged;

        /// <summary>Pressing one toggle button of a toggle group releases the others.</summary>
        public bool Pressed
        {
            get => pressed;
            set
            {
                if (pressed == value) return;
                pressed = value;
                if (value && Owner is RibbonToggleGroup group)
                    foreach (RibbonItem other in group.Items)
                        if (other != this && other is RibbonToggleButton button) button.Pressed = false;
                Sync();
                Raise(PressedChanged);
            }
        }

        protected override void SyncView(ToolStripItem view)
        {
            base.SyncView(view);
            if (view is ToolStripButton b) b.Checked = pressed;
            if (view is ToolStripMenuItem m) m.Checked = pressed;
        }

        protected override void OnViewClick(ToolStripItem view)
        {
            // A pressed button of a toggle group stays pressed when clicked again.
            if (!(pressed && Owner is RibbonToggleGroup)) Pressed = !pressed;
            base.OnViewClick(view);
        }
    }

    public class RibbonCheckBox : RibbonItem
    {
        private bool isChecked;
        public event EventHandler CheckedChanged;

        public bool Checked
        {
            get => isChecked;
            set { if (isChecked == value) return; isChecked = value; Sync(); Raise(CheckedChanged); }
        }

        protected override ToolStripItem MakeView(bool inMenu) => new ToolStripMenuItem { CheckOnClick = false };
        protected override void SyncView(ToolStripItem view) { base.SyncView(view); ((ToolStripMenuItem)view).Checked = isChecked; }
        protected override void OnViewClick(ToolStripItem view) => Checked = !isChecked;
    }

    public class RibbonSeparator : RibbonItem
    {
        protected override ToolStripItem MakeView(bool inMenu) => new ToolStripSeparator();
    }

    public class RibbonLabel : RibbonItem { }

    public class RibbonProgressBar : RibbonItem
    {
        private int value, minimum, maximum = 100;
        public int Value { get => value; set { this.value = value; Sync(); } }
        public int Minimum { get => minimum; set { minimum = value; Sync(); } }
        public int Maximum { get => maximum; set { maximum = value; Sync(); } }

        protected override ToolStripItem MakeView(bool inMenu) => new ToolStripProgressBar();

        protected override void SyncView(ToolStripItem view)
        {
            base.SyncView(view);
            ProgressBar bar = ((ToolStripProgressBar)view).ProgressBar;
            bar.Minimum = Math.Min(minimum, maximum);
            bar.Maximum = Math.Max(minimum, maximum);
            bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value));
        }
    }

    /// <summary>Shows its color under its image; a click opens a color dialog.</summary>
    public class RibbonColorPicker : RibbonItem
    {
        private Color color = Color.Black;
        public event EventHandler SelectedColorChanged;

        public Color Color
        {
            get => color;
            set { if (color == value) return; color = value; Sync(); Raise(SelectedColorChanged); }
        }

        protected override ToolStripItem MakeView(bool inMenu) => inMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton();

        protected override void SyncView(ToolStripItem view)
        {
            base.SyncView(view);
            var swatch = new Bitmap(16, 16);
            using (Graphics g = Graphics.FromImage(swatch))
            using (var brush = new SolidBrush(color))
            {
                if (SmallImage != null) g.DrawImage(SmallImage, 0, 0, 16, 12);
                g.FillRectangle(brush, 0, SmallImage != null ? 12 : 0, 16, SmallImage != null ? 4 : 16);
            }
            view.Image = swatch;
            view.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
        }

        /// <summary>
        /// Opens the Windows colour dialog, unlike the library's colour picker, which drops down a
        /// palette of colours to choose from.
        /// </summary>
        protected override void OnViewClick(ToolStripItem view)
        {
            using (var dialog = new ColorDialog { Color = color, FullOpen = true })
                if (dialog.ShowDialog() == DialogResult.OK) Color = dialog.Color;
        }
    }

    /// <summary>A drop-down list of items; clicking one does its own work.</summary>
    public class RibbonMenu : RibbonItem
    {
        public RibbonMenu() { Items = new RibbonItemCollection(this); }
        public RibbonItemCollection Items { get; }

        protected override ToolStripItem MakeView(bool inMenu)
        {
            ToolStripDropDownItem view = inMenu ? new ToolStripMenuItem() : (ToolStripDropDownItem)new ToolStripDropDownButton();
            RibbonItemCollection.Fill(view.DropDownItems, Items, true);
            return view;
        }

        internal override void ItemsChanged() => RebuildDropDowns(Items);
    }

    /// <summary>A button (Click) with a drop-down list of further items.</summary>
    public class RibbonSplitButton : RibbonItem
    {
        public event EventHandler Click;
        public RibbonSplitButton() { Items = new RibbonItemCollection(this); }
        public RibbonItemCollection Items { get; }

        protected override ToolStripItem MakeView(bool inMenu)
        {
            ToolStripDropDownItem view;
            if (inMenu) view = new ToolStripMenuItem();
            else
            {
                var split = new ToolStripSplitButton();
                split.ButtonClick += (s, e) => Click?.Invoke(this, EventArgs.Empty);
                view = split;
            }
            RibbonItemCollection.Fill(view.DropDownItems, Items, true);
            return view;
        }

        protected override void OnViewClick(ToolStripItem view)
        {
            if (view is ToolStripMenuItem) Click?.Invoke(this, EventArgs.Empty);
        }

        internal override void ItemsChanged() => RebuildDropDowns(Items);
    }

    /// <summary>Items laid out inline in the strip of whatever holds this group.</summary>
    public abstract class RibbonInlineGroup : RibbonItem
    {
        protected RibbonInlineGroup() { Items = new RibbonItemCollection(this); }
        public RibbonItemCollection Items { get; }
        internal override void ItemsChanged() => Owner?.ItemsChanged();
    }

    /// <summary>Toggle buttons of which at most one is pressed.</summary>
    public class RibbonToggleGroup : RibbonInlineGroup { }

    public class RibbonToolBar : RibbonInlineGroup { }

    /// <summary>Items shown at the right of the ribbon's tab row.</summary>
    public class RibbonConfigToolBar : RibbonInlineGroup { }

    public class RibbonGallery : RibbonItem
    {
        private int selectedIndex = -1;
        public event EventHandler SelectedIndexChanged;
        public RibbonItem SelectedItem { get; set; }

        public RibbonGallery() { Items = new RibbonItemCollection(this); }

        /// <summary>The choices, shown as a drop-down list: clicking one selects it.</summary>
        public RibbonItemCollection Items { get; }

        public int SelectedIndex
        {
            get => selectedIndex;
            set
            {
                if (selectedIndex == value) return;
                selectedIndex = value;
                if (value >= 0 && value < Items.Count) SelectedItem = Items[value];
                Raise(SelectedIndexChanged);
            }
        }

        /// <summary>
        /// Shows the choices as a plain drop-down list of menu items, unlike the library's gallery,
        /// which lays them out as a grid of images in the ribbon.
        /// </summary>
        protected override ToolStripItem MakeView(bool inMenu)
        {
            ToolStripDropDownItem view = inMenu ? new ToolStripMenuItem() : (ToolStripDropDownItem)new ToolStripDropDownButton();
            RibbonItemCollection.Fill(view.DropDownItems, Items, true);
            view.DropDownItemClicked += (s, e) => { if (e.ClickedItem.Tag is RibbonItem item && Items.Contains(item)) SelectedIndex = Items.IndexOf(item); };
            return view;
        }

        internal override void ItemsChanged() => RebuildDropDowns(Items);
    }

    /// <summary>A quick access button that opens the items of a whole group.</summary>
    public class RibbonQatGroupButton : RibbonItem
    {
        public RibbonGroup InnerGroup { get; set; }

        protected override ToolStripItem MakeView(bool inMenu)
        {
            var view = new ToolStripDropDownButton();
            if (InnerGroup != null) RibbonItemCollection.Fill(view.DropDownItems, InnerGroup.Items, true);
            return view;
        }
    }

    /// <summary>The application button's menu: the left pane, then the bottom pane.</summary>
    public class RibbonApplicationMenu : RibbonItem
    {
        public RibbonApplicationMenu()
        {
            LeftPaneItems = new RibbonItemCollection(this);
            BottomPaneItems = new RibbonItemCollection(this);
            Text = "File";
        }

        public RibbonItemCollection LeftPaneItems { get; }
        public RibbonItemCollection BottomPaneItems { get; }
        public int DropDownWidth { get; set; }

        protected override ToolStripItem MakeView(bool inMenu)
        {
            var view = new ToolStripDropDownButton();
            view.DropDownOpening += (s, e) => view.DropDown.MinimumSize = new Size(DropDownWidth, 0);
            Fill(view);
            return view;
        }

        private void Fill(ToolStripDropDownItem view)
        {
            RibbonItemCollection.Fill(view.DropDownItems, LeftPaneItems, true);
            if (BottomPaneItems.Count > 0) view.DropDownItems.Add(new ToolStripSeparator());
            RibbonItemCollection.Fill(view.DropDownItems, BottomPaneItems, true);
        }

        internal override void ItemsChanged()
        {
            foreach (ToolStripDropDownItem view in Views)
            {
                RibbonItemCollection.Release(view.DropDownItems);
                Fill(view);
            }
        }
    }

    /// <summary>
    /// The quick access toolbar: the items of ItemLinks, plus a drop-down that adds or removes
    /// the items offered in HotItemLinks and moves the bar below or above the ribbon.
    /// </summary>
    public class RibbonQat : RibbonItem
    {
        private bool belowRibbon;
        public event EventHandler MouseEnter;
        public event EventHandler PositionChanged;

        public RibbonQat()
        {
            ItemLinks = new RibbonItemCollection(this, false);
            HotItemLinks = new RibbonItemCollection(this, false);
        }

        public RibbonItemCollection ItemLinks { get; }
        public RibbonItemCollection HotItemLinks { get; }
        public RibbonItemCollection Items => ItemLinks;

        public bool BelowRibbon
        {
            get => belowRibbon;
            set { if (belowRibbon == value) return; belowRibbon = value; Owner?.ItemsChanged(); Raise(PositionChanged); }
        }

        internal override void ItemsChanged() => Owner?.ItemsChanged();

        /// <summary>Fills a strip with the bar's items and its customize drop-down.</summary>
        internal void Fill(ToolStrip strip)
        {
            strip.MouseEnter -= OnStripMouseEnter;
            strip.MouseEnter += OnStripMouseEnter;
            RibbonItemCollection.Fill(strip.Items, ItemLinks, false);
            var customize = new ToolStripDropDownButton("\u25BE") { ToolTipText = "Customize Quick Access Toolbar" };
            customize.DropDownOpening += (s, e) =>
            {
                customize.DropDownItems.Clear();
                foreach (RibbonItem item in HotItemLinks)
                {
                    RibbonItem link = item;
                    var entry = new ToolStripMenuItem(link.Text, link.SmallImage) { Checked = ItemLinks.Contains(link) };
                    entry.Click += (s2, e2) => { if (ItemLinks.Contains(link)) ItemLinks.Remove(link); else ItemLinks.Add(link); };
                    customize.DropDownItems.Add(entry);
                }
                customize.DropDownItems.Add(new ToolStripSeparator());
                var position = new ToolStripMenuItem(belowRibbon ? "Show Above the Ribbon" : "Show Below the Ribbon");
                position.Click += (s2, e2) => BelowRibbon = !belowRibbon;
                customize.DropDownItems.Add(position);
            };
            customize.DropDownItems.Add(new ToolStripSeparator());
            strip.Items.Add(customize);
        }

        private void OnStripMouseEnter(object sender, EventArgs e) => Raise(MouseEnter);
    }
}
