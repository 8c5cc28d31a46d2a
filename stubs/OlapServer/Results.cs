// Stand-in for Analysis Services (not the real server): runs a parsed MDX statement against the cube and
// writes the answer as a cell set (Format=Multidimensional, or Native: a SELECT's own format) or a flattened rowset (Format=Tabular).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;

namespace OlapServer
{
    static class Results
    {
        public static string Execute(Cube cube, Query q, string format)
        {
            if (q.Cube != null && !Cube.Same(q.Cube, cube.Name)) throw new MdxException("The cube '" + q.Cube + "' does not exist; this database holds only '" + cube.Name + "'.");
            var ev = new Evaluator(cube, q);
            var axes = q.Axes.Select(a => ev.ToSet(ev.Eval(a.Set, ev.Base))).ToList();
            foreach (var s in axes) if (s.T.Any(t => t.Select(m => m.Hier).Distinct().Count() != t.Length)) throw new MdxException("A tuple names the same hierarchy twice.");
            var hiers = axes.SelectMany(s => s.H ?? new Hier[0]).Concat(ev.Where?.H ?? new Hier[0]).ToList();
            if (hiers.Distinct().Count() != hiers.Count) throw new MdxException("A hierarchy appears on more than one axis or on an axis and in the WHERE clause.");
            for (int i = 0; i < axes.Count; i++)
                if (q.Axes[i].NonEmpty)
                {
                    var others = axes.Where((s, j) => j != i).ToList();
                    axes[i] = SetV.Of(axes[i].T.Where(t => Combos(others).Any(o => ev.AxisCell(Coord(ev, o.Prepend(t))) != null)), axes[i].H);
                }
            if (q.Drillthrough) return Drillthrough(cube, ev, axes, q.MaxRows);
            return format.Equals("Tabular", StringComparison.OrdinalIgnoreCase) ? Tabular(ev, axes) : CellSet(cube, q, ev, axes);
        }

        static Member[] Coord(Evaluator ev, IEnumerable<Member[]> tuples) { var c = (Member[])ev.Base.Clone(); foreach (var t in tuples) foreach (var m in t) c[m.Hier.Index] = m; return c; }

        // Every combination of one tuple from each set, the first set varying fastest (cell ordinal order).
        static IEnumerable<List<Member[]>> Combos(List<SetV> sets)
        {
            IEnumerable<List<Member[]>> r = new[] { new List<Member[]>() };
            foreach (var s in sets) { var cur = r; r = s.T.SelectMany(t => cur.Select(x => x.Concat(new[] { t }).ToList())).ToList(); }
            return r;
        }

