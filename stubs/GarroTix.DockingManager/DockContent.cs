// Stand-in for the missing docking library GarroTix.DockingManager: a form that is shown as a tab
// of a pane in a DockPanel, and its handler.
using System;
using System.Windows.Forms;

namespace GarroTix.DockingManager
{
    public class DockContent : Form, IDockContent
    {
        DockPanel panel;
        DockPane pane;
        bool hidden;
        DockState pendingState;
        string tabText;
        TabPage page;

        public DockContent()
        {
            DockHandler = new DockContentHandler(this);
            DockAreas = DockAreas.Float | DockAreas.DockLeft | DockAreas.DockRight | DockAreas.DockTop | DockAreas.DockBottom | DockAreas.Document;
            CloseButton = true;
        }

        public event EventHandler DockStateChanged;

        public DockContentHandler DockHandler { get; private set; }
        public DockAreas DockAreas { get; set; }
        /// <summary>The state Show(dockPanel) docks in when no DockState was set.</summary>
        public DockState ShowHint { get; set; }
        /// <summary>Closing only hides the content.</summary>
        public bool HideOnClose { get; set; }
        /// <summary>A middle click on the tab closes the content.</summary>
        public bool CloseButton { get; set; }
        public ContextMenuStrip TabPageContextMenuStrip { get; set; }
        public bool IsActivated { get { return DockHandler.IsActivated; } }

        public string TabText
        {
            get { return tabText ?? Text; }
            set { tabText = value; if (page != null) page.Text = TabText; }
        }

        public DockPanel DockPanel
        {
            get { return panel; }
            set
            {
                if (panel == value) return;
                Detach();
                panel = value;
                if (panel != null) panel.Contents.Add(this);
            }
        }

        public DockPane PanelPane
        {
            get { return pane; }
            set { if (value != null) { DockPanel = value.DockPanel; Place(value, -1, false); } }
        }

        public bool IsHidden
        {
            get { return hidden; }
            set
            {
                if (pane == null) { if (!value && panel != null) Show(panel); return; }
                Place(pane, pane.Contents.IndexOf(this), value);
            }
        }

        /// <summary>Hidden while hidden or not shown yet, else the state of the pane.</summary>
        public DockState DockState
        {
            get { return hidden || pane == null ? DockState.Hidden : pane.DockState; }
            set
            {
                if (value == DockState.Hidden || value == DockState.Hide) { IsHidden = true; return; }
                if (panel == null) { pendingState = value; return; }
                if (value == DockState.AutoHide || value == DockState.Dockable || value == DockState.Floating) value = DefaultState();
                if (pane != null && pane.DockState == value) IsHidden = false;
                else Place(panel.PaneFor(value), -1, false);
            }
        }

        internal TabPage Page
        {
            get { return page ?? (page = new TabPage(TabText) { Tag = this }); }
        }

        public bool IsDockStateValid(DockState state)
        {
            switch (state)
            {
                case DockState.Document: return (DockAreas & DockAreas.Document) != 0;
                case DockState.DockLeft: case DockState.DockLeftAutoHide: return (DockAreas & DockAreas.DockLeft) != 0;
                case DockState.DockRight: case DockState.DockRightAutoHide: return (DockAreas & DockAreas.DockRight) != 0;
                case DockState.DockTop: case DockState.DockTopAutoHide: return (DockAreas & DockAreas.DockTop) != 0;
                case DockState.DockBottom: case DockState.DockBottomAutoHide: return (DockAreas & DockAreas.DockBottom) != 0;
                case DockState.Floating: return (DockAreas & DockAreas.Float) != 0;
                default: return true;
            }
        }

        DockState DefaultState()
        {
            if (pendingState != DockState.Hidden) return pendingState;
            if (ShowHint != DockState.Hidden && ShowHint != DockState.Hide) return ShowHint;
            foreach (var state in new[] { DockState.Document, DockState.DockLeft, DockState.DockRight, DockState.DockBottom, DockState.DockTop })
                if (IsDockStateValid(state)) return state;
            return DockState.Document;
        }

        /// <summary>Shows the content in its dock panel, where it was or where its state or
        /// ShowHint says; without a dock panel, as a window of its own.</summary>
        public new void Show()
        {
            if (panel == null) { base.Show(); return; }
            if (pane == null) DockState = DefaultState();
            else if (hidden) IsHidden = false;
            Activate();
        }

        public void Show(DockPanel dockPanel)
        {
            DockPanel = dockPanel;
            Show();
        }

