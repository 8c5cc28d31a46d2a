// Stand-in for Analysis Services (not the real server): a small MDX tokenizer, recursive-descent
// parser and evaluator for the subset that the program and ADOMD.NET send.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace OlapServer
{
    /// <summary>
    /// Parser splits the whole text into tokens in its constructor, then Statement builds a Query
    /// of Node trees by recursive descent. Evaluator takes that Query with a Cube, registers the
    /// WITH members and applies the WHERE slicer. Eval then turns each Node into a member, tuple,
    /// SetV or plain value, and Cell computes values and caches them by coordinate. Unlike Analysis
    /// Services, stored cells come only from summing fact rows, and any function name not handled
    /// in Fn throws an MdxException.
    /// </summary>
    class MdxException : Exception { public MdxException(string m) : base(m) { } }

    class Seg { public string Name; public bool Key; public override string ToString() => (Key ? "&[" : "[") + Name.Replace("]", "]]") + "]"; }

    class Node
    {
        public string K, S; public double N; public object V;
        public List<Node> A = new List<Node>(); public List<Seg> Path;
        public string PathText => string.Join(".", Path.Select(p => p.ToString()));
    }

    class Tok { public char T; public string S; public bool Key; public double N; }

    class Axis { public Node Set; public bool NonEmpty; public List<Node> Props = new List<Node>(); public int Ordinal; }

    class WithItem { public bool IsSet; public Node Name, Expr; public Dictionary<string, Node> Props = new Dictionary<string, Node>(StringComparer.OrdinalIgnoreCase); }

    class Query
    {
        public List<WithItem> With = new List<WithItem>(); public List<Axis> Axes = new List<Axis>();
        public string Cube; public Node Where; public List<string> CellProps; public bool Drillthrough; public int MaxRows = -1;
    }

    class Parser
    {
        readonly List<Tok> toks = new List<Tok>(); int pos;
        static readonly HashSet<string> Methods = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
            "MEMBERS", "ALLMEMBERS", "CHILDREN", "PARENT", "NAME", "UNIQUENAME", "UNIQUE_NAME", "CAPTION", "CURRENTMEMBER", "DEFAULTMEMBER",
            "LEVEL", "HIERARCHY", "DIMENSION", "PREVMEMBER", "NEXTMEMBER", "FIRSTCHILD", "LASTCHILD", "FIRSTSIBLING", "LASTSIBLING",
            "SIBLINGS", "COUNT", "ORDINAL", "VALUE", "LEVELS", "DATAMEMBER", "ITEM", "LAG", "LEAD", "PROPERTIES", "MEMBER_CAPTION", "CURRENT" };

        public Parser(string text, IDictionary<string, object> parameters = null)
        {
            int i = 0;
            while (i < text.Length)
            {
                char c = text[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '/' && i + 1 < text.Length && text[i + 1] == '*') { int e = text.IndexOf("*/", i + 2); i = e < 0 ? text.Length : e + 2; continue; }
                if ((c == '-' || c == '/') && i + 1 < text.Length && text[i + 1] == c) { while (i < text.Length && text[i] != '\n') i++; continue; }
                if (c == '[' || (c == '&' && i + 1 < text.Length && text[i + 1] == '['))
                {
                    bool key = c == '&'; if (key) i++;
                    var sb = new StringBuilder(); i++;
                    while (i < text.Length) { if (text[i] == ']') { if (i + 1 < text.Length && text[i + 1] == ']') { sb.Append(']'); i += 2; continue; } break; } sb.Append(text[i++]); }
                    i++; toks.Add(new Tok { T = 'b', S = sb.ToString(), Key = key }); continue;
                }
                if (c == '"' || c == '\'')
                {
                    var sb = new StringBuilder(); i++;
                    while (i < text.Length) { if (text[i] == c) { if (i + 1 < text.Length && text[i + 1] == c) { sb.Append(c); i += 2; continue; } break; } sb.Append(text[i++]); }
                    i++; toks.Add(new Tok { T = 's', S = sb.ToString() }); continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < text.Length && char.IsDigit(text[i + 1])))
                {
                    int s = i; while (i < text.Length && (char.IsDigit(text[i]) || text[i] == '.' || ((text[i] == 'e' || text[i] == 'E') && i + 1 < text.Length && (char.IsDigit(text[i + 1]) || text[i + 1] == '-')))) { if (text[i] == 'e' || text[i] == 'E') i++; i++; }
                    toks.Add(new Tok { T = 'n', N = double.Parse(text.Substring(s, i - s), CultureInfo.InvariantCulture) }); continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '$' || c == '@')
                {
                    int s = i; i++; while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_' || text[i] == '$' || text[i] == '!')) i++;
                    string w = text.Substring(s, i - s);
                    if (w.IndexOf('!') >= 0) w = w.Substring(w.LastIndexOf('!') + 1);
                    if (c == '@')
                    {
                        if (parameters == null || !parameters.TryGetValue(w.Substring(1), out var v)) throw new MdxException("The parameter '" + w + "' has no value.");
                        toks.Add(v is double d ? new Tok { T = 'n', N = d } : new Tok { T = 's', S = Convert.ToString(v, CultureInfo.InvariantCulture) }); continue;
                    }
                    toks.Add(new Tok { T = 'i', S = w }); continue;
                }
                string two = i + 1 < text.Length ? text.Substring(i, 2) : "";
                if (two == "<>" || two == "<=" || two == ">=") { toks.Add(new Tok { T = 'o', S = two }); i += 2; continue; }
                if ("(){},.+-*/=<>:;^&|".IndexOf(c) < 0) throw new MdxException("MDX syntax: unexpected character '" + c + "'.");
                toks.Add(new Tok { T = 'o', S = c.ToString() }); i++;
            }
            toks.Add(new Tok { T = 'e', S = "" });
        }

        Tok Peek(int k = 0) => toks[Math.Min(pos + k, toks.Count - 1)];
        bool IsOp(string s, int k = 0) => Peek(k).T == 'o' && Peek(k).S == s;
        bool IsWord(string w, int k = 0) => Peek(k).T == 'i' && Cube.Same(Peek(k).S, w);
        bool Accept(string s) { if (IsOp(s) || IsWord(s)) { pos++; return true; } return false; }
        void Expect(string s) { if (!Accept(s)) throw new MdxException("MDX syntax: expected '" + s + "' near '" + Near() + "'."); }
        string Near() => Peek().T == 'e' ? "end of statement" : Peek().T == 'b' ? "[" + Peek().S + "]" : Peek().T == 'n' ? Peek().N.ToString(CultureInfo.InvariantCulture) : Peek().S;

        public Query Statement()
        {
            var q = new Query();
            if (Accept("DRILLTHROUGH"))
            {
                q.Drillthrough = true;
                // MAXROWS is kept in the Query, but a FIRSTROWSET number is read and discarded
                // here, whereas Analysis Services uses it to choose the partition whose rowset is
                // returned first.
                while (IsWord("MAXROWS") || IsWord("FIRSTROWSET")) { bool max = IsWord("MAXROWS"); pos++; int n = (int)Peek().N; pos++; if (max) q.MaxRows = n; }
            }
            if (Accept("WITH"))
                while (IsWord("MEMBER") || IsWord("SET"))
                {
                    var w = new WithItem { IsSet = Peek().S.ToUpperInvariant() == "SET" }; pos++;
                    w.Name = Postfix(); Expect("AS"); w.Expr = Quoted(Expression());
                    while (IsOp(",") && Peek(1).T == 'i' && IsOp("=", 2)) { string p = Peek(1).S; pos += 3; w.Props[p] = Expression(); }
                    q.With.Add(w);
                }
            Expect("SELECT");
            while (!IsWord("FROM"))
            {
                var a = new Axis();
                if (IsWord("NON") && IsWord("EMPTY", 1)) { pos += 2; a.NonEmpty = true; }
                a.Set = Expression();
                if (Accept("DIMENSION")) { }
                if (Accept("PROPERTIES")) do a.Props.Add(Postfix()); while (Accept(","));
                Expect("ON");
                if (Peek().T == 'n') { a.Ordinal = (int)Peek().N; pos++; }
                else if (Accept("AXIS")) { Expect("("); a.Ordinal = (int)Peek().N; pos++; Expect(")"); }
                else
                {
                    int o = Array.IndexOf(new[] { "COLUMNS", "ROWS", "PAGES", "SECTIONS", "CHAPTERS" }, Peek().S?.ToUpperInvariant());
                    if (o < 0) throw new MdxException("MDX syntax: unknown axis '" + Near() + "'.");
                    a.Ordinal = o; pos++;
                }
                q.Axes.Add(a);
                if (!Accept(",")) break;
            }
            Expect("FROM");
            if (IsOp("(")) throw new MdxException("The stand-in server does not evaluate subselects (FROM (SELECT ...)).");
            if (Peek().T != 'b' && Peek().T != 'i') throw new MdxException("MDX syntax: expected a cube name after FROM.");
            q.Cube = Peek().S; pos++;
            if (Accept("WHERE")) q.Where = Expression();
            if (IsWord("CELL") || IsWord("PROPERTIES"))
            {
                Accept("CELL"); Expect("PROPERTIES"); q.CellProps = new List<string>();
                do { q.CellProps.Add(Peek().S.ToUpperInvariant()); pos++; } while (Accept(","));
            }
            // The RETURN column list is consumed and not stored in the Query, whereas Analysis
            // Services returns only the columns it names.
            if (Accept("RETURN")) while (Peek().T != 'e') pos++;
            Accept(";");
            if (Peek().T != 'e') throw new MdxException("MDX syntax: unexpected '" + Near() + "' after the statement.");
            if (q.Axes.Select(x => x.Ordinal).Distinct().Count() != q.Axes.Count || q.Axes.Any(x => x.Ordinal >= q.Axes.Count))
                throw new MdxException("Axis numbers must be unique and start at 0 (COLUMNS) without gaps.");
            q.Axes.Sort((x, y) => x.Ordinal - y.Ordinal);
            return q;
        }

        // Old syntax: WITH MEMBER x AS 'expression'.
        static Node Quoted(Node n) => n.K == "str" ? new Parser(n.S).Expression() : n;

        public Node Expression()
        {
            var l = And();
            while (IsWord("OR") || IsWord("XOR")) { string op = Peek().S.ToUpperInvariant(); pos++; l = Bin(op, l, And()); }
            return l;
        }
        Node And() { var l = Not(); while (Accept("AND")) l = Bin("AND", l, Not()); return l; }
        Node Not() => Accept("NOT") ? new Node { K = "un", S = "NOT", A = { Not() } } : Compare();
        Node Compare()
        {
            var l = Add();
            foreach (var op in new[] { "=", "<>", "<=", ">=", "<", ">", "IS" })
                if (Accept(op)) return Bin(op, l, Add());
            return l;
        }
        Node Add()
        {
            var l = Mul();
            while (IsOp("+") || IsOp("-")) { string op = Peek().S; pos++; l = Bin(op, l, Mul()); }
            return l;
        }
        Node Mul()
        {
            var l = Unary();
            while (IsOp("*") || IsOp("/")) { string op = Peek().S; pos++; l = Bin(op, l, Unary()); }
            return l;
        }
        Node Unary() => Accept("-") ? new Node { K = "un", S = "-", A = { Unary() } } : Accept("+") ? Unary() : Range();
        Node Range() { var l = Postfix(); return Accept(":") ? Bin(":", l, Postfix()) : l; }
        static Node Bin(string op, Node l, Node r) => new Node { K = "bin", S = op, A = { l, r } };

        Node Postfix()
        {
            var n = Primary();
            while (IsOp("."))
            {
                var t = Peek(1);
                if (t.T == 'b' && n.K == "name") { n.Path.Add(new Seg { Name = t.S, Key = t.Key }); pos += 2; continue; }
                if (t.T != 'i') throw new MdxException("MDX syntax: unexpected '" + t.S + "' after '.'.");
                pos += 2;
                if (IsOp("(")) { var m = new Node { K = "fn", S = t.S.ToUpperInvariant(), A = { n } }; m.A.AddRange(Args()); n = m; }
                else if (n.K == "name" && !Methods.Contains(t.S)) n.Path.Add(new Seg { Name = t.S });
                else n = new Node { K = "fn", S = t.S.ToUpperInvariant(), A = { n } };
            }
            return n;
        }

        List<Node> Args()
        {
            Expect("("); var a = new List<Node>();
            if (!IsOp(")")) do a.Add(Expression()); while (Accept(","));
            Expect(")"); return a;
        }

        Node Primary()
        {
            var t = Peek();
            switch (t.T)
            {
                case 'n': pos++; return new Node { K = "num", N = t.N };
                case 's': pos++; return new Node { K = "str", S = t.S };
                case 'b': pos++; return new Node { K = "name", Path = new List<Seg> { new Seg { Name = t.S, Key = t.Key } } };
                case 'i':
                    pos++;
                    if (IsOp("(")) return new Node { K = "fn", S = t.S.ToUpperInvariant(), A = Args() };
                    if (Cube.Same(t.S, "NULL")) return new Node { K = "null" };
                    if (Cube.Same(t.S, "CASE"))
                    {
                        // CASE [x] WHEN a THEN b ... [ELSE e] END, kept as IIF-like node "case": [x or null, a, b, ..., e or null].
                        var n = new Node { K = "case" }; n.A.Add(IsWord("WHEN") ? new Node { K = "null" } : Expression());
                        while (Accept("WHEN")) { n.A.Add(Expression()); Expect("THEN"); n.A.Add(Expression()); }
                        n.A.Add(Accept("ELSE") ? Expression() : new Node { K = "null" }); Expect("END");
                        return n;
                    }
                    return new Node { K = "name", Path = new List<Seg> { new Seg { Name = t.S } } };
            }
            if (Accept("("))
            {
                var a = new List<Node> { Expression() };
                while (Accept(",")) a.Add(Expression());
                Expect(")");
                return a.Count == 1 ? a[0] : new Node { K = "tup", A = a };
            }
            if (Accept("{"))
            {
                var s = new Node { K = "set" };
                if (!IsOp("}")) do s.A.Add(Expression()); while (Accept(","));
                Expect("}"); return s;
            }
            throw new MdxException("MDX syntax: unexpected '" + Near() + "'.");
        }
    }

    class Tup { public Member[] M; public Tup(params Member[] m) { M = m; } }

    class SetV
    {
        public List<Member[]> T = new List<Member[]>(); public Hier[] H;
        public SetV(Hier[] h) { H = h; }
        public SetV Add(Member[] t) { if (H == null) H = t.Select(m => m.Hier).ToArray(); T.Add(t); return this; }
        public static SetV Of(IEnumerable<Member[]> ts, Hier[] h) { var s = new SetV(h); foreach (var t in ts) s.Add(t); return s; }
    }

    class Evaluator
    {
        public readonly Cube Cube; readonly List<Member> calcs = new List<Member>();
        readonly Dictionary<string, SetV> sets = new Dictionary<string, SetV>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, object> cache = new Dictionary<string, object>();
        int depth;

        // Base: the default members with the slicer's tuple in place; Slicer: a slicer of several tuples, whose stored cells add up;
        // a calculated cell over it is computed from those sums (agg: its stored cells are aggregated over the slicer).
        public Member[] Base; public SetV Slicer, Where; bool agg;

        public Evaluator(Cube cube, Query q)
        {
            Cube = cube; Base = DefaultCoord();
            calcs.AddRange(cube.Measures.Levels[0].Members.Where(m => m.Expr != null));
            if (q == null) return;
            if (q.With.Any(w => w.Name.K != "name")) throw new MdxException("A calculated member or set needs a name.");
            foreach (var w in q.With.Where(w => !w.IsSet)) calcs.Add(NewCalc(w));
            if (q.Where != null)
            {
                Where = ToSet(Eval(q.Where, Base));
                if (Where.T.Count == 1) Base = With(Base, Where.T[0]); else Slicer = Where;
            }
            foreach (var w in q.With.Where(w => w.IsSet)) sets[w.Name.Path.Last().Name] = ToSet(Eval(w.Expr, Base));
        }

        public object AxisCell(Member[] coord)
        {
            if (Slicer == null) return Cell(coord);
            if (coord.Any(m => m.Expr != null)) { agg = true; try { return Cell(coord); } finally { agg = false; } }
            var v = Slicer.T.Select(t => Cell(With(coord, t))).Where(x => x != null).ToList();
            return v.Count == 0 ? null : v.All(x => x is double) ? v.Sum(x => (double)x) : v[0];
        }

        Member NewCalc(WithItem w)
        {
            var path = w.Name.Path; var name = path.Last().Name;
            var owner = path.Count == 1 ? Cube.Measures : Resolve(path.Take(path.Count - 1).ToList(), false);
            Member parent = owner as Member; Hier h = parent?.Hier ?? (owner as Hier) ?? (owner as Dim)?.Hiers[0] ?? (owner as Level)?.Hier;
            if (h == null) throw new MdxException("Cannot place the calculated member " + w.Name.PathText + ".");
            if (parent == null && !h.IsMeasures) parent = h.All;
            var level = h.IsMeasures ? h.Levels[0] : h.Levels[Math.Min(parent.Level.Depth + 1, h.Levels.Count - 1)];
            var m = new Member { Level = level, Parent = h.IsMeasures ? null : parent, Name = name, Key = name, Type = 4, Expr = w.Expr, Ordinal = 1000000 + calcs.Count };
            m.UName = (h.IsMeasures ? "[Measures]" : parent.UName) + ".[" + name.Replace("]", "]]") + "]";
            foreach (var p in w.Props)
                if (Cube.Same(p.Key, "SOLVE_ORDER")) m.SolveOrder = (int)Num(Eval(p.Value, DefaultCoord()), DefaultCoord()); else m.Props[p.Key] = p.Value;
            return m;
        }

        // A property of a calculated member (FORMAT_STRING, FORE_COLOR...) is an expression evaluated for each cell.
        public object Prop(Member m, string name, Member[] coord) => m.Props.TryGetValue(name, out var v) ? (v is Node n ? ToVal(Eval(n, coord), coord) : v) : null;

        public Member[] DefaultCoord() => Cube.Hiers.Select(h => h.Default).ToArray();

        // ---- names ----
        public object Resolve(List<Seg> path, bool allowSets = true)
        {
            string text = string.Join(".", path.Select(p => p.ToString()));
            var calc = calcs.FirstOrDefault(c => Cube.Same(c.UName, text));
            if (calc != null) return calc;
            if (path.Count == 1 && allowSets)
            {
                if (sets.TryGetValue(path[0].Name, out var s)) return s;
                if (Cube.Sets.TryGetValue(path[0].Name, out var e)) return sets[path[0].Name] = ToSet(Eval(new Parser(e).Expression(), DefaultCoord()));
            }
            object cur = Cube.Dims.FirstOrDefault(d => !path[0].Key && Cube.Same(d.Name, path[0].Name));
            if (cur == null) throw new MdxException("The dimension, set or member '" + text + "' was not found in the cube '" + Cube.Name + "'.");
            for (int i = 1; i < path.Count; i++)
            {
                var seg = path[i]; object next = null;
                if (cur is Dim d)
                {
                    next = d.Hiers.FirstOrDefault(h => !seg.Key && Cube.Same(h.Name, seg.Name));
                    if (next == null) { cur = d.Hiers[0]; i--; continue; }
                }
                else if (cur is Hier h)
                {
                    next = (object)h.Levels.FirstOrDefault(l => !seg.Key && Cube.Same(l.Name, seg.Name))
                        ?? calcs.FirstOrDefault(c => c.Hier == h && !seg.Key && Cube.Same(c.Name, seg.Name) && (h.IsMeasures || c.Parent == h.All))
                        ?? h.Members.FirstOrDefault(m => seg.Key ? Cube.Same(m.Key, seg.Name) : Cube.Same(m.Name, seg.Name));
                }
                else if (cur is Level l)
                    next = l.Members.FirstOrDefault(m => seg.Key ? Cube.Same(m.Key, seg.Name) : Cube.Same(m.Name, seg.Name))
                        ?? calcs.FirstOrDefault(c => c.Level == l && !seg.Key && Cube.Same(c.Name, seg.Name));
                else if (cur is Member m)
                    next = m.Children.FirstOrDefault(c => seg.Key ? Cube.Same(c.Key, seg.Name) : Cube.Same(c.Name, seg.Name))
                        ?? calcs.FirstOrDefault(c => c.Parent == m && !seg.Key && Cube.Same(c.Name, seg.Name));
                if (next == null) throw new MdxException("The member or level '" + text + "' was not found in the cube '" + Cube.Name + "'.");
                cur = next;
            }
            return cur;
        }

        // ---- cells ----
        public object Cell(Member[] coord)
        {
            if (coord.Any(m => m == null)) return null;
            string key = (agg ? "~" : "") + string.Join("|", coord.Select(m => m.UName));
            if (cache.TryGetValue(key, out var v)) return v;
            Member calc = null;
            foreach (var m in coord) if (m.Expr != null && (calc == null || m.SolveOrder >= calc.SolveOrder)) calc = m;
            if (calc != null)
            {
                if (++depth > 60) throw new MdxException("Infinite recursion in the calculated member " + calc.UName + ".");
                try { v = ToVal(Eval(calc.Expr, coord), coord); } finally { depth--; }
            }
            else if (agg) { agg = false; try { v = AxisCell(coord); } finally { agg = true; } }
            else
            {
                // A stored cell is the sum of the chosen measure over every fact row whose leaf
                // ordinals fall in each coordinate member's Ordinal to Hi range. Analysis Services
                // applies each measure's own aggregate function instead, so results differ for
                // measures other than Sum, such as Count, Min, Max or DistinctCount.
                int mi = coord[Cube.Measures.Index].Measure; double sum = 0; bool any = false;
                foreach (var f in Cube.Facts)
                {
                    bool ok = true;
                    for (int h = 0; h < f.Leaf.Length && ok; h++) ok = f.Leaf[h] >= coord[h].Ordinal && f.Leaf[h] <= coord[h].Hi;
                    if (ok) { sum += f.Values[mi]; any = true; }
                }
                v = any ? (object)sum : null;
            }
            return cache[key] = v;
        }

        public string FormatOf(Member[] coord)
        {
            string f = null; int so = int.MinValue;
            foreach (var m in coord) if (m.Props.ContainsKey("FORMAT_STRING") && (m.Expr != null ? m.SolveOrder : int.MinValue + 1) >= so) { f = Convert.ToString(Prop(m, "FORMAT_STRING", coord), CultureInfo.InvariantCulture); so = m.Expr != null ? m.SolveOrder : so; }
            return f;
        }

        public Member[] With(Member[] coord, Member[] t) { var c = (Member[])coord.Clone(); foreach (var m in t) if (m != null) c[m.Hier.Index] = m; else return null; return c; }

        public object ToVal(object v, Member[] c)
        {
            switch (v)
            {
                case null: case double _: case string _: case bool _: case DateTime _: return v;
                case Member m: return Cell(With(c, new[] { m }) ?? c);
                case Tup t: var w = With(c, t.M); return w == null ? null : Cell(w);
                case SetV s when s.T.Count == 1: return Cell(With(c, s.T[0]));
                case SetV s when s.T.Count == 0: return null;
                case Hier h: return Cell(c);
            }
            throw new MdxException("A value was expected, got a " + Kind(v) + ".");
        }

        double Num(object v, Member[] c)
        {
            v = ToVal(v, c);
            if (v is bool b) return b ? 1 : 0;
            if (v is string s) return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : throw new MdxException("'" + s + "' is not a number.");
            return v == null ? 0 : v is DateTime t ? t.ToOADate() : (double)v;
        }

        bool Truth(object v, Member[] c) { v = ToVal(v, c); return v is bool b ? b : v is double d ? d != 0 : v is string s ? s.Length > 0 : false; }

        static string Kind(object v) => v == null ? "null" : v is SetV ? "set" : v is Tup ? "tuple" : v is Member ? "member" : v is Level ? "level" : v is Hier ? "hierarchy" : v is Dim ? "dimension" : "value";

        public SetV ToSet(object v)
        {
            switch (v)
            {
                case SetV s: return s;
                case Member m: return new SetV(new[] { m.Hier }).Add(new[] { m });
                case Tup t: return t.M.Any(x => x == null) ? new SetV(null) : new SetV(null).Add(t.M);
                case Level l: return SetV.Of(LevelMembers(l, false).Select(x => new[] { x }), new[] { l.Hier });
                case Hier h: return ToSet(h.Default);
                case Dim d: return ToSet(d.Hiers[0].Default);
                case null: return new SetV(null);
            }
            throw new MdxException("A set was expected, got a " + Kind(v) + ".");
        }

        Member ToMember(object v, Member[] c)
        {
            switch (v)
            {
                case Member m: return m;
                case null: return null;
                case Tup t when t.M.Length == 1: return t.M[0];
                case SetV s when s.T.Count == 1 && s.T[0].Length == 1: return s.T[0][0];
                case Hier h: return c[h.Index];
                case Dim d: return c[d.Hiers[0].Index];
            }
            throw new MdxException("A member was expected, got a " + Kind(v) + ".");
        }

        Hier ToHier(object v, Member[] c) => v is Hier h ? h : v is Dim d ? d.Hiers[0] : v is Level l ? l.Hier : ToMember(v, c)?.Hier;

        IEnumerable<Member> LevelMembers(Level l, bool all) =>
            all ? l.Members.Where(x => x.Visible).Concat(calcs.Where(x => x.Level == l && x.Visible && !l.Members.Contains(x))) : l.Members.Where(x => x.Expr == null);

        // ---- expressions ----
        public object Eval(Node n, Member[] c)
        {
            switch (n.K)
            {
                case "num": return n.N;
                case "str": return n.S;
                case "null": return null;
                case "val": return n.V;
                case "name": return Resolve(n.Path);
                case "tup":
                    var ms = n.A.Select(a => Eval(a, c)).ToList();
                    if (ms.All(x => x is Member || x == null)) return new Tup(ms.Cast<Member>().ToArray());
                    if (ms.All(x => x is Member || x is Tup)) return new Tup(ms.SelectMany(x => x is Tup t ? t.M : new[] { (Member)x }).ToArray());
                    if (ms.Any(x => x is SetV)) return Cross(ms.Select(ToSet).ToArray());
                    throw new MdxException("A tuple may hold only members.");
                case "set":
                    var s = new SetV(null);
                    foreach (var a in n.A) { var e = ToSet(Eval(a, c)); if (s.H == null) s.H = e.H; foreach (var t in e.T) s.Add(t); }
                    return s;
                case "un":
                    if (n.S == "NOT") return !Truth(Eval(n.A[0], c), c);
                    var u = ToVal(Eval(n.A[0], c), c); return u == null ? null : (object)-Num(u, c);
                case "bin": return Binary(n, c);
                case "fn": return Fn(n, c);
                case "case":
                    var subject = n.A[0].K == "null" ? null : ToVal(Eval(n.A[0], c), c);
                    for (int i = 1; i + 1 < n.A.Count; i += 2)
                        if (subject == null ? Truth(Eval(n.A[i], c), c) : CompareVal(subject, ToVal(Eval(n.A[i], c), c)) == 0) return Eval(n.A[i + 1], c);
                    return Eval(n.A.Last(), c);
            }
            throw new MdxException("Cannot evaluate " + n.K + ".");
        }

        object Binary(Node n, Member[] c)
        {
            var l = Eval(n.A[0], c); var r = Eval(n.A[1], c);
            switch (n.S)
            {
                case "AND": return Truth(l, c) && Truth(r, c);
                case "OR": return Truth(l, c) || Truth(r, c);
                case "XOR": return Truth(l, c) ^ Truth(r, c);
                case "IS": return (l is Member || l == null) && (r is Member || r == null) ? ReferenceEquals(ToMember(l, c), ToMember(r, c)) : ReferenceEquals(l, r);
                case ":":
                    // A NULL end runs from the level's first member, or to its last.
                    var a = ToMember(l, c); var b = ToMember(r, c);
                    if (a == null && b == null) throw new MdxException("The range operator needs a member at one end.");
                    var lm = (a ?? b).Level.Members;
                    if (a != null && b != null && a.Level != b.Level) throw new MdxException("The range operator needs two members of one level.");
                    int i = a == null ? 0 : lm.IndexOf(a), j = b == null ? lm.Count - 1 : lm.IndexOf(b);
                    return SetV.Of(lm.Skip(Math.Min(i, j)).Take(Math.Abs(j - i) + 1).Select(x => new[] { x }), new[] { (a ?? b).Hier });
            }
            if (l is SetV || r is SetV)
            {
                if (n.S == "*") return Cross(new[] { ToSet(l), ToSet(r) });
                if (n.S == "+") return Union(new[] { ToSet(l), ToSet(r) }, false);
                if (n.S == "-") return Except(ToSet(l), ToSet(r));
            }
            var x = ToVal(l, c); var y = ToVal(r, c);
            switch (n.S)
            {
                case "+":
                    if (x is string || y is string) return Convert.ToString(x, CultureInfo.InvariantCulture) + Convert.ToString(y, CultureInfo.InvariantCulture);
                    return x == null && y == null ? null : (object)(Num(x, c) + Num(y, c));
                case "-": return x == null && y == null ? null : (object)(Num(x, c) - Num(y, c));
                case "*": return x == null && y == null ? null : (object)(Num(x, c) * Num(y, c));
                // A zero divisor gives an empty result here, while Analysis Services returns
                // infinity for a nonzero number divided by zero.
                case "/": var den = Num(y, c); return x == null || den == 0 ? null : (object)(Num(x, c) / den);
            }
            int cmp = x is string || y is string
                ? string.Compare(Convert.ToString(x, CultureInfo.InvariantCulture) ?? "", Convert.ToString(y, CultureInfo.InvariantCulture) ?? "", StringComparison.OrdinalIgnoreCase)
                : Num(x, c).CompareTo(Num(y, c));
            switch (n.S) { case "=": return cmp == 0; case "<>": return cmp != 0; case "<": return cmp < 0; case ">": return cmp > 0; case "<=": return cmp <= 0; default: return cmp >= 0; }
        }

        static string Flag(List<Node> a, int i) => a.Count > i && a[i].K == "name" && a[i].Path.Count == 1 && !a[i].Path[0].Key ? a[i].Path[0].Name.ToUpperInvariant() : null;

        object Fn(Node n, Member[] c)
        {
            var a = n.A;
            object A(int i) => Eval(a[i], c);
            SetV S(int i) => ToSet(A(i));
            Member M(int i) => ToMember(A(i), c);
            Member TimeM(int i) => a.Count > i ? M(i) : c[Cube.Hiers.First(h => h.Dim.Type == 1).Index];
            double N(int i) => Num(A(i), c);
            IEnumerable<(Member[] t, object v)> Values(SetV s, Node e) => s.T.Select(t => (t, e == null ? ToVal(new Tup(t), c) : ToVal(Eval(e, With(c, t)), With(c, t))));
            switch (n.S)
            {
                // sets
                case "MEMBERS": case "ALLMEMBERS":
                    {
                        bool all = n.S == "ALLMEMBERS"; var o = A(0);
                        if (o is Level l) return SetV.Of(LevelMembers(l, all).Select(x => new[] { x }), new[] { l.Hier });
                        var h = ToHier(o, c);
                        var list = h.IsMeasures ? h.Levels[0].Members.Where(x => all ? x.Visible : x.Expr == null) : h.Members;
                        if (all) list = list.Concat(calcs.Where(x => x.Hier == h && !h.Levels[0].Members.Contains(x)));
                        return SetV.Of(list.Select(x => new[] { x }), new[] { h });
                    }
                case "CHILDREN": { var m = M(0); return SetV.Of((m?.Children ?? new List<Member>()).Select(x => new[] { x }), new[] { m?.Hier }); }
                case "SIBLINGS": { var m = M(0); return SetV.Of((m.Parent?.Children ?? m.Level.Members).Select(x => new[] { x }), new[] { m.Hier }); }
                case "ADDCALCULATEDMEMBERS":
                    {
                        var s = S(0); var r = SetV.Of(s.T, s.H);
                        foreach (var x in calcs.Where(x => x.Visible && s.T.Any(t => t.Length == 1 && t[0].Hier == x.Hier && t[0].Parent == x.Parent && t[0].Level == x.Level) && !s.T.Any(t => t[0] == x))) r.Add(new[] { x });
                        return r;
                    }
                case "CROSSJOIN": return Cross(a.Select((x, i) => S(i)).ToArray());
                // a trailing number is the count of sets to cross join; the program's count names every set listed
                case "NONEMPTYCROSSJOIN": { var r = Cross(a.Select((x, i) => x.K == "num" ? null : S(i)).Where(x => x != null).ToArray()); return SetV.Of(r.T.Where(t => ToVal(new Tup(t), c) != null), r.H); }
                case "NONEMPTY":
                    {
                        var s = S(0); var other = a.Count > 1 ? S(1) : null;
                        return SetV.Of(s.T.Where(t => other == null ? Cell(With(c, t)) != null : other.T.Any(o => Cell(With(With(c, t), o)) != null)), s.H);
                    }
                case "UNION": return Union(a.Where(x => Flag(new List<Node> { x }, 0) != "ALL").Select(x => ToSet(Eval(x, c))), Flag(a, a.Count - 1) == "ALL");
                case "EXCEPT": return Except(S(0), S(1));
                case "INTERSECT": { var s = S(0); var b = S(1); return SetV.Of(s.T.Where(t => b.T.Any(x => SameTuple(x, t))), s.H); }
                case "DISTINCT": return Union(new[] { S(0) }, false);
                case "HIERARCHIZE":
                    {
                        var s = S(0); bool post = Flag(a, 1) == "POST";
                        var l = s.T.ToList(); l.Sort((x, y) => { for (int i = 0; i < x.Length; i++) { int k = HierCompare(x[i], y[i], post); if (k != 0) return k; } return 0; });
                        return SetV.Of(l, s.H);
                    }
                case "ORDER":
                    {
                        // ASC/DESC keep the hierarchy: a tuple's key is the value of each ancestor of its first member,
                        // from the top down, so members sort among their siblings and stay under their parents.
                        // Order(set, ASC) (a flag and no expression) keeps the hierarchy's order, as Order(Ascendants(m), DESC).
                        var s = S(0); bool noExpr = a.Count == 2 && new[] { "ASC", "DESC", "BASC", "BDESC" }.Contains(Flag(a, 1));
                        string f = Flag(a, noExpr ? 1 : 2) ?? "ASC"; bool desc = f.Contains("DESC"), brk = f.StartsWith("B");
                        object V(Member[] t) => noExpr ? null : ToVal(Eval(a[1], With(c, t)), With(c, t));
                        var keys = s.T.Select((t, i) =>
                        {
                            var chain = new List<Member>(); for (var m = t.Length > 0 && !brk ? t[0] : null; m != null; m = m.Parent) chain.Insert(0, m);
                            var k = chain.Take(chain.Count - 1).Select(m => (V(t.Select((x, j) => j == 0 ? m : x).ToArray()), m.Ordinal)).ToList();
                            k.Add((V(t), brk ? 0 : t[0].Ordinal)); return (t, k, i);
                        }).ToList();
                        keys.Sort((x, y) =>
                        {
                            for (int i = 0; i < Math.Min(x.k.Count, y.k.Count); i++)
                            {
                                int d = CompareVal(x.k[i].Item1, y.k[i].Item1); if (d != 0) return desc ? -d : d;
                                d = x.k[i].Ordinal.CompareTo(y.k[i].Ordinal); if (d != 0) return d;
                            }
                            return x.k.Count != y.k.Count ? x.k.Count - y.k.Count : x.i - y.i;
                        });
                        return SetV.Of(keys.Select(x => x.t), s.H);
                    }
                case "TOPCOUNT": case "BOTTOMCOUNT":
                    {
                        var s = S(0); int k = (int)N(1);
                        if (a.Count < 3) return SetV.Of(s.T.Take(k), s.H);
                        var o = Values(s, a[2]).Select((x, i) => (x.t, x.v, i)).ToList();
                        o.Sort((x, y) => { int d = CompareVal(x.v, y.v); return d != 0 ? (n.S == "TOPCOUNT" ? -d : d) : x.i - y.i; });
                        return SetV.Of(o.Take(k).Select(x => x.t), s.H);
                    }
                case "TOPPERCENT": case "BOTTOMPERCENT": case "TOPSUM": case "BOTTOMSUM":
                    {
                        var s = S(0); double lim = N(1); bool top = n.S.StartsWith("TOP");
                        var o = Values(s, a[2]).Select((x, i) => (x.t, v: x.v == null ? 0 : Num(x.v, c), i)).ToList();
                        o.Sort((x, y) => { int d = x.v.CompareTo(y.v); return d != 0 ? (top ? -d : d) : x.i - y.i; });
                        if (n.S.EndsWith("PERCENT")) lim = lim / 100 * o.Sum(x => x.v);
                        var r = new SetV(s.H); double run = 0;
                        foreach (var x in o) { if (run >= lim && r.T.Count > 0) break; r.Add(x.t); run += x.v; }
                        return r;
                    }
                case "FILTER": { var s = S(0); return SetV.Of(s.T.Where(t => Truth(Eval(a[1], With(c, t)), With(c, t))), s.H); }
                case "SUBSET": { var s = S(0); int st = (int)N(1); return SetV.Of(a.Count > 2 ? s.T.Skip(st).Take((int)N(2)) : s.T.Skip(st), s.H); }
                case "HEAD": { var s = S(0); return SetV.Of(s.T.Take(a.Count > 1 ? (int)N(1) : 1), s.H); }
                case "TAIL": { var s = S(0); int k = a.Count > 1 ? (int)N(1) : 1; return SetV.Of(s.T.Skip(Math.Max(0, s.T.Count - k)), s.H); }
                case "GENERATE":
                    {
                        var s = S(0); var r = new List<SetV>();
                        foreach (var t in s.T)
                        {
                            var v = Eval(a[1], With(c, t));
                            if (v is string) return string.Join(a.Count > 2 ? Str(A(2), c) : "", s.T.Select(x => Str(Eval(a[1], With(c, x)), With(c, x))));
                            r.Add(ToSet(v));
                        }
                        return Union(r, Flag(a, 2) == "ALL");
                    }
                case "EXTRACT":
                    {
                        var s = S(0); var hs = a.Skip(1).Select(x => ToHier(Eval(x, c), c)).ToArray();
                        var idx = hs.Select(h => Array.IndexOf(s.H ?? new Hier[0], h)).ToArray();
                        if (idx.Any(i => i < 0)) throw new MdxException("EXTRACT names a hierarchy that the set does not hold.");
                        return Union(new[] { SetV.Of(s.T.Select(t => idx.Select(i => t[i]).ToArray()), hs) }, false);
                    }
                case "DESCENDANTS":
                    {
                        var s = S(0); var r = new SetV(s.H);
                        foreach (var t in s.T)
                        {
                            var m = t[0]; int target = m.Level.Depth; string f = Flag(a, 2);
                            if (a.Count > 1) { var o = A(1); target = o is Level lv ? lv.Depth : m.Level.Depth + (int)Num(o, c); } else f = "SELF_BEFORE_AFTER";
                            foreach (var d in Subtree(m))
                            {
                                int dd = d.Level.Depth; bool ok;
                                switch (f ?? "SELF")
                                {
                                    case "SELF": ok = dd == target; break;
                                    case "AFTER": ok = dd > target; break;
                                    case "BEFORE": ok = dd < target; break;
                                    case "BEFORE_AND_AFTER": ok = dd != target; break;
                                    case "SELF_AND_AFTER": ok = dd >= target; break;
                                    case "SELF_AND_BEFORE": ok = dd <= target; break;
                                    case "SELF_BEFORE_AFTER": ok = true; break;
                                    case "LEAVES": ok = d.Children.Count == 0 && dd <= target || dd == target; break;
                                    default: throw new MdxException("DESCENDANTS flag " + f + " is not supported.");
                                }
                                if (ok) r.Add(t.Select((x, i) => i == 0 ? d : x).ToArray());
                            }
                        }
                        return r;
                    }
                case "ANCESTORS": { var m = M(0); var o = A(1); var x = o is Level lv ? Ancestor(m, lv) : Enumerable.Range(0, (int)Num(o, c)).Aggregate(m, (y, _) => y?.Parent); return ToSet(x); }
                case "EXISTS":
                    {
                        var s = S(0); var b = S(1);
                        // Members of different hierarchies always count as related here, even
                        // within one dimension, and only ancestry is tested within a hierarchy.
                        // Analysis Services instead checks whether the members actually exist
                        // together through the dimension's attribute relationships.
                        bool Related(Member x, Member y) => x.Hier != y.Hier || x == y || x.IsAncestorOf(y) || y.IsAncestorOf(x);
                        return SetV.Of(s.T.Where(t => b.T.Any(u => t.All(x => u.All(y => Related(x, y))))), s.H);
                    }
                case "DRILLUPLEVEL": { var s = S(0); int lv = a.Count > 1 ? ((Level)A(1)).Depth : s.T.Select(t => t[0].Level.Depth).DefaultIfEmpty(0).Min(); return SetV.Of(s.T.Where(t => t[0].Level.Depth <= lv), s.H); }
                case "DRILLUPMEMBER": { var s = S(0); var up = S(1).T.Select(t => t[0]).ToList(); return SetV.Of(s.T.Where(t => !up.Any(u => u.IsAncestorOf(t[0]))), s.H); }
                case "UNORDER": return S(0);
                case "MEMBERTOSTR": return M(0)?.UName;
                case "TUPLETOSTR": { var o = A(0); return o is Tup t ? "(" + string.Join(",", t.M.Select(x => x.UName)) + ")" : ToMember(o, c)?.UName; }
                case "SETTOSTR": return "{" + string.Join(",", S(0).T.Select(t => t.Length == 1 ? t[0].UName : "(" + string.Join(",", t.Select(x => x.UName)) + ")")) + "}";
                case "ASCENDANTS": { var m = M(0); var r = new SetV(new[] { m.Hier }); for (var x = m; x != null; x = x.Parent) r.Add(new[] { x }); return r; }
                case "DRILLDOWNLEVEL": case "DRILLDOWNMEMBER":
                    {
                        var s = S(0); var r = new SetV(s.H);
                        int lv = n.S == "DRILLDOWNLEVEL" ? (a.Count > 1 ? ((Level)A(1)).Depth : s.T.Select(t => t[0].Level.Depth).DefaultIfEmpty(0).Max()) : -1;
                        var which = n.S == "DRILLDOWNMEMBER" ? S(1).T.Select(t => t[0]).ToList() : null;
                        for (int i = 0; i < s.T.Count; i++)
                        {
                            var t = s.T[i]; r.Add(t);
                            bool drill = which != null ? which.Contains(t[0]) : t[0].Level.Depth == lv;
                            bool done = i + 1 < s.T.Count && s.T[i + 1][0].Parent == t[0];
                            if (drill && !done) foreach (var ch in t[0].Children) r.Add(t.Select((x, k) => k == 0 ? ch : x).ToArray());
                        }
                        return r;
                    }
                case "LASTPERIODS":
                    {
                        int k = (int)N(0); var m = TimeM(1); var l = m.Level.Members; int i = l.IndexOf(m);
                        int from = k >= 0 ? Math.Max(0, i - k + 1) : i, to = k >= 0 ? i : Math.Min(l.Count - 1, i - k - 1);
                        return SetV.Of(l.Skip(from).Take(to - from + 1).Select(x => new[] { x }), new[] { m.Hier });
                    }
                case "PERIODSTODATE": case "YTD": case "QTD": case "MTD":
                    {
                        Member m; Level lv;
                        // With no level given, this code always uses the hierarchy's second level,
                        // whereas Analysis Services defaults to the level of the member's parent.
                        if (n.S == "PERIODSTODATE") { m = TimeM(1); lv = a.Count > 0 ? (Level)A(0) : m.Hier.Levels[1]; }
                        else { m = TimeM(0); lv = m.Hier.Levels.FirstOrDefault(x => x.Type == (n.S == "YTD" ? 0x14 : n.S == "QTD" ? 0x44 : 0x84)) ?? throw new MdxException(n.S + " needs a time level."); }
                        var anc = Ancestor(m, lv); if (anc == null) return new SetV(new[] { m.Hier });
                        return SetV.Of(m.Level.Members.Where(x => x.Ordinal >= anc.Ordinal && x.Ordinal <= m.Ordinal).Select(x => new[] { x }), new[] { m.Hier });
                    }
                case "STRTOSET": return ToSet(Eval(new Parser((string)A(0)).Expression(), c));
                case "STRTOMEMBER": return ToMember(Eval(new Parser((string)A(0)).Expression(), c), c);
                case "STRTOTUPLE": return Eval(new Parser((string)A(0)).Expression(), c);
                case "STRTOVALUE": return ToVal(Eval(new Parser((string)A(0)).Expression(), c), c);
                // members and objects
                case "CURRENTMEMBER": return c[ToHier(A(0), c).Index];
                case "DEFAULTMEMBER": return ToHier(A(0), c).Default;
                case "PARENT": return M(0)?.Parent;
                case "FIRSTCHILD": return M(0)?.Children.FirstOrDefault();
                case "LASTCHILD": return M(0)?.Children.LastOrDefault();
                case "FIRSTSIBLING": { var m = M(0); return m?.Parent?.Children.First() ?? m; }
                case "LASTSIBLING": { var m = M(0); return m?.Parent?.Children.Last() ?? m; }
                case "PREVMEMBER": return Lag(M(0), 1);
                case "NEXTMEMBER": return Lag(M(0), -1);
                case "LAG": return Lag(M(0), (int)N(1));
                case "LEAD": return Lag(M(0), -(int)N(1));
                case "ANCESTOR": { var m = M(0); var o = A(1); if (o is Level lv) return Ancestor(m, lv); for (int k = (int)Num(o, c); k > 0 && m != null; k--) m = m.Parent; return m; }
                case "OPENINGPERIOD": case "CLOSINGPERIOD":
                    {
                        var m = TimeM(1); var lv = a.Count > 0 ? (Level)A(0) : m.Hier.Levels[Math.Min(m.Level.Depth + 1, m.Hier.Levels.Count - 1)];
                        var d = Subtree(m).Where(x => x.Level == lv); return n.S == "OPENINGPERIOD" ? d.FirstOrDefault() : d.LastOrDefault();
                    }
                case "PARALLELPERIOD": case "COUSIN":
                    {
                        Member m, anc; Member target;
                        if (n.S == "COUSIN") { m = M(0); target = M(1); anc = Ancestor(m, target.Level); }
                        else
                        {
                            m = TimeM(2); var lv = a.Count > 0 ? (Level)A(0) : m.Hier.Levels[Math.Max(1, m.Level.Depth - 1)];
                            anc = Ancestor(m, lv); target = Lag(anc, a.Count > 1 ? (int)N(1) : 1);
                        }
                        if (anc == null || target == null) return null;
                        var pos = Subtree(anc).Where(x => x.Level == m.Level).ToList().IndexOf(m);
                        return Subtree(target).Where(x => x.Level == m.Level).ElementAtOrDefault(pos);
                    }
                case "ITEM":
                    {
                        var o = A(0); var k = A(1);
                        if (o is Tup t) return t.M[(int)Num(k, c)];
                        var s = ToSet(o); int ix = (int)Num(k, c);
                        return ix >= 0 && ix < s.T.Count ? (s.T[ix].Length == 1 ? (object)s.T[ix][0] : new Tup(s.T[ix])) : null;
                    }
                // DataMember gives back the member itself here, and IS_DATAMEMBER is always false,
                // whereas Analysis Services returns the system-generated data member of a non-leaf
                // parent-child member.
                case "DATAMEMBER": return M(0);
                case "LEVEL": return M(0).Level;
                case "HIERARCHY": return ToHier(A(0), c);
                case "DIMENSION": return ToHier(A(0), c).Dim;
                case "LEVELS":
                    {
                        var h = ToHier(A(0), c); var k = A(1);
                        return k is string ln ? h.Levels.FirstOrDefault(x => Cube.Same(x.Name, ln)) ?? throw new MdxException("No level " + ln + ".") : h.Levels[(int)Num(k, c)];
                    }
                case "KPIVALUE": case "KPIGOAL": case "KPISTATUS": case "KPITREND":
                    {
                        var k = Cube.Kpis.FirstOrDefault(x => Cube.Same(x.Name, (string)A(0))) ?? throw new MdxException("The KPI '" + A(0) + "' was not found.");
                        return Eval(new Parser(n.S == "KPIVALUE" ? k.Value : n.S == "KPIGOAL" ? k.Goal : n.S == "KPISTATUS" ? k.Status : k.Trend).Expression(), c);
                    }
                case "KPIWEIGHT":
                    {
                        // The sample KPI defines no weight expression, so its weight is empty.
                        if (!Cube.Kpis.Any(x => Cube.Same(x.Name, (string)A(0)))) throw new MdxException("The KPI '" + A(0) + "' was not found.");
                        return null;
                    }
                // values
                case "NAME": case "CAPTION": case "MEMBER_CAPTION": case "UNIQUENAME": case "UNIQUE_NAME":
                    {
                        var o = A(0); bool u = n.S.StartsWith("UNIQUE");
                        switch (o)
                        {
                            case Level l: return u ? l.UName : l.Name;
                            case Hier h: return u ? h.UName : h.Name;
                            case Dim d: return u ? d.UName : d.Name;
                        }
                        var m = ToMember(o, c); return m == null ? null : u ? m.UName : m.Name;
                    }
                case "ORDINAL": { var o = A(0); return o is Level l ? l.Depth : (double)ToMember(o, c).Level.Members.IndexOf(ToMember(o, c)); }
                case "VALUE": return ToVal(A(0), c);
                case "CURRENT": return A(0);
                case "PROPERTIES": return MemberProperty(M(0), (string)A(1));
                case "COUNT":
                    {
                        var o = A(0); if (o is Level l) return (double)l.Members.Count; if (o is Hier h) return (double)h.Levels.Count;
                        var s = ToSet(o); return (double)(Flag(a, 1) == "EXCLUDEEMPTY" ? s.T.Count(t => ToVal(new Tup(t), c) != null) : s.T.Count);
                    }
                case "SUM": case "AGGREGATE": case "AVG": case "MIN": case "MAX": case "MEDIAN": case "STDEV": case "STDDEV": case "VAR": case "VARIANCE":
                    {
                        var v = Values(S(0), a.Count > 1 ? a[1] : null).Where(x => x.v != null).Select(x => Num(x.v, c)).ToList();
                        if (v.Count == 0) return null;
                        switch (n.S)
                        {
                            case "AVG": return v.Average();
                            case "MIN": return v.Min();
                            case "MAX": return v.Max();
                            case "MEDIAN": v.Sort(); return v.Count % 2 == 1 ? v[v.Count / 2] : (v[v.Count / 2 - 1] + v[v.Count / 2]) / 2;
                            // AGGREGATE is a plain sum here. Analysis Services aggregates with the
                            // current measure's own aggregate function, so the two differ for Min,
                            // Max or distinct-count measures.
                            case "SUM": case "AGGREGATE": return v.Sum();
                        }
                        if (v.Count < 2) return null;
                        double mean = v.Average(), var = v.Sum(x => (x - mean) * (x - mean)) / (v.Count - 1);
                        switch (n.S)
                        {
                            case "VAR": case "VARIANCE": return var;
                            default: return Math.Sqrt(var);
                        }
                    }
                case "RANK":
                    {
                        var t = A(0); var tm = t is Tup tt ? tt.M : new[] { ToMember(t, c) }; var s = S(1);
                        int i = s.T.FindIndex(x => SameTuple(x, tm)); if (i < 0) return 0.0;
                        if (a.Count < 3) return (double)(i + 1);
                        var mine = Num(Eval(a[2], With(c, tm)), With(c, tm));
                        return (double)(1 + s.T.Count(x => Num(Eval(a[2], With(c, x)), With(c, x)) > mine));
                    }
                case "IIF": return Truth(A(0), c) ? A(1) : A(2);
                case "ISEMPTY": return ToVal(A(0), c) == null;
                case "COALESCEEMPTY": foreach (var x in a) { var v = ToVal(Eval(x, c), c); if (v != null) return v; } return null;
                case "ISLEAF": return M(0).Children.Count == 0;
                case "ISANCESTOR": return M(0).IsAncestorOf(M(1));
                case "ISSIBLING": return M(0).Parent == M(1).Parent;
                case "LEFT": { var s = Str(A(0), c); return s.Substring(0, Math.Min(s.Length, (int)N(1))); }
                case "RIGHT": { var s = Str(A(0), c); int k = Math.Min(s.Length, (int)N(1)); return s.Substring(s.Length - k); }
                case "MID": { var s = Str(A(0), c); int st = Math.Min(s.Length, (int)N(1) - 1); return a.Count > 2 ? s.Substring(st, Math.Min(s.Length - st, (int)N(2))) : s.Substring(st); }
                case "LEN": return (double)Str(A(0), c).Length;
                case "UCASE": return Str(A(0), c).ToUpperInvariant();
                case "LCASE": return Str(A(0), c).ToLowerInvariant();
                case "TRIM": return Str(A(0), c).Trim();
                case "INSTR": return (double)(Str(A(0), c).IndexOf(Str(A(1), c), StringComparison.OrdinalIgnoreCase) + 1);
                case "CSTR": return Str(A(0), c);
                // VAL goes through Num, which throws on a string that is not wholly a number,
                // whereas VBA's Val reads the leading digits and ignores the rest, so "12abc"
                // gives 12 there.
                case "CDBL": case "VAL": return N(0);
                // CINT floors here, just like INT, but VBA's CInt rounds to the nearest integer,
                // so CInt(2.7) is 3 there and 2 here.
                case "CINT": case "INT": return Math.Floor(N(0));
                case "ABS": return Math.Abs(N(0));
                // Halves round away from zero here, while VBA's Round rounds them to even, so
                // Round(2.5) is 3 here and 2 there.
                case "ROUND": return Math.Round(N(0), a.Count > 1 ? (int)N(1) : 0, MidpointRounding.AwayFromZero);
                case "SQR": case "SQRT": return Math.Sqrt(N(0));
                // VBA date functions, for the relative-period members the program builds with StrToMember.
                case "NOW": return DateTime.Now;
                case "YEAR": return (double)Date(A(0)).Year;
                case "MONTH": return (double)Date(A(0)).Month;
                case "DAY": return (double)Date(A(0)).Day;
                case "DATESERIAL": return new DateTime((int)N(0), 1, 1).AddMonths((int)N(1) - 1).AddDays(N(2) - 1);
                case "DATEPART":
                    {
                        var d = Date(A(1));
                        switch (Str(A(0), c).ToLowerInvariant())
                        {
                            case "yyyy": return (double)d.Year;
                            case "q": return (double)((d.Month + 2) / 3);
                            case "m": return (double)d.Month;
                            case "d": return (double)d.Day;
                            case "y": return (double)d.DayOfYear;
                            case "w": return (double)d.DayOfWeek + 1;
                            case "ww": return (double)CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday);
                        }
                        throw new MdxException("DATEPART interval " + A(0) + " is not supported.");
                    }
                case "FORMAT":
                    {
                        var v = ToVal(A(0), c); var f = a.Count > 1 ? Str(A(1), c) : "";
                        if (v is DateTime d) return d.ToString(System.Text.RegularExpressions.Regex.Replace(f, "m+", x => x.Value.ToUpperInvariant()), CultureInfo.InvariantCulture);
                        return v is double dv ? Results.Format(dv, f) : Str(v, c);
                    }
            }
            throw new MdxException("The stand-in server cannot evaluate the MDX function " + n.S + ".");
        }

        DateTime Date(object v) => v is DateTime d ? d : v is string s ? DateTime.Parse(s, CultureInfo.InvariantCulture) : DateTime.FromOADate(Convert.ToDouble(v));

        string Str(object v, Member[] c) => Convert.ToString(ToVal(v, c), CultureInfo.InvariantCulture) ?? "";

        static int CompareVal(object x, object y)
        {
            if (x is string || y is string) return string.Compare(Convert.ToString(x, CultureInfo.InvariantCulture), Convert.ToString(y, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase);
            return (x == null ? 0 : Convert.ToDouble(x)).CompareTo(y == null ? 0 : Convert.ToDouble(y));
        }

        static int HierCompare(Member x, Member y, bool post)
        {
            if (x == y) return 0;
            if (post && x.IsAncestorOf(y)) return 1;
            if (post && y.IsAncestorOf(x)) return -1;
            return x.Ordinal.CompareTo(y.Ordinal);
        }

        static bool SameTuple(Member[] x, Member[] y) => x.Length == y.Length && x.Zip(y, (p, q) => p == q).All(b => b);

        static IEnumerable<Member> Subtree(Member m) { yield return m; foreach (var c in m.Children) foreach (var d in Subtree(c)) yield return d; }

        static Member Ancestor(Member m, Level l) { while (m != null && m.Level.Depth > l.Depth) m = m.Parent; return m != null && m.Level == l ? m : null; }

        static Member Lag(Member m, int k)
        {
            if (m == null || m.Expr != null) return null;
            var l = m.Level.Members; int i = l.IndexOf(m) - k;
            return i >= 0 && i < l.Count ? l[i] : null;
        }

        static SetV Cross(SetV[] sets)
        {
            var r = new SetV(sets.SelectMany(s => s.H ?? new Hier[0]).ToArray()); r.T.Add(new Member[0]);
            foreach (var s in sets) r.T = r.T.SelectMany(t => s.T.Select(u => t.Concat(u).ToArray())).ToList();
            if (r.H.Distinct().Count() != r.H.Length) throw new MdxException("CROSSJOIN: the same hierarchy appears in more than one set.");
            return r;
        }

        static SetV Union(IEnumerable<SetV> sets, bool all)
        {
            SetV r = null;
            foreach (var s in sets)
            {
                if (r == null) r = new SetV(s.H);
                foreach (var t in s.T) if (all || !r.T.Any(x => SameTuple(x, t))) r.Add(t);
            }
            return r ?? new SetV(null);
        }

        static SetV Except(SetV a, SetV b) => SetV.Of(a.T.Where(t => !b.T.Any(x => SameTuple(x, t))), a.H);

        // Intrinsic member properties, and the member properties the levels declare (Level.Props).
        public static object MemberProperty(Member m, string name)
        {
            if (m == null) return null;
            int i = name.LastIndexOf("].["); if (i >= 0) name = name.Substring(i + 3).TrimEnd(']');
            name = name.Trim('[', ']');
            switch (name.ToUpperInvariant())
            {
                case "MEMBER_NAME": case "NAME": return m.Name;
                case "MEMBER_CAPTION": case "CAPTION": return m.Caption;
                case "MEMBER_UNIQUE_NAME": case "UNIQUE_NAME": return m.UName;
                case "MEMBER_KEY": case "KEY": case "KEY0": case "ID": case "MEMBER_VALUE": return m.Key;
                case "MEMBER_TYPE": return (short)m.Type;
                case "LEVEL_UNIQUE_NAME": return m.Level.UName;
                case "LEVEL_NUMBER": return m.Level.Depth;
                case "PARENT_UNIQUE_NAME": return m.Parent?.UName;
                case "PARENT_LEVEL": return m.Parent?.Level.Depth ?? 0;
                case "PARENT_COUNT": return m.Parent == null ? 0 : 1;
                case "CHILDREN_CARDINALITY": return m.Children.Count;
                case "MEMBER_ORDINAL": return m.Ordinal;
                case "DESCRIPTION": return "";
                case "DIMENSION_UNIQUE_NAME": return m.Hier.Dim.UName;
                case "HIERARCHY_UNIQUE_NAME": return m.Hier.UName;
                case "IS_DATAMEMBER": case "IS_PLACEHOLDERMEMBER": return false;
                // For a calculated member, EXPRESSION gives a fixed placeholder text here instead
                // of the member's formula, which Analysis Services returns.
                case "EXPRESSION": return m.Expr == null ? null : "(calculated)";
            }
            if (m.Props.TryGetValue(name, out var v)) return v;
            if (m.Hier.Levels.Any(l => l.Props.Contains(name, StringComparer.OrdinalIgnoreCase))) return null;
            throw new MdxException("The member property '" + name + "' was not found.");
        }
    }
}
