// Stand-in for the missing docking library GarroTix.DockingManager: a pane holds one or more contents
// of the same dock state, hidden ones included. As in the library, the contents are the pane's own
// children (the pane's parent is an edge or the document area of the panel), the one whose tab is
// selected in the pane's tab strip shown.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GarroTix.DockingManager
{
    public class DockPane : Panel
    {
        readonly List<IDockContent> contents = new List<IDockContent>();
        /// <summary>The tabs, one a shown content; their pages stay empty.</summary>
        readonly TabControl strip = new TabControl { Dock = DockStyle.Top };

        internal DockPane(DockPanel panel, DockState state)
        {
            DockPanel = panel;
            DockState = state;
            Weight = 1;
            strip.ImageList = new ImageList { ColorDepth = ColorDepth.Depth32Bit };
            strip.Height = strip.Font.Height + 10;
            strip.SelectedIndexChanged += (s, e) => OnSelectedIndexChanged(e);
            strip.MouseUp += (s, e) => OnStripMouseUp(e);
            Controls.Add(strip);
        }

        /// <summary>All contents of the pane in tab order, hidden ones included.</summary>
        public List<IDockContent> Contents { get { return contents; } }

        internal DockPanel DockPanel { get; private set; }
        public DockState DockState { get; private set; }
        /// <summary>Share of its area's length, against the other panes there.</summary>
        internal double Weight { get; set; }
        internal bool HasVisibleContent { get { return strip.TabPages.Count > 0; } }
        /// <summary>The content whose tab is shown.</summary>
        public DockContent ActiveContent { get { return strip.SelectedTab == null ? null : (DockContent)strip.SelectedTab.Tag; } }

        internal TabPage SelectedTab
        {
            get { return strip.SelectedTab; }
            set { strip.SelectedTab = value; ShowActive(); }
        }

        internal void Add(DockContent content, int index)
        {
            contents.Insert(index < 0 || index > contents.Count ? contents.Count : index, content);
            Controls.Add(content);
            // In front of the strip, so that the strip is docked first and the content fills the rest.
            content.BringToFront();
            if (DockState == DockState.Document && DockPanel.ShowDocumentIcon && content.Icon != null)
            {
                strip.ImageList.Images.Add(content.Icon.ToBitmap());
                content.Page.ImageIndex = strip.ImageList.Images.Count - 1;
            }
            Sync(content);
        }

        internal void Remove(DockContent content)
        {
            contents.Remove(content);
            RemovePage(content.Page);
            Controls.Remove(content);
        }

        /// <summary>Mono's tab control keeps the old selected index when the selected page goes
        /// while it holds the focus, and then fails on it: another tab is selected first.</summary>
        void RemovePage(TabPage page)
        {
            if (strip.SelectedTab == page) strip.SelectedIndex = strip.TabPages.IndexOf(page) == 0 ? (strip.TabCount > 1 ? 1 : -1) : 0;
            strip.TabPages.Remove(page);
            ShowActive();
        }

        /// <summary>Shows or takes away the content's tab as its hidden flag says. Mono's tab control
        /// keeps the selected index when a tab is inserted before the selected one, and then shows
        /// that page for the new tab: the selected page is selected again at its new index.</summary>
        internal void Sync(DockContent content)
        {
            bool shown = strip.TabPages.Contains(content.Page);
            if (content.IsHidden && shown) RemovePage(content.Page);
            if (content.IsHidden || shown) { ShowActive(); return; }
            int at = contents.TakeWhile(c => c != content).Count(c => !c.DockHandler.IsHidden);
            TabPage selected = strip.SelectedTab;
            // The first tab inserted gets selected inside Insert: activating its content there lets
            // the activation's handlers hide it again before Insert is done with it.
            inserting = true;
            try { strip.TabPages.Insert(at, content.Page); } finally { inserting = false; }
            if (selected != null) strip.SelectedTab = selected;
            ShowActive();
        }

        /// <summary>Only the content of the selected tab is shown.</summary>
        void ShowActive()
        {
            var active = ActiveContent;
            foreach (DockContent content in contents)
                if (content.Visible != (content == active)) content.Visible = content == active;
        }

        protected virtual void OnSelectedIndexChanged(EventArgs e)
        {
            ShowActive();
            if (ActiveContent != null && !DockPanel.Loading && !inserting) DockPanel.SetActiveContent(ActiveContent);
        }

        bool inserting;

        /// <summary>A right click selects the tab and opens the content's tab menu; a middle click
        /// closes the content where it has a close button.</summary>
        void OnStripMouseUp(MouseEventArgs e)
        {
            for (int i = 0; i < strip.TabCount; i++)
            {
                if (!strip.GetTabRect(i).Contains(e.Location)) continue;
                var content = (DockContent)strip.TabPages[i].Tag;
                if (e.Button == MouseButtons.Middle && content.CloseButton) content.CloseContent();
                if (e.Button != MouseButtons.Right) return;
                content.Activate();
                if (content.TabPageContextMenuStrip == null) return;
                content.InitialisePopupMenu();
                content.TabPageContextMenuStrip.Show(strip, e.Location);
                return;
            }
        }
    }
}