        /// <summary>Shows the content as a tab of the pane, before the given content.</summary>
        public void Show(DockPane pane, IDockContent beforeContent)
        {
            if (pane == null) { Show(); return; }
            DockPanel = pane.DockPanel;
            Place(pane, pane.Contents.IndexOf(beforeContent), false);
            Activate();
        }

        /// <summary>Shows the content in a new pane beside the given one, taking the proportion of
        /// its length.</summary>
        public void Show(DockPane previousPane, DockAlignment alignment, double proportion)
        {
            if (previousPane == null) { Show(); return; }
            DockPanel = previousPane.DockPanel;
            var newPane = panel.NewPane(previousPane.DockState, previousPane);
            newPane.Weight = previousPane.Weight * proportion;
            previousPane.Weight -= newPane.Weight;
            Place(newPane, -1, false);
            Activate();
        }

        public new void Hide()
        {
            IsHidden = true;
        }

        /// <summary>Shows the content's tab and makes it the active content of its panel.</summary>
        public new void Activate()
        {
            if (panel == null) { base.Activate(); return; }
            if (pane == null || hidden) { Show(); return; }
            pane.SelectedTab = Page;
            panel.SetActiveContent(this);
        }

        /// <summary>Puts the content in the pane at the index (the end if negative), hidden or
        /// not, and tells of a changed dock state.</summary>
        internal void Place(DockPane target, int index, bool hide)
        {
            var before = DockState;
            hidden = hide;
            if (pane != target)
            {
                if (pane != null) pane.Remove(this);
                pane = target;
                TopLevel = false;
                FormBorderStyle = FormBorderStyle.None;
                Dock = DockStyle.Fill;
                base.Visible = true;
                pane.Add(this, index);
            }
            else pane.Sync(this);
            panel.UpdateLayout();
            if (hide) panel.ContentLeft(this, pane);
            if (before != DockState && DockStateChanged != null) DockStateChanged(this, EventArgs.Empty);
        }

        /// <summary>Takes the content out of its pane and panel.</summary>
        void Detach()
        {
            if (panel == null) return;
            if (panel.Disposing || panel.IsDisposed) { panel = null; pane = null; return; }
            var from = pane;
            if (pane != null) pane.Remove(this);
            pane = null;
            panel.Contents.Remove(this);
            panel.UpdateLayout();
            panel.ContentLeft(this, from);
            panel = null;
        }

        internal void RaiseActivated()
        {
            OnActivated(EventArgs.Empty);
        }

        /// <summary>What the pane calls before it opens the tab menu, so a form can set the state
        /// and text of its items.</summary>
        public virtual void InitialisePopupMenu()
        {
        }

        /// <summary>What the panel calls when the user closes the content (its tab's middle
        /// click); a form may override it to ask first and close through DockHandler.Close.</summary>
        public virtual void CloseContent()
        {
            CloseNow();
        }

        /// <summary>Hides instead of closing where HideOnClose is set; otherwise raises the
        /// closing events and, unless one cancels, the closed events, and disposes the form.</summary>
        internal void CloseNow()
        {
            if (HideOnClose) { Hide(); return; }
            var e = new FormClosingEventArgs(CloseReason.UserClosing, false);
            OnClosing(e);
            OnFormClosing(e);
            if (e.Cancel) return;
            OnClosed(EventArgs.Empty);
            OnFormClosed(new FormClosedEventArgs(CloseReason.UserClosing));
            Dispose();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (!e.Cancel && HideOnClose && panel != null && e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Hide(); }
        }

        /// <summary>Focus moving into the content makes it the active content.</summary>
        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (pane != null && !hidden && !panel.Loading) panel.SetActiveContent(this);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (page != null) page.Text = TabText;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Detach();
            base.Dispose(disposing);
        }
    }

    /// <summary>What the code reaches through IDockContent.DockHandler.</summary>
    public class DockContentHandler
    {
        readonly DockContent content;

        internal DockContentHandler(DockContent content)
        {
            this.content = content;
        }

        public Form Form { get { return content; } }
        public DockPane PanelPane { get { return content.PanelPane; } }
        public DockState DockState { get { return content.DockState; } }
        public bool IsHidden { get { return content.IsHidden; } }
        public bool IsActivated { get { return content.DockPanel != null && content.DockPanel.ActiveContent == content; } }
        public void Activate() { content.Activate(); }
        public void Hide() { content.Hide(); }
        public void Close() { content.CloseNow(); }
    }
}
