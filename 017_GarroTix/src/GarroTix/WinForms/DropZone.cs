/*
 * Shows drop targets over a C1FlexGrid while something is dragged onto it, and reports which
 * target received the drop. Once PrepareGrid hooks the grid's drag events, DragEnter takes a
 * snapshot of the grid, lays out five named zones from the grid's size and paints them as
 * translucent polygons over that snapshot. DragOver finds the zone under the cursor, repaints only
 * when that zone changes, and offers Copy only for an enabled zone. DragDrop raises OnDropZoneDrop
 * with the zone's name, and both DragDrop and DragLeave call ClearZones to restore the grid. The
 * zone list, the remembered zone, the snapshot and the list of zones disabled for the current drag
 * are shared by all handlers.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;

namespace GarroTix.WinForms
{
    public class DropZone : System.ComponentModel.Component
    {
        /// <summary>
        /// Raised from the grid's DragDrop with the name of the zone last under the cursor; it is
        /// not raised when the cursor was over no zone or nothing is subscribed.
        /// </summary>
        public event DropZoneDrop OnDropZoneDrop;

        #region privates
        private bool couldDrop = false;
        /// <summary>
        /// Keyed by zone name, and CalculateAreas indexes it by exactly the five names added in the
        /// constructor.
        /// </summary>
        private SortedList<string, DropZoneArea> zones;
        /// <summary>
        /// Zone under the cursor at the last DragOver, or null; DrawMap highlights it and DragDrop
        /// reports it.
        /// </summary>
        private DropZoneArea lastIntersect;
        /// <summary>
        /// Image of the grid captured at DragEnter; DrawMap paints every frame over a copy of it,
        /// so it must exist before DragOver runs.
        /// </summary>
        private Bitmap bufferedImage;
        /// <summary>
        /// Zones switched off by DragEnter for the current drag, so that ClearZones re-enables only
        /// these and leaves zones the caller disabled alone.
        /// </summary>
        private List<DropZoneArea> refusedZones = new List<DropZoneArea>();

        [NonSerialized]
        private C1.Win.C1FlexGrid.C1FlexGrid grid;
        [NonSerialized]
        private C1.Win.C1FlexGrid.DropModeEnum originalDropMode = C1.Win.C1FlexGrid.DropModeEnum.None;
        /// <summary>
        /// Guards PrepareGrid and UnPrepareGrid so the handlers are attached at most once and only
        /// detached when attached.
        /// </summary>
        [NonSerialized]
        private bool configured = false;
        #endregion

        /// <summary>
        /// All five zones start with empty rectangles; they get real sizes only during a drag.
        /// </summary>
        public DropZone()
        {
            zones = new SortedList<string, DropZoneArea>();
            zones.Add("params", new DropZoneArea("params", 0, 0, 0, 0, Color.FromArgb(120, Color.Yellow)));
            zones.Add("filter", new DropZoneArea("filter", 0, 0, 0, 0, Color.FromArgb(120, Color.DarkBlue)));
            zones.Add("columns", new DropZoneArea("columns", 0, 0, 0, 0, Color.FromArgb(120, Color.Gray)));
            zones.Add("rows", new DropZoneArea("rows", 0, 0, 0, 0, Color.FromArgb(120, Color.Gray)));
            zones.Add("measures", new DropZoneArea("measures", 0, 0, 0, 0, Color.FromArgb(120, Color.Beige)));

        }
        /// <summary>
        /// AutoConfigure is still false when the setter runs here, so the grid is stored but not
        /// hooked until PrepareGrid is called.
        /// </summary>
        public DropZone(C1.Win.C1FlexGrid.C1FlexGrid g)
            : this()
        {
            C1FlexGrid = g;
        }

        public C1.Win.C1FlexGrid.C1FlexGrid C1FlexGrid
        {
            get { return grid; }
            // Unhooks the old grid before the swap, so its DropMode is restored and its handlers
            // are removed; the new grid is hooked only when AutoConfigure is already true.
            set
            {
                if (grid != value)
                {
                    UnPrepareGrid();
                    grid = value;
                    if (autoConfigure && grid != null)
                        PrepareGrid();
                }
            }
        }

        /// <summary>
        /// The grid must be set first, because its DropMode is read and its events are subscribed
        /// without a null check.
        /// </summary>
        public void PrepareGrid()
        {
            if (!configured)
            {
                originalDropMode = grid.DropMode;
                grid.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual;
                grid.DragEnter += new DragEventHandler(g_DragEnter);
                grid.DragLeave += new EventHandler(g_DragLeave);
                grid.DragOver += new DragEventHandler(g_DragOver);
                grid.DragDrop += new DragEventHandler(g_DragDrop);
                configured = true;
            }
        }

        /// <summary>
        /// Removing a new delegate instance works because delegate equality compares target and
        /// method.
        /// </summary>
        public void UnPrepareGrid()
        {
            if ((grid != null) && configured)
            {
                grid.DropMode = originalDropMode;
                grid.DragEnter -= new DragEventHandler(g_DragEnter);
                grid.DragLeave -= new EventHandler(g_DragLeave);
                grid.DragOver -= new DragEventHandler(g_DragOver);
                grid.DragDrop -= new DragEventHandler(g_DragDrop);
                configured = false;
            }
        }

        private bool autoConfigure = false;
        /// <summary>
        /// Read only by the C1FlexGrid setter, so it must be set before assigning the grid to have
        /// any effect.
        /// </summary>
        public bool AutoConfigure
        {
            get { return autoConfigure; }
            set { autoConfigure = value; }
        }

        #region public properties
        /// <summary>
        /// A replacement list must contain the keys params, filter, columns, rows and measures, or
        /// CalculateAreas throws KeyNotFoundException.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public SortedList<string, DropZoneArea> Zones
        {
            get { return zones; }
            set { zones = value; }
        }
        #endregion

        #region grid events
        private void g_DragOver(object sender, DragEventArgs e)
        {
            // Drag coordinates arrive in screen space and zones are in grid client space.
            Point p = grid.PointToClient(new Point(e.X, e.Y));
            DropZoneArea intersect = GetIntersected(p);

            DragDropEffects effect = DragDropEffects.None;
            
            // Repainting only on a change of zone avoids redrawing the whole overlay on every
            // mouse move.
            if (intersect != lastIntersect)
            {
                lastIntersect = intersect;
                DrawMap();
            }
            if (lastIntersect != null)
                effect = lastIntersect.Enabled ? DragDropEffects.Copy : DragDropEffects.None;
            

            e.Effect = effect;
        }

        void g_DragEnter(object sender, DragEventArgs e)
        {
            string[] f = e.Data.GetFormats();
            // Only the first offered format is checked; when it lacks the expected prefix every
            // enabled zone is disabled, so the zones show but refuse the drop.
            if (f.Length>0)
                if (!f[0].StartsWith("GarroTix.Connectors.MSOlap80.AdomdInterop.Server."))
                    foreach (DropZoneArea zone in Zones.Values)
                        if (zone.Enabled)
                        {
                            zone.Enabled = false;
                            refusedZones.Add(zone);
                        }

            if (bufferedImage != null)
                bufferedImage.Dispose();
            // A previous snapshot is disposed first so repeated drags do not leak bitmaps.
            bufferedImage = new Bitmap(grid.Bounds.Width, grid.Bounds.Height);
            grid.DrawToBitmap(bufferedImage, new Rectangle(0, 0, grid.Bounds.Width, grid.Bounds.Height));
            // Stops the grid painting over the overlay that DrawMap draws directly on its window;
            // ClearZones turns painting back on.
            grid.Redraw = false;
            CalculateAreas(grid.Width, grid.Height);
            DrawMap();
        }

        void g_DragLeave(object sender, EventArgs e)
        {
            ClearZones();
        }

        void g_DragDrop(object sender, DragEventArgs e)
        {
            if ((lastIntersect != null) && (OnDropZoneDrop != null))
                OnDropZoneDrop(lastIntersect.Name, e);
            ClearZones();
        }

        /// <summary>
        /// Undoes DragEnter: painting resumes, refused zones are re-enabled and every zone shrinks
        /// to zero size, so stray hits in GetIntersected find nothing.
        /// </summary>
        private void ClearZones()
        {
            grid.Redraw = true;
            lastIntersect = null;
            foreach (DropZoneArea zone in refusedZones)
                zone.Enabled = true;
            refusedZones.Clear();
            CalculateAreas(0, 0);
            couldDrop = false;
        }
        #endregion

        #region privates

        /// <summary>
        /// Tests a 2×2 rectangle at the point against each zone in key order (columns, filter,
        /// measures, params, rows) and returns the first hit. At (59,29) on a 400×200 grid the
        /// square touches columns, filter, measures and rows, and columns wins.
        /// </summary>
        private DropZoneArea GetIntersected(Point p)
        {
            foreach (DropZoneArea zone in zones.Values)
            {
                Rectangle r = zone.Area;
                if (r.IntersectsWith(new Rectangle(p.X, p.Y, 2, 2)))
                    return zone;
            }
            return null;
        }

        /// <summary>
        /// Sizes the bands from 15% of the grid. For 400×200, p=60 and q=30: params (0,0,0,0),
        /// filter (0,0,60,30), columns (60,0,400,30), rows (0,30,60,200), measures (60,30,340,170).
        /// </summary>
        private void CalculateAreas(int width, int height)
        {
            int w = width;
            int h = height;
            int p = (int)(w * 0.15);
            int q = (int)(h * 0.15);

            zones["params"].Area = new Rectangle(0, 0, 0, 0);
            zones["filter"].Area = new Rectangle(zones["params"].Area.Height, zones["params"].Area.Width, p, q);
            zones["columns"].Area = new Rectangle(zones["params"].Area.Width + zones["filter"].Area.Width, zones["params"].Area.Height, w, q);
            zones["rows"].Area = new Rectangle(0, zones["params"].Area.Height + zones["filter"].Area.Height, p, h);
            zones["measures"].Area = new Rectangle(zones["rows"].Area.Width, zones["params"].Area.Height + zones["columns"].Area.Height, w - p, h - q);
        }

        /// <summary>
        /// Draws on a copy of the snapshot and then blits it to the grid's window in one call,
        /// which keeps the overlay from flickering and leaves the snapshot untouched for the next
        /// repaint.
        /// </summary>
        private void DrawMap()
        {
            Bitmap image = new Bitmap(bufferedImage);
            Graphics l = Graphics.FromImage(image);
            Graphics g = Graphics.FromHwnd(grid.Handle);

            int width = bufferedImage.Width;
            int height = bufferedImage.Height;
            int w = (int)(width * 0.15);
            int h = (int)(height * 0.15);

            DropZoneArea area;
            Brush b;
            foreach (var zone in zones.Values)
            {
                area = zone;
                // The zone under the cursor is red when disabled and green when enabled, and every
                // other zone uses its own base colour.
                if (area == lastIntersect)
                {
                    if (!area.Enabled)
                        b = new SolidBrush(Color.FromArgb(150, Color.Red));
                    else
                        b = new SolidBrush(Color.FromArgb(100, Color.Green));
                }
                else
                {
                    b = new SolidBrush(area.BaseColor);
                }
                l.FillPolygon(b, area.AreaPoints);
                b.Dispose();
            }

            g.DrawImage(image, 0, 0);
            l.Dispose();
            g.Dispose();
            image.Dispose();

        }

        #endregion
    }


}
