/*
 * Maps grid cells, identified by row and column name, to graph renderers. AllRenderers is the list
 * that lookups search, and a renderer matches a cell when its configuration's Coordinates contains
 * that RowCol. The coordinates dictionary records only cells assigned through the indexer or
 * AddOrSetRenderer and backs the per-row and per-column queries.
 */
using System;
using System.Collections.Generic;

namespace GarroTix.MiniGraph
{
    public class RendererTable
    {
        internal List<IGraphRenderer> AllRenderers = new List<IGraphRenderer>();
        private Dictionary<RowCol, IGraphRenderer> coordinates = new Dictionary<RowCol, IGraphRenderer>();

        public IGraphRenderer this[int row, string colName]
        {
            get
            {
                IGraphRenderer r = null;
                int nearestSeek = -1;
                // For row 5 and column "Sales" the lookup tries (5, Sales), then (-1, Sales) as a
                // column-wide entry, then (4, Sales). Only one previous row is tried, and null is
                // returned if all three miss.
                if ((nearestSeek = FindRendererIndex(new RowCol(row, colName))) < 0)
                {
                    // exact match ne valja
                    if ((nearestSeek = FindRendererIndex(new RowCol(-1, colName))) < 0)
                    {
                        nearestSeek = FindRendererIndex(new RowCol(row - 1, colName)); // vraćaj prikaz iz prethodnog reda
                    }
                }
                if (nearestSeek > -1) r = AllRenderers[nearestSeek];
                return r;
            }
            set
            {
                RowCol rc = new RowCol(row, colName);
                if (value != null) AddOrSetRenderer(rc, value);
                else RemoveRenderer(rc);
            }
        }

        public void RemoveRenderer(RowCol rc)
        {
            // The first renderer covering rc leaves AllRenderers entirely, so other cells it
            // covers stop resolving to it, while only rc is removed from the dictionary.
            int i = FindRendererIndex(rc);
            if (i > -1)
            {
                AllRenderers.RemoveAt(i);
            }
            if (coordinates.ContainsKey(rc)) coordinates.Remove(rc);
        }

        public void AddOrSetRenderer(RowCol rc, IGraphRenderer r)
        {
            // The slot is found through the existing renderers' coordinates, not through r, and
            // r's own Coordinates are not changed here. The indexer getter therefore finds r at rc
            // only if its configuration already lists rc.
            int i = FindRendererIndex(rc);
            if (i < 0) AllRenderers.Add(r);
            else AllRenderers[i] = r;
            if (coordinates.ContainsKey(rc)) coordinates[rc] = r;
            else coordinates.Add(rc, r);
        }

        public int FindRendererIndex(RowCol rc)
        {
            // Returns the index of the first renderer whose Coordinates contains an equal RowCol,
            // or -1 when none does.
            return AllRenderers.FindIndex(delegate(IGraphRenderer r)
            {
                return r.Configuration.Coordinates.Contains(rc);
            });
        }

        public IList<IGraphRenderer> GetRowRenderers(int row)
        {
            List<IGraphRenderer> l = new List<IGraphRenderer>();
            foreach (RowCol rc in coordinates.Keys)
            {
                if (rc.Row == row) l.Add(coordinates[rc]);
            }
            // Returns null rather than an empty list when no cell in the row has a renderer.
            return l.Count > 0 ? l : null;
        }

        public IList<IGraphRenderer> GetColumnRenderers(string colName)
        {
            List<IGraphRenderer> l = new List<IGraphRenderer>();
            foreach (RowCol rc in coordinates.Keys)
            {
                if (rc.ColName == colName) l.Add(coordinates[rc]);
            }
            return l.Count > 0 ? l : null;
        }
    }
}
