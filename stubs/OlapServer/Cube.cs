// Stand-in for Analysis Services (not the real server): the sample database "Sales" and its cube "Sales",
// defined here in data and computed from an in-memory fact table.
using System;
using System.Collections.Generic;
using System.Linq;

namespace OlapServer
{
    class Dim { public string Name; public int Type; public List<Hier> Hiers = new List<Hier>(); public string UName => "[" + Name + "]"; }

    class Hier
    {
        public Dim Dim; public string Name, UName; public int Index; public List<Level> Levels = new List<Level>(); public Member All;
        public bool IsMeasures => Dim.Type == 2;
        public Member Default => IsMeasures ? Levels[0].Members[0] : All;
        public IEnumerable<Member> Members => Levels.SelectMany(l => l.Members).OrderBy(m => m.Ordinal);
    }

    class Level
    {
        public Hier Hier; public string Name, UName; public int Depth, Type; public List<Member> Members = new List<Member>();
        public List<string> Props = new List<string>();
    }

    class Member
    {
        public Level Level; public Member Parent; public List<Member> Children = new List<Member>();
        public string Name, Key, UName; public int Ordinal, Hi, Type = 1, SolveOrder, Measure = -1;
        public bool Visible = true;
        public Node Expr; public string ExprText; public Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public Hier Hier => Level.Hier;
        public string Caption => Name;
        public string Format => Props.TryGetValue("FORMAT_STRING", out var f) ? f as string : null;
        public bool IsAncestorOf(Member m) { for (var p = m?.Parent; p != null; p = p.Parent) if (p == this) return true; return false; }
    }

    class Fact { public int[] Leaf; public double[] Values; }

    class Kpi { public string Name, Value, Goal, Status, Trend; }

    class Cube
    {
        public string Catalog = "Sales", Name = "Sales";
        public List<Dim> Dims = new List<Dim>();
        public List<Hier> Hiers = new List<Hier>();
        public Hier Measures;
        public List<Fact> Facts = new List<Fact>();
        public Dictionary<string, string> Sets = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public List<Kpi> Kpis = new List<Kpi>();
        /// <summary>
        /// A fixed value, whereas a real server reports the time its cube was last processed.
        /// </summary>
        public static readonly DateTime Updated = new DateTime(2024, 1, 1);

        // Products (category, name, list price, colour); "Kids Bike" is never sold, so NON EMPTY drops it.
        public static readonly string[][] Products = {
            new[] { "Bikes", "Mountain Bike", "1000", "Red" }, new[] { "Bikes", "Road Bike", "1200", "Black" },
            new[] { "Bikes", "Kids Bike", "300", "Blue" }, new[] { "Clothing", "Jersey", "50", "Yellow" },
            new[] { "Clothing", "Gloves", "20", "Black" }, new[] { "Accessories", "Helmet", "35", "White" },
            new[] { "Accessories", "Bottle", "5", "Blue" } };
        public static readonly string[] Regions = { "North", "South", "East", "West" };
        public static readonly int[] Years = { 2023, 2024 };
        static readonly string[] MonthNames = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };

        // The fact rule: one row per product, month (0-23) and region, unless (p + m + r) % 5 == 0;
        // Quantity = 1 + (3p + 5m + 7r) % 9, Amount = Quantity * list price. Product 2 has no rows.
        public static IEnumerable<int[]> FactRows()
        {
            for (int p = 0; p < Products.Length; p++)
                for (int m = 0; m < 24; m++)
                    for (int r = 0; r < Regions.Length; r++)
                        if (p != 2 && (p + m + r) % 5 != 0) yield return new[] { p, m, r, 1 + (3 * p + 5 * m + 7 * r) % 9 };
        }

