// Stand-in for Analysis Services (not the real server): CREATE GLOBAL CUBE, which writes a local cube
// file (the stand-in's own XML form, not the real server's) holding the named stored measures over the
// named hierarchies, at the levels and for the members listed, computed from the cube's fact table.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace OlapServer
{
    /// <summary>
    /// Is recognizes the statement, and Create parses it with the Head, Item and Part patterns,
    /// looks up each measure, hierarchy, level and listed member in the source cube, then scans the
    /// fact rows once, grouping them by their members at each hierarchy's deepest listed level, and
    /// saves the cells as XML. Every measure is summed here, whatever its aggregate function,
    /// whereas Analysis Services keeps each measure's own aggregation in a local cube.
    /// </summary>
    static class LocalCube
    {
        const RegexOptions Opt = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        const string Name = @"\[((?:[^\]]|\]\])+)\]";
        static readonly Regex Head = new Regex(@"^\s*CREATE\s+GLOBAL\s+CUBE\s+" + Name + @"\s+STORAGE\s+'((?:[^']|'')*)'\s+FROM\s+" + Name + @"\s*\((.*)\)\s*$", Opt);
        // MEASURE [cube].[name] | DIMENSION [cube].[dim](.[hier])? followed by an optional (LEVEL ..., MEMBER ...) list.
        static readonly Regex Item = new Regex(@"(MEASURE|DIMENSION)\s+" + Name + @"\.((?:\[(?:[^\]]|\]\])+\]\.?)+)\s*(?:\(([^()]*)\))?", Opt);
        static readonly Regex Part = new Regex(@"(LEVEL|MEMBER)\s+((?:\[(?:[^\]]|\]\])+\]|&|\.)+)", Opt);

        public static bool Is(string statement) => Regex.IsMatch(statement, @"^\s*CREATE\s+GLOBAL\s+CUBE\b", Opt);

        public static void Create(Cube cube, string statement)
        {
            var head = Head.Match(statement);
            if (!head.Success) throw new MdxException("CREATE GLOBAL CUBE needs a cube name, STORAGE 'file', FROM [cube] and a list of measures and dimensions.");
            string name = head.Groups[1].Value.Replace("]]", "]"), file = head.Groups[2].Value.Replace("''", "'");
            if (!Cube.Same(head.Groups[3].Value, cube.Name)) throw new MdxException("The cube '" + head.Groups[3].Value + "' does not exist.");
            // Windows reads both separators, so a path the client built with backslashes is the same file here.
            if (Path.DirectorySeparatorChar == '/') file = file.Replace('\\', '/');

            var measures = new List<Member>();
            var hiers = new List<(Hier Hier, Level Level, List<Member> Members)>();
            foreach (Match item in Item.Matches(head.Groups[4].Value))
            {
                if (!Cube.Same(item.Groups[2].Value.Replace("]]", "]"), cube.Name)) throw new MdxException("The cube '" + item.Groups[2].Value + "' is not the source cube.");
                string uname = item.Groups[3].Value.TrimEnd('.');
                if (item.Groups[1].Value.ToUpperInvariant() == "MEASURE")
                {
                    var m = cube.Measures.Levels[0].Members.FirstOrDefault(x => Cube.Same(x.UName, "[Measures]." + uname) || Cube.Same("[" + x.Name + "]", uname));
                    if (m == null || m.Measure < 0) throw new MdxException("The measure " + uname + " is not a stored measure of the cube.");
                    measures.Add(m);
                    continue;
                }
                var h = cube.Hiers.FirstOrDefault(x => !x.IsMeasures && (Cube.Same(x.UName, uname) || Cube.Same(x.Dim.UName, uname)));
                if (h == null) throw new MdxException("The dimension " + uname + " does not exist in the cube.");
                Level level = null;
                var members = new List<Member>();
                foreach (Match part in Part.Matches(item.Groups[4].Value))
                {
                    string p = part.Groups[2].Value;
                    if (part.Groups[1].Value.ToUpperInvariant() == "MEMBER")
                        members.Add(h.Members.FirstOrDefault(x => Cube.Same(x.UName, p)) ?? throw new MdxException("The member " + p + " does not exist."));
                    else
                    {
                        var l = h.Levels.FirstOrDefault(x => Cube.Same(x.UName, p) || Cube.Same("[" + x.Name + "]", p)) ?? throw new MdxException("The level " + p + " does not exist.");
                        if (level == null || l.Depth > level.Depth) level = l;
                    }
                }
                // Without levels listed the cube keeps the hierarchy's lowest level.
                hiers.Add((h, level ?? h.Levels.Last(), members));
            }
            if (measures.Count == 0 || hiers.Count == 0) throw new MdxException("A local cube needs at least one stored measure and one dimension.");

            // One cell per combination of the hierarchies' members at their levels, summing the facts under them.
            var cells = new Dictionary<string, (Member[] Keys, double[] Values)>();
            foreach (var f in cube.Facts)
            {
                if (hiers.Any(x => x.Members.Count > 0 && !x.Members.Any(m => f.Leaf[x.Hier.Index] >= m.Ordinal && f.Leaf[x.Hier.Index] <= m.Hi))) continue;
                var keys = hiers.Select(x => x.Level.Members.First(m => f.Leaf[x.Hier.Index] >= m.Ordinal && f.Leaf[x.Hier.Index] <= m.Hi)).ToArray();
                string k = string.Join("|", keys.Select(m => m.UName));
                if (!cells.TryGetValue(k, out var cell)) cells[k] = cell = (keys, new double[measures.Count]);
                for (int i = 0; i < measures.Count; i++) cell.Values[i] += f.Values[measures[i].Measure];
            }
            new XDocument(new XElement("LocalCube", new XAttribute("Name", name), new XAttribute("Source", cube.Name),
                measures.Select(m => new XElement("Measure", new XAttribute("UniqueName", m.UName))),
                hiers.Select(x => new XElement("Hierarchy", new XAttribute("UniqueName", x.Hier.UName), new XAttribute("Level", x.Level.UName),
                    x.Members.Select(m => new XElement("Member", new XAttribute("UniqueName", m.UName))))),
                cells.Values.Select(c => new XElement("Cell",
                    c.Keys.Select(m => new XElement("Member", new XAttribute("UniqueName", m.UName), m.Caption)),
                    c.Values.Select((v, i) => new XElement("Value", new XAttribute("Measure", measures[i].UName), Program.Text(v))))))).Save(file);
        }
    }
}
