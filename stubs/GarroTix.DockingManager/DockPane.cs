// Stand-in for the missing docking library GarroTix.DockingManager: a pane is a tab control that
// holds one or more contents of the same dock state, hidden ones included.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GarroTix.DockingManager
{
    public class DockPane : TabControl
    {
        readonly List<IDockContent> contents = new List<IDockContent>();

        internal DockPane(DockPanel panel, DockState state)
        {
            DockPanel = panel;
            DockState = state;
            Weight = 1;
            ImageList = new ImageList { ColorDepth = ColorDepth.Depth32Bit };
        }

        /// <summary>All contents of the pane in tab order, hidden ones included.</summary>
        public List<IDockContent> Contents { get { return contents; } }

        internal DockPanel DockPanel { get; private set; }
        public DockState DockState { get; private set; }
        /// <summary>Share of its area's length, against the other panes there.</summary>
        internal double Weight { get; set; }
        internal bool HasVisibleContent { get { return TabPages.Count > 0; } }
        /// <summary>The content whose tab is shown.</summary>
        public DockContent ActiveContent { get { return SelectedTab == null ? null : (DockContent)SelectedTab.Tag; } }

        internal void Add(DockContent content, int index)
        {
            contents.Insert(index < 0 || index > contents.Count ? contents.Count : index, content);
            content.Page.Controls.Add(content);
            if (DockState == DockState.Document && DockPanel.ShowDocumentIcon && content.Icon != null)
            {
                ImageList.Images.Add(content.Icon.ToBitmap());
                content.Page.ImageIndex = ImageList.Images.Count - 1;
            }
            Sync(content);
        }

        internal void Remove(DockContent content)
        {
            contents.Remove(content);
            RemovePage(content.Page);
        }

        /// <summary>Mono's tab control keeps the old selected index when the selected page goes
        /// while it holds the focus, and then fails on it: another tab is selected first.</summary>
        void RemovePage(TabPage page)
        {
            if (SelectedTab == page) SelectedIndex = TabPages.IndexOf(page) == 0 ? (TabCount > 1 ? 1 : -1) : 0;
            TabPages.Remove(page);
        }

        /// <summary>Shows or takes away the content's tab as its hidden flag says. Mono's tab control
        /// keeps the selected index when a tab is inserted before the selected one, and then shows
        /// that page for the new tab: the selected page is selected again at its new index.</summary>
        internal void Sync(DockContent content)
        {
            bool shown = TabPages.Contains(content.Page);
            if (content.IsHidden && shown) RemovePage(content.Page);
            if (content.IsHidden || shown) return;
            int at = contents.TakeWhile(c => c != content).Count(c => !c.DockHandler.IsHidden);
            TabPage selected = SelectedTab;
            TabPages.Insert(at, content.Page);
            if (selected != null) SelectedTab = selected;
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (ActiveContent != null && !DockPanel.Loading) DockPanel.SetActiveContent(ActiveContent);
        }

        /// <summary>A right click selects the tab and opens the content's tab menu; a middle click
        /// closes the content where it has a close button.</summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            for (int i = 0; i < TabCount; i++)
            {
                if (!GetTabRect(i).Contains(e.Location)) continue;
                var content = (DockContent)TabPages[i].Tag;
                if (e.Button == MouseButtons.Middle && content.CloseButton) content.CloseContent();
                if (e.Button != MouseButtons.Right) return;
                content.Activate();
                if (content.TabPageContextMenuStrip == null) return;
                content.InitialisePopupMenu();
                content.TabPageContextMenuStrip.Show(this, e.Location);
                return;
            }
        }
    }
}