        /// <summary>
        /// Everything is built in memory when the cube is constructed, with members and facts
        /// generated from the arrays above, whereas a real server reads them from the data it has
        /// processed.
        /// </summary>
        public Cube()
        {
            var product = AddHier("Product", 3, "Category", "Product");
            var date = AddHier("Date", 1, "Year", "Quarter", "Month");
            var region = AddHier("Region", 3, "Region");
            date.Levels[1].Type = 0x14; date.Levels[2].Type = 0x44; date.Levels[3].Type = 0x84;
            product.Levels[2].Props.Add("Color");
            foreach (var p in Products)
            {
                var cat = product.All.Children.FirstOrDefault(c => c.Key == p[0]) ?? Child(product.All, p[0], p[0]);
                Child(cat, p[1], p[1]).Props["Color"] = p[3];
            }
            foreach (var y in Years)
            {
                var ym = Child(date.All, y.ToString(), y.ToString());
                for (int q = 1; q <= 4; q++)
                {
                    var qm = Child(ym, "Q" + q + " " + y, (y * 10 + q).ToString());
                    for (int m = 3 * q - 3; m < 3 * q; m++) Child(qm, MonthNames[m] + " " + y, (y * 100 + m + 1).ToString());
                }
            }
            foreach (var r in Regions) Child(region.All, r, r);
            foreach (var h in Hiers) Number(h.All, 0);

            var md = new Dim { Name = "Measures", Type = 2 };
            Measures = new Hier { Dim = md, Name = "Measures", UName = "[Measures]", Index = Hiers.Count };
            md.Hiers.Add(Measures); Dims.Insert(0, md); Hiers.Add(Measures);
            Measures.Levels.Add(new Level { Hier = Measures, Name = "MeasuresLevel", UName = "[Measures].[MeasuresLevel]" });
            AddMeasure("Amount", "#,0.00", null).Measure = 0;
            AddMeasure("Quantity", "#,0", null).Measure = 1;
            AddMeasure("Average Price", "#,0.00", "[Measures].[Amount] / [Measures].[Quantity]");
            Kpis.Add(new Kpi { Name = "Sales Target", Value = "[Measures].[Amount]", Goal = "[Measures].[Sales Target Goal]", Status = "[Measures].[Sales Target Status]", Trend = "[Measures].[Sales Target Trend]" });
            AddMeasure("Sales Target Goal", "#,0.00", "[Measures].[Quantity] * 150").Visible = false;
            AddMeasure("Sales Target Status", "0", "IIF([Measures].[Amount] >= [Measures].[Sales Target Goal], 1, IIF([Measures].[Amount] >= 0.8 * [Measures].[Sales Target Goal], 0, -1))").Visible = false;
            AddMeasure("Sales Target Trend", "0", "IIF(ISEMPTY(([Measures].[Amount], [Date].[Date].CURRENTMEMBER.PREVMEMBER)), 0, IIF([Measures].[Amount] >= ([Measures].[Amount], [Date].[Date].CURRENTMEMBER.PREVMEMBER), 1, -1))").Visible = false;
            Sets["Top 3 Products"] = "TOPCOUNT([Product].[Product].[Product].MEMBERS, 3, [Measures].[Amount])";

            var leaves = Hiers.Take(3).Select(h => h.Levels.Last().Members).ToArray();
            foreach (var f in FactRows())
                Facts.Add(new Fact { Leaf = new[] { leaves[0][f[0]].Ordinal, leaves[1][f[1]].Ordinal, leaves[2][f[2]].Ordinal }, Values = new double[] { f[3] * double.Parse(Products[f[0]][2]), f[3] } });
        }

        /// <summary>
        /// Each dimension here gets a single hierarchy with the dimension's own name, whereas a
        /// real cube's dimensions usually carry an attribute hierarchy per attribute and may add
        /// user hierarchies.
        /// </summary>
        Hier AddHier(string name, int type, params string[] levels)
        {
            var d = new Dim { Name = name, Type = type };
            var h = new Hier { Dim = d, Name = name, UName = "[" + name + "].[" + name + "]", Index = Hiers.Count };
            d.Hiers.Add(h); Dims.Add(d); Hiers.Add(h);
            foreach (var l in new[] { "(All)" }.Concat(levels))
                h.Levels.Add(new Level { Hier = h, Name = l, UName = h.UName + ".[" + l + "]", Depth = h.Levels.Count, Type = h.Levels.Count == 0 ? 1 : 0 });
            h.All = new Member { Level = h.Levels[0], Name = "All", Key = "All", UName = h.UName + ".[All]", Type = 2 };
            h.Levels[0].Members.Add(h.All);
            return h;
        }

        static Member Child(Member parent, string name, string key)
        {
            var l = parent.Hier.Levels[parent.Level.Depth + 1];
            var m = new Member { Level = l, Parent = parent, Name = name, Key = key, UName = l.UName + ".&[" + key + "]" };
            parent.Children.Add(m); l.Members.Add(m);
            return m;
        }

        // Depth-first numbering: Ordinal is the position in the hierarchy, Hi the last ordinal below it,
        // so a fact belongs to m when its leaf's ordinal lies in [m.Ordinal, m.Hi].
        static int Number(Member m, int next)
        {
            m.Ordinal = next++;
            foreach (var c in m.Children) next = Number(c, next);
            m.Hi = next - 1;
            return next;
        }

        Member AddMeasure(string name, string format, string expr)
        {
            var l = Measures.Levels[0];
            var m = new Member { Level = l, Name = name, Key = name, UName = "[Measures].[" + name + "]", Type = 3, Ordinal = l.Members.Count };
            m.Props["FORMAT_STRING"] = format;
            if (expr != null) { m.Expr = new Parser(expr).Expression(); m.ExprText = expr; m.Type = 4; }
            l.Members.Add(m);
            return m;
        }

        public static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    }
}