        static string CellSet(Cube cube, Query q, Evaluator ev, List<SetV> axes)
        {
            var sb = new StringBuilder("<root xmlns=\"urn:schemas-microsoft-com:xml-analysis:mddataset\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">");
            sb.Append("<OlapInfo><CubeInfo><Cube><CubeName>" + cube.Name + "</CubeName><LastDataUpdate xmlns=\"http://schemas.microsoft.com/analysisservices/2003/engine\">" + Program.Text(Cube.Updated) +
                      "</LastDataUpdate><LastSchemaUpdate xmlns=\"http://schemas.microsoft.com/analysisservices/2003/engine\">" + Program.Text(Cube.Updated) + "</LastSchemaUpdate></Cube></CubeInfo><AxesInfo>");
            // The slicer axis holds every hierarchy that no axis shows: the WHERE clause's member, or the default.
            var rest = cube.Dims.SelectMany(d => d.Hiers).Where(h => !axes.Any(s => (s.H ?? new Hier[0]).Contains(h))).ToArray();
            var slicer = new SetV(rest);
            foreach (var t in ev.Slicer?.T ?? new List<Member[]> { new Member[0] }) slicer.T.Add(rest.Select(h => t.FirstOrDefault(m => m.Hier == h) ?? ev.Base[h.Index]).ToArray());
            var all = axes.Select((s, i) => (Name: "Axis" + i, Set: s, Props: q.Axes[i].Props)).Append((Name: "SlicerAxis", Set: slicer, Props: new List<Node>())).ToList();
            foreach (var a in all)
            {
                sb.Append("<AxisInfo name=\"" + a.Name + "\">");
                foreach (var h in a.Set.H ?? new Hier[0])
                {
                    sb.Append("<HierarchyInfo name=\"" + X(h.UName) + "\">");
                    foreach (var p in new[] { "UName:MEMBER_UNIQUE_NAME", "Caption:MEMBER_CAPTION", "LName:LEVEL_UNIQUE_NAME", "LNum:LEVEL_NUMBER", "DisplayInfo:DISPLAY_INFO" })
                        sb.Append("<" + p.Split(':')[0] + " name=\"" + X(h.UName) + ".[" + p.Split(':')[1] + "]\"/>");
                    foreach (var p in Props(a.Props, h)) sb.Append("<" + p.Elem + " name=\"" + X(p.Full) + "\" type=\"" + p.Type + "\"/>");
                    sb.Append("</HierarchyInfo>");
                }
                sb.Append("</AxisInfo>");
            }
            // A query without CELL PROPERTIES gets the server's default ones: value, formatted value and ordinal (no format string).
            var cellProps = (q.CellProps ?? new List<string> { "VALUE", "FORMATTED_VALUE", "CELL_ORDINAL" }).Where(p => CellElems.ContainsKey(p)).ToList();
            sb.Append("</AxesInfo><CellInfo>");
            foreach (var p in cellProps) sb.Append("<" + CellElems[p] + " name=\"" + p + "\"/>");
            sb.Append("</CellInfo></OlapInfo><Axes>");
            foreach (var a in all)
            {
                sb.Append("<Axis name=\"" + a.Name + "\"><Tuples>");
                var props = (a.Set.H ?? new Hier[0]).Select(h => Props(a.Props, h)).ToList();
                for (int i = 0; i < a.Set.T.Count; i++)
                {
                    sb.Append("<Tuple>");
                    for (int k = 0; k < a.Set.T[i].Length; k++)
                    {
                        var m = a.Set.T[i][k];
                        int info = Math.Min(m.Children.Count, 0xFFFF);
                        if (i + 1 < a.Set.T.Count && a.Set.T[i + 1][k].Parent == m) info |= 0x10000;
                        if (i > 0 && a.Set.T[i - 1][k].Parent == m.Parent) info |= 0x20000;
                        sb.Append("<Member Hierarchy=\"" + X(m.Hier.UName) + "\"><UName>" + X(m.UName) + "</UName><Caption>" + X(m.Caption) + "</Caption><LName>" + X(m.Level.UName) +
                                  "</LName><LNum>" + m.Level.Depth + "</LNum><DisplayInfo>" + info + "</DisplayInfo>");
                        foreach (var p in props[k]) { var v = Evaluator.MemberProperty(m, p.Name); if (v != null) sb.Append("<" + p.Elem + ">" + X(Program.Text(v)) + "</" + p.Elem + ">"); }
                        sb.Append("</Member>");
                    }
                    sb.Append("</Tuple>");
                }
                sb.Append("</Tuples></Axis>");
            }
            sb.Append("</Axes><CellData>");
            int ordinal = 0;
            foreach (var combo in axes.Any(s => s.T.Count == 0) ? new List<List<Member[]>>() : Combos(axes))
            {
                var coord = Coord(ev, combo);
                var v = ev.AxisCell(coord);
                string fmt = ev.FormatOf(coord);
                if (v != null)
                {
                    sb.Append("<Cell CellOrdinal=\"" + ordinal + "\">");
                    foreach (var p in cellProps)
                    {
                        object pv = p == "VALUE" ? v : p == "FORMATTED_VALUE" ? Format(v, fmt) : p == "FORMAT_STRING" ? fmt : p == "CELL_ORDINAL" ? (object)(uint)ordinal : CellProperty(ev, coord, p);
                        if (pv == null) continue;
                        string e = CellElems[p];
                        sb.Append("<" + e + (p == "VALUE" ? " xsi:type=\"" + XsdType(v) + "\"" : "") + ">" + X(Program.Text(pv)) + "</" + e + ">");
                    }
                    sb.Append("</Cell>");
                }
                ordinal++;
            }
            return sb.Append("</CellData></root>").ToString();
        }

        static readonly Dictionary<string, string> CellElems = new Dictionary<string, string> {
            ["VALUE"] = "Value", ["FORMATTED_VALUE"] = "FmtValue", ["FORMAT_STRING"] = "FormatString", ["CELL_ORDINAL"] = "CellOrdinal", ["FORE_COLOR"] = "ForeColor",
            ["BACK_COLOR"] = "BackColor", ["FONT_NAME"] = "FontName", ["FONT_SIZE"] = "FontSize", ["FONT_FLAGS"] = "FontFlags", ["LANGUAGE"] = "Language" };

        static object CellProperty(Evaluator ev, Member[] coord, string p)
        {
            var m = coord.Where(x => x.Props.ContainsKey(p)).OrderBy(x => x.SolveOrder).LastOrDefault();
            var v = m == null ? null : ev.Prop(m, p, coord);
            return v is double d && p != "FONT_NAME" ? (object)(long)d : v;
        }

        /// <summary>
        /// Any value that is neither a string nor a boolean is typed xsd:double, unlike Analysis
        /// Services, which types a cell by its measure's data type, such as xsd:int for a count.
        /// </summary>
        static string XsdType(object v) => v is string ? "xsd:string" : v is bool ? "xsd:boolean" : "xsd:double";

        public static string Format(object v, string fmt)
        {
            if (!(v is double d)) return Program.Text(v);
            // Currency always uses a dollar sign and the invariant culture, unlike Analysis
            // Services, which formats by the connection's locale. A named format other than the
            // five listed here is passed to .NET as a custom format string, and the plain number
            // is returned if .NET rejects it.
            switch ((fmt ?? "").ToUpperInvariant())
            {
                case "": case "GENERAL NUMBER": return d.ToString(CultureInfo.InvariantCulture);
                case "PERCENT": fmt = "0.00%"; break;
                case "CURRENCY": fmt = "$#,##0.00"; break;
                case "STANDARD": fmt = "#,##0.00"; break;
                case "FIXED": fmt = "0.00"; break;
            }
            try { return d.ToString(fmt, CultureInfo.InvariantCulture); } catch (FormatException) { return d.ToString(CultureInfo.InvariantCulture); }
        }

        // DIMENSION PROPERTIES that apply to hierarchy h: intrinsic names, or names qualified by h's levels.
        static IEnumerable<(string Name, string Full, string Elem, string Type)> Props(List<Node> props, Hier h)
        {
            foreach (var p in props)
            {
                string text = p.PathText, name = p.Path.Last().Name;
                if (p.Path.Count == 1)
                {
                    if (Intrinsic.TryGetValue(name.ToUpperInvariant(), out var t)) yield return (name, h.UName + ".[" + name.ToUpperInvariant() + "]", name.ToUpperInvariant(), t);
                    else if (h.Levels.Any(l => l.Props.Contains(name, StringComparer.OrdinalIgnoreCase))) yield return (name, h.Levels.First(l => l.Props.Contains(name, StringComparer.OrdinalIgnoreCase)).UName + ".[" + name + "]", XmlConvert.EncodeLocalName(name), "xsd:string");
                }
                else if (text.StartsWith(h.UName + ".", StringComparison.OrdinalIgnoreCase) || text.StartsWith(h.Dim.UName + ".[", StringComparison.OrdinalIgnoreCase) && !text.StartsWith(h.UName, StringComparison.OrdinalIgnoreCase) && h.Dim.Hiers.Count == 1)
                    yield return (name, text, XmlConvert.EncodeLocalName(text), Intrinsic.TryGetValue(name.ToUpperInvariant(), out var t2) ? t2 : "xsd:string");
            }
        }

        static readonly Dictionary<string, string> Intrinsic = new Dictionary<string, string> {
            ["MEMBER_NAME"] = "xsd:string", ["MEMBER_TYPE"] = "xsd:short", ["MEMBER_CAPTION"] = "xsd:string", ["MEMBER_UNIQUE_NAME"] = "xsd:string", ["LEVEL_UNIQUE_NAME"] = "xsd:string",
            ["LEVEL_NUMBER"] = "xsd:int", ["PARENT_UNIQUE_NAME"] = "xsd:string", ["PARENT_LEVEL"] = "xsd:int", ["PARENT_COUNT"] = "xsd:int", ["CHILDREN_CARDINALITY"] = "xsd:int",
            ["MEMBER_KEY"] = "xsd:string", ["MEMBER_VALUE"] = "xsd:string", ["DESCRIPTION"] = "xsd:string", ["MEMBER_ORDINAL"] = "xsd:int", ["KEY0"] = "xsd:string",
            ["DIMENSION_UNIQUE_NAME"] = "xsd:string", ["HIERARCHY_UNIQUE_NAME"] = "xsd:string", ["IS_DATAMEMBER"] = "xsd:boolean", ["IS_PLACEHOLDERMEMBER"] = "xsd:boolean" };

        // Tabular flattening: the rows axis gives one caption column per level it shows, the columns axis one value column per tuple.
        static string Tabular(Evaluator ev, List<SetV> axes)
        {
            if (axes.Count > 2) throw new MdxException("A tabular result can hold at most two axes.");
            var cols = axes.Count > 0 ? axes[0] : new SetV(new Hier[0]).Add(new Member[0]);
            var rows = axes.Count > 1 ? axes[1] : new SetV(new Hier[0]).Add(new Member[0]);
            var levelCols = new List<(int Pos, Level Level)>();
            for (int k = 0; k < (rows.H ?? new Hier[0]).Length; k++)
            {
                var depths = rows.T.Select(t => t[k].Level.Depth).ToList();
                if (depths.Count == 0) continue;
                for (int d = depths.Min(); d <= depths.Max(); d++) levelCols.Add((k, rows.H[k].Levels[d]));
            }
            var rs = new Rowset();
            foreach (var lc in levelCols) rs.Cols.Add((lc.Level.UName + ".[MEMBER_CAPTION]", "xsd:string"));
            var values = rows.T.Select(r => cols.T.Select(c => ev.AxisCell(Coord(ev, new[] { r, c }))).ToList()).ToList();
            for (int i = 0; i < cols.T.Count; i++)
                rs.Cols.Add((cols.T[i].Length == 0 ? "[Measures].[" + ev.Base[ev.Cube.Measures.Index].Name + "]" : string.Join(".", cols.T[i].Select(m => m.UName)),
                             values.Any(v => v[i] is string) ? "xsd:string" : "xsd:double"));
            for (int r = 0; r < rows.T.Count; r++)
            {
                var row = new Dictionary<string, object>();
                for (int j = 0; j < levelCols.Count; j++)
                {
                    var m = rows.T[r][levelCols[j].Pos];
                    while (m != null && m.Level.Depth > levelCols[j].Level.Depth) m = m.Parent;
                    row[rs.Cols[j].Name] = m != null && m.Level == levelCols[j].Level ? m.Caption : null;
                }
                for (int i = 0; i < cols.T.Count; i++) row[rs.Cols[levelCols.Count + i].Name] = values[r][i];
                rs.Rows.Add(row);
            }
            return rs.Xml();
        }

        // DRILLTHROUGH: the fact rows under the statement's first cell.
        static string Drillthrough(Cube cube, Evaluator ev, List<SetV> axes, int maxRows)
        {
            if (axes.Any(a => a.T.Count == 0)) throw new MdxException("DRILLTHROUGH needs a statement that selects one cell.");
            var coord = Coord(ev, axes.Select(a => a.T[0]));
            if (coord.Any(m => m.Expr != null) || ev.Slicer != null) throw new MdxException("DRILLTHROUGH cannot drill through a calculated cell or a slicer of several tuples.");
            var rs = new Rowset();
            var levels = cube.Hiers.Where(h => !h.IsMeasures).SelectMany(h => h.Levels.Skip(1)).ToList();
            foreach (var l in levels) rs.Cols.Add(("[$" + l.Hier.Dim.Name + "].[" + l.Name + "]", "xsd:string"));
            var measures = cube.Measures.Levels[0].Members.Where(m => m.Measure >= 0).ToList();
            foreach (var m in measures) rs.Cols.Add(("[" + cube.Name + "].[" + m.Name + "]", "xsd:double"));
            foreach (var f in cube.Facts)
            {
                if (maxRows >= 0 && rs.Rows.Count >= maxRows) break;
                if (Enumerable.Range(0, f.Leaf.Length).Any(h => f.Leaf[h] < coord[h].Ordinal || f.Leaf[h] > coord[h].Hi)) continue;
                var row = new Dictionary<string, object>();
                foreach (var l in levels)
                {
                    var m = l.Hier.Levels.Last().Members.First(x => x.Ordinal == f.Leaf[l.Hier.Index]);
                    while (m.Level != l) m = m.Parent;
                    row["[$" + l.Hier.Dim.Name + "].[" + l.Name + "]"] = m.Caption;
                }
                foreach (var m in measures) row["[" + cube.Name + "].[" + m.Name + "]"] = f.Values[m.Measure];
                rs.Rows.Add(row);
            }
            return rs.Xml();
        }

        static string X(string s) => Program.X(s);
    }
}
