// Stand-in for Analysis Services (not the real server): the Discover schema rowsets, made from the cube in Cube.cs.
using System;
using System.Collections.Generic;
using System.Linq;

namespace OlapServer
{
    static class Schemas
    {
        class Schema { public string Guid, Restrictions, Columns; public Func<Cube, Dictionary<string, List<string>>, IEnumerable<Dictionary<string, object>>> Rows; }

        const string Cat = "CATALOG_NAME SCHEMA_NAME CUBE_NAME ";
        /// <summary>
        /// Several columns hold one fixed value for every row, where Analysis Services reports each
        /// object's own value. Every measure is given DATA_TYPE 5 and NUMERIC_PRECISION 16 whatever
        /// its real type. Every hierarchy has HIERARCHY_ORDINAL 1 instead of its position in the
        /// dimension. The measure group is always "Sales", and only that one group is listed. The
        /// GUID columns are declared but left unfilled.
        /// </summary>
        static readonly Dictionary<string, Schema> All = new Dictionary<string, Schema>(StringComparer.OrdinalIgnoreCase)
        {
            ["DISCOVER_DATASOURCES"] = new Schema { Guid = "06c03d41-f66d-49f3-b1b8-987f7af4cf18", Restrictions = "DataSourceName URL ProviderName ProviderType AuthenticationMode",
                Columns = "DataSourceName DataSourceDescription URL DataSourceInfo ProviderName ProviderType AuthenticationMode",
                Rows = (c, r) => new[] { Row("DataSourceName", "Local Analysis Server", "DataSourceDescription", "OLAP stand-in server", "DataSourceInfo", "Local Analysis Server",
                    "ProviderName", "OLAP stand-in", "ProviderType", "MDP", "AuthenticationMode", "Authenticated") } },
            ["DISCOVER_PROPERTIES"] = new Schema { Guid = "4b40adfb-8b09-4758-97bb-636e8ae97bcf", Restrictions = "PropertyName",
                Columns = "PropertyName PropertyDescription PropertyType PropertyAccessType IsRequired:b Value", Rows = null },
            ["DISCOVER_SCHEMA_ROWSETS"] = new Schema { Guid = "eea0302b-7922-4992-8991-0e605d0e5593", Restrictions = "SchemaName",
                Columns = "SchemaName SchemaGuid:g Restrictions:r Description RestrictionsMask:u",
                Rows = (c, r) => All.Select(s => Row("SchemaName", s.Key, "SchemaGuid", s.Value.Guid, "Restrictions", s.Value.Restrictions.Split(' '), "Description", s.Key,
                    "RestrictionsMask", (uint)((1L << s.Value.Restrictions.Split(' ').Length) - 1))) },
            ["DBSCHEMA_CATALOGS"] = new Schema { Guid = "c8b52211-5cf3-11ce-ade5-00aa0044773d", Restrictions = "CATALOG_NAME",
                Columns = "CATALOG_NAME DESCRIPTION ROLES DATE_MODIFIED:dt COMPATIBILITY_LEVEL:i",
                Rows = (c, r) => new[] { Row("CATALOG_NAME", c.Catalog, "DESCRIPTION", "Sample sales database", "ROLES", "", "DATE_MODIFIED", Cube.Updated, "COMPATIBILITY_LEVEL", 1100) } },
            ["MDSCHEMA_CUBES"] = new Schema { Guid = "c8b522d8-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "CUBE_SOURCE BASE_CUBE_NAME",
                Columns = Cat + "CUBE_TYPE CUBE_GUID:g CREATED_ON:dt LAST_SCHEMA_UPDATE:dt SCHEMA_UPDATED_BY LAST_DATA_UPDATE:dt DATA_UPDATED_BY DESCRIPTION IS_DRILLTHROUGH_ENABLED:b IS_LINKABLE:b IS_WRITE_ENABLED:b IS_SQL_ENABLED:b CUBE_CAPTION BASE_CUBE_NAME CUBE_SOURCE:us PREFERRED_QUERY_PATTERNS:us",
                Rows = (c, r) => new[] { Row(Cat, c, "CUBE_TYPE", "CUBE", "CREATED_ON", Cube.Updated, "LAST_SCHEMA_UPDATE", Cube.Updated, "LAST_DATA_UPDATE", Cube.Updated, "DESCRIPTION", "Sales cube",
                    "IS_DRILLTHROUGH_ENABLED", true, "IS_LINKABLE", true, "IS_WRITE_ENABLED", false, "IS_SQL_ENABLED", true, "CUBE_CAPTION", c.Name, "CUBE_SOURCE", (ushort)1, "PREFERRED_QUERY_PATTERNS", (ushort)0) } },
            ["MDSCHEMA_DIMENSIONS"] = new Schema { Guid = "c8b522d9-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "DIMENSION_NAME DIMENSION_UNIQUE_NAME CUBE_SOURCE DIMENSION_VISIBILITY",
                Columns = Cat + "DIMENSION_NAME DIMENSION_UNIQUE_NAME DIMENSION_GUID:g DIMENSION_CAPTION DIMENSION_ORDINAL:u DIMENSION_TYPE:s DIMENSION_CARDINALITY:u DEFAULT_HIERARCHY DESCRIPTION IS_VIRTUAL:b IS_READWRITE:b DIMENSION_UNIQUE_SETTINGS:i DIMENSION_MASTER_UNIQUE_NAME DIMENSION_IS_VISIBLE:b",
                Rows = (c, r) => c.Dims.Select((d, i) => Row(Cat, c, "DIMENSION_NAME", d.Name, "DIMENSION_UNIQUE_NAME", d.UName, "DIMENSION_CAPTION", d.Name, "DIMENSION_ORDINAL", (uint)i,
                    "DIMENSION_TYPE", (short)d.Type, "DIMENSION_CARDINALITY", (uint)d.Hiers[0].Members.Count(), "DEFAULT_HIERARCHY", d.Hiers[0].UName, "DESCRIPTION", "",
                    "IS_VIRTUAL", false, "IS_READWRITE", false, "DIMENSION_UNIQUE_SETTINGS", 1, "DIMENSION_IS_VISIBLE", true, "DIMENSION_VISIBILITY", (ushort)1)) },
            ["MDSCHEMA_HIERARCHIES"] = new Schema { Guid = "c8b522da-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_NAME HIERARCHY_UNIQUE_NAME HIERARCHY_ORIGIN CUBE_SOURCE HIERARCHY_VISIBILITY",
                Columns = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_NAME HIERARCHY_UNIQUE_NAME HIERARCHY_GUID:g HIERARCHY_CAPTION DIMENSION_TYPE:s HIERARCHY_CARDINALITY:u DEFAULT_MEMBER ALL_MEMBER DESCRIPTION STRUCTURE:s IS_VIRTUAL:b IS_READWRITE:b DIMENSION_UNIQUE_SETTINGS:i DIMENSION_MASTER_UNIQUE_NAME DIMENSION_IS_VISIBLE:b HIERARCHY_ORDINAL:u DIMENSION_IS_SHARED:b HIERARCHY_IS_VISIBLE:b HIERARCHY_ORIGIN:us HIERARCHY_DISPLAY_FOLDER INSTANCE_SELECTION:s GROUPING_BEHAVIOR:s STRUCTURE_TYPE",
                Rows = (c, r) => c.Hiers.Select(h => Row(Cat, c, "DIMENSION_UNIQUE_NAME", h.Dim.UName, "HIERARCHY_NAME", h.Name, "HIERARCHY_UNIQUE_NAME", h.UName, "HIERARCHY_CAPTION", h.Name,
                    "DIMENSION_TYPE", (short)h.Dim.Type, "HIERARCHY_CARDINALITY", (uint)h.Members.Count(), "DEFAULT_MEMBER", h.Default.UName, "ALL_MEMBER", h.All?.UName, "DESCRIPTION", "",
                    "STRUCTURE", (short)0, "IS_VIRTUAL", false, "IS_READWRITE", false, "DIMENSION_UNIQUE_SETTINGS", 1, "DIMENSION_IS_VISIBLE", true, "HIERARCHY_ORDINAL", (uint)1,
                    "DIMENSION_IS_SHARED", true, "HIERARCHY_IS_VISIBLE", true, "HIERARCHY_ORIGIN", (ushort)1, "HIERARCHY_DISPLAY_FOLDER", "", "INSTANCE_SELECTION", (short)0,
                    "GROUPING_BEHAVIOR", (short)1, "STRUCTURE_TYPE", "Natural", "HIERARCHY_VISIBILITY", (ushort)1)) },
            ["MDSCHEMA_LEVELS"] = new Schema { Guid = "c8b522db-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_NAME LEVEL_UNIQUE_NAME LEVEL_ORIGIN CUBE_SOURCE LEVEL_VISIBILITY",
                Columns = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_NAME LEVEL_UNIQUE_NAME LEVEL_GUID:g LEVEL_CAPTION LEVEL_NUMBER:u LEVEL_CARDINALITY:u LEVEL_TYPE:i DESCRIPTION CUSTOM_ROLLUP_SETTINGS:i LEVEL_UNIQUE_SETTINGS:i LEVEL_IS_VISIBLE:b LEVEL_ORDERING_PROPERTY LEVEL_DBTYPE:i LEVEL_MASTER_UNIQUE_NAME LEVEL_NAME_SQL_COLUMN_NAME LEVEL_KEY_SQL_COLUMN_NAME LEVEL_UNIQUE_NAME_SQL_COLUMN_NAME LEVEL_ATTRIBUTE_HIERARCHY_NAME LEVEL_KEY_CARDINALITY:us LEVEL_ORIGIN:us",
                Rows = (c, r) => c.Hiers.SelectMany(h => h.Levels).Select(l => Row(Cat, c, "DIMENSION_UNIQUE_NAME", l.Hier.Dim.UName, "HIERARCHY_UNIQUE_NAME", l.Hier.UName, "LEVEL_NAME", l.Name,
                    "LEVEL_UNIQUE_NAME", l.UName, "LEVEL_CAPTION", l.Name, "LEVEL_NUMBER", (uint)l.Depth, "LEVEL_CARDINALITY", (uint)l.Members.Count, "LEVEL_TYPE", l.Type, "DESCRIPTION", "",
                    "CUSTOM_ROLLUP_SETTINGS", 0, "LEVEL_UNIQUE_SETTINGS", l.Depth == 0 ? 3 : 0, "LEVEL_IS_VISIBLE", true, "LEVEL_DBTYPE", l.Depth == 0 ? 3 : 130,
                    "LEVEL_ATTRIBUTE_HIERARCHY_NAME", l.Depth == 0 ? null : l.Hier.Name, "LEVEL_KEY_CARDINALITY", (ushort)1, "LEVEL_ORIGIN", (ushort)(l.Hier.IsMeasures ? 0 : 1), "LEVEL_VISIBILITY", (ushort)1)) },
            ["MDSCHEMA_MEASURES"] = new Schema { Guid = "c8b522dc-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "MEASURE_NAME MEASURE_UNIQUE_NAME MEASUREGROUP_NAME CUBE_SOURCE MEASURE_VISIBILITY",
                Columns = Cat + "MEASURE_NAME MEASURE_UNIQUE_NAME MEASURE_CAPTION MEASURE_GUID:g MEASURE_AGGREGATOR:i DATA_TYPE:us NUMERIC_PRECISION:us NUMERIC_SCALE:s MEASURE_UNITS DESCRIPTION EXPRESSION MEASURE_IS_VISIBLE:b LEVELS_LIST MEASURE_NAME_SQL_COLUMN_NAME MEASURE_UNQUALIFIED_CAPTION MEASUREGROUP_NAME MEASURE_DISPLAY_FOLDER DEFAULT_FORMAT_STRING",
                Rows = (c, r) => c.Measures.Levels[0].Members.Select(m => Row(Cat, c, "MEASURE_NAME", m.Name, "MEASURE_UNIQUE_NAME", m.UName, "MEASURE_CAPTION", m.Name,
                    "MEASURE_AGGREGATOR", m.Expr == null ? 1 : 127, "DATA_TYPE", (ushort)5, "NUMERIC_PRECISION", (ushort)16, "NUMERIC_SCALE", (short)-1, "DESCRIPTION", "",
                    "EXPRESSION", m.Expr == null ? null : m.ExprText, "MEASURE_IS_VISIBLE", m.Visible, "MEASURE_UNQUALIFIED_CAPTION", m.Name, "MEASUREGROUP_NAME", "Sales",
                    "MEASURE_DISPLAY_FOLDER", "", "DEFAULT_FORMAT_STRING", m.Format, "MEASURE_VISIBILITY", (ushort)(m.Visible ? 1 : 2))) },
            ["MDSCHEMA_MEMBERS"] = new Schema { Guid = "c8b522de-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_UNIQUE_NAME LEVEL_NUMBER MEMBER_NAME MEMBER_UNIQUE_NAME MEMBER_CAPTION MEMBER_TYPE TREE_OP CUBE_SOURCE",
                Columns = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_UNIQUE_NAME LEVEL_NUMBER:u MEMBER_ORDINAL:u MEMBER_NAME MEMBER_UNIQUE_NAME MEMBER_TYPE:i MEMBER_GUID:g MEMBER_CAPTION CHILDREN_CARDINALITY:u PARENT_LEVEL:u PARENT_UNIQUE_NAME PARENT_COUNT:u DESCRIPTION EXPRESSION MEMBER_KEY IS_PLACEHOLDERMEMBER:b IS_DATAMEMBER:b",
                Rows = (c, r) => TreeOp(c, r).Select(m => Row(Cat, c, "DIMENSION_UNIQUE_NAME", m.Hier.Dim.UName, "HIERARCHY_UNIQUE_NAME", m.Hier.UName, "LEVEL_UNIQUE_NAME", m.Level.UName,
                    "LEVEL_NUMBER", (uint)m.Level.Depth, "MEMBER_ORDINAL", (uint)m.Ordinal, "MEMBER_NAME", m.Name, "MEMBER_UNIQUE_NAME", m.UName, "MEMBER_TYPE", m.Type, "MEMBER_CAPTION", m.Caption,
                    "CHILDREN_CARDINALITY", (uint)m.Children.Count, "PARENT_LEVEL", (uint)(m.Parent?.Level.Depth ?? 0), "PARENT_UNIQUE_NAME", m.Parent?.UName, "PARENT_COUNT", (uint)(m.Parent == null ? 0 : 1),
                    "DESCRIPTION", "", "EXPRESSION", m.Expr == null ? null : m.ExprText, "MEMBER_KEY", m.Key, "IS_PLACEHOLDERMEMBER", false, "IS_DATAMEMBER", false)) },
            ["MDSCHEMA_PROPERTIES"] = new Schema { Guid = "c8b522dd-5cf3-11ce-ade5-00aa0044773d", Restrictions = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_UNIQUE_NAME MEMBER_UNIQUE_NAME PROPERTY_NAME PROPERTY_TYPE PROPERTY_CONTENT_TYPE PROPERTY_ORIGIN CUBE_SOURCE PROPERTY_VISIBILITY",
                Columns = Cat + "DIMENSION_UNIQUE_NAME HIERARCHY_UNIQUE_NAME LEVEL_UNIQUE_NAME MEMBER_UNIQUE_NAME PROPERTY_TYPE:s PROPERTY_NAME PROPERTY_CAPTION DATA_TYPE:us CHARACTER_MAXIMUM_LENGTH:u CHARACTER_OCTET_LENGTH:u NUMERIC_PRECISION:us NUMERIC_SCALE:s DESCRIPTION PROPERTY_CONTENT_TYPE:s SQL_COLUMN_NAME LANGUAGE:us PROPERTY_ORIGIN:us PROPERTY_ATTRIBUTE_HIERARCHY_NAME PROPERTY_CARDINALITY MIME_TYPE PROPERTY_IS_VISIBLE:b",
                Rows = (c, r) => c.Hiers.SelectMany(h => h.Levels).SelectMany(l => l.Props.Select(p => Row(Cat, c, "DIMENSION_UNIQUE_NAME", l.Hier.Dim.UName, "HIERARCHY_UNIQUE_NAME", l.Hier.UName,
                    "LEVEL_UNIQUE_NAME", l.UName, "PROPERTY_TYPE", (short)1, "PROPERTY_NAME", p, "PROPERTY_CAPTION", p, "DATA_TYPE", (ushort)130, "CHARACTER_MAXIMUM_LENGTH", (uint)0,
                    "CHARACTER_OCTET_LENGTH", (uint)0, "DESCRIPTION", "", "PROPERTY_CONTENT_TYPE", (short)0, "PROPERTY_ORIGIN", (ushort)1, "PROPERTY_ATTRIBUTE_HIERARCHY_NAME", p,
                    "PROPERTY_CARDINALITY", "MANY", "PROPERTY_IS_VISIBLE", true, "PROPERTY_VISIBILITY", (ushort)1)))
                    .Where(x => !r.ContainsKey("PROPERTY_TYPE") || r["PROPERTY_TYPE"].Any(v => (int.Parse(v) & 1) != 0)) },
            ["MDSCHEMA_SETS"] = new Schema { Guid = "a07ccd0b-8148-11d0-87bb-00c04fc33942", Restrictions = Cat + "SET_NAME SCOPE CUBE_SOURCE HIERARCHY_UNIQUE_NAME",
                Columns = Cat + "SET_NAME SCOPE:i DESCRIPTION EXPRESSION DIMENSIONS SET_CAPTION SET_DISPLAY_FOLDER SET_EVALUATION_CONTEXT:i",
                Rows = (c, r) => c.Sets.Select(s => Row(Cat, c, "SET_NAME", s.Key, "SCOPE", 1, "DESCRIPTION", "", "EXPRESSION", s.Value,
                    "DIMENSIONS", string.Join(",", new Evaluator(c, null).ToSet(new Evaluator(c, null).Resolve(new List<Seg> { new Seg { Name = s.Key } })).H.Select(h => h.UName)),
                    "SET_CAPTION", s.Key, "SET_DISPLAY_FOLDER", "", "SET_EVALUATION_CONTEXT", 1)) },
            ["MDSCHEMA_KPIS"] = new Schema { Guid = "2ae44109-ed3d-4842-b16f-b694d1cb0e3f", Restrictions = Cat + "KPI_NAME CUBE_SOURCE",
                Columns = Cat + "MEASUREGROUP_NAME KPI_NAME KPI_CAPTION KPI_DESCRIPTION KPI_DISPLAY_FOLDER KPI_VALUE KPI_GOAL KPI_STATUS KPI_TREND KPI_STATUS_GRAPHIC KPI_TREND_GRAPHIC KPI_WEIGHT KPI_CURRENT_TIME_MEMBER KPI_PARENT_KPI_NAME ANNOTATIONS SCOPE:i",
                Rows = (c, r) => c.Kpis.Select(k => Row(Cat, c, "MEASUREGROUP_NAME", "Sales", "KPI_NAME", k.Name, "KPI_CAPTION", k.Name, "KPI_DESCRIPTION", "Amount against 150 per unit sold",
                    "KPI_DISPLAY_FOLDER", "", "KPI_VALUE", k.Value, "KPI_GOAL", k.Goal, "KPI_STATUS", k.Status, "KPI_TREND", k.Trend, "KPI_STATUS_GRAPHIC", "Traffic Light",
                    "KPI_TREND_GRAPHIC", "Standard Arrow", "SCOPE", 1)) },
            ["MDSCHEMA_MEASUREGROUPS"] = new Schema { Guid = "e1625ebf-fa96-42fd-bea6-db90adafd96b", Restrictions = Cat + "MEASUREGROUP_NAME",
                Columns = Cat + "MEASUREGROUP_NAME DESCRIPTION IS_WRITE_ENABLED:b MEASUREGROUP_CAPTION",
                Rows = (c, r) => new[] { Row(Cat, c, "MEASUREGROUP_NAME", "Sales", "DESCRIPTION", "", "IS_WRITE_ENABLED", false, "MEASUREGROUP_CAPTION", "Sales") } },
            ["MDSCHEMA_MEASUREGROUP_DIMENSIONS"] = new Schema { Guid = "a07ccd33-8148-11d0-87bb-00c04fc33942", Restrictions = Cat + "MEASUREGROUP_NAME DIMENSION_UNIQUE_NAME DIMENSION_VISIBILITY",
                Columns = Cat + "MEASUREGROUP_NAME MEASUREGROUP_CARDINALITY DIMENSION_UNIQUE_NAME DIMENSION_CARDINALITY DIMENSION_IS_VISIBLE:b DIMENSION_IS_FACT_DIMENSION:b DIMENSION_GRANULARITY",
                Rows = (c, r) => c.Dims.Where(d => d.Type != 2).Select(d => Row(Cat, c, "MEASUREGROUP_NAME", "Sales", "MEASUREGROUP_CARDINALITY", "MANY", "DIMENSION_UNIQUE_NAME", d.UName,
                    "DIMENSION_CARDINALITY", "ONE", "DIMENSION_IS_VISIBLE", true, "DIMENSION_IS_FACT_DIMENSION", false, "DIMENSION_GRANULARITY", d.Hiers[0].Levels.Last().UName, "DIMENSION_VISIBILITY", (ushort)1)) },
            ["MDSCHEMA_ACTIONS"] = new Schema { Guid = "a07ccd08-8148-11d0-87bb-00c04fc33942", Restrictions = Cat + "ACTION_NAME ACTION_TYPE COORDINATE COORDINATE_TYPE INVOCATION CUBE_SOURCE",
                Columns = Cat + "ACTION_NAME ACTION_TYPE:i COORDINATE COORDINATE_TYPE:i ACTION_CAPTION DESCRIPTION CONTENT APPLICATION INVOCATION:i",
                // One drillthrough action on cells; for a given cell COORDINATE its CONTENT is the DRILLTHROUGH statement.
                Rows = (c, r) => new[] { Row(Cat, c, "ACTION_NAME", "Sales Details", "ACTION_TYPE", 256, "COORDINATE", r.TryGetValue("COORDINATE", out var co) ? co[0] : c.Name, "COORDINATE_TYPE", 6,
                    "ACTION_CAPTION", "Sales Details", "DESCRIPTION", "The fact rows under a cell", "INVOCATION", 1,
                    "CONTENT", co == null ? "" : "DRILLTHROUGH SELECT FROM [" + c.Name + "] WHERE " + (co[0].TrimStart().StartsWith("(") ? co[0] : "(" + co[0] + ")")) } },
        };

        static Dictionary<string, object> Row(params object[] kv)
        {
            var d = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            int i = 0;
            if (kv[0] is string s && s == Cat) { var c = (Cube)kv[1]; d["CATALOG_NAME"] = c.Catalog; d["CUBE_NAME"] = c.Name; i = 2; }
            for (; i < kv.Length; i += 2) d[(string)kv[i]] = kv[i + 1];
            return d;
        }

        public static string RestrictionType(string name) =>
            name.EndsWith("_SOURCE") || name.EndsWith("_VISIBILITY") || name.EndsWith("_ORIGIN") ? "xsd:unsignedShort" : name == "LEVEL_NUMBER" || name == "TREE_OP" || name == "SCOPE" || name.EndsWith("_TYPE") && name != "ProviderType" ? "xsd:int" : "xsd:string";

        // Members that MDSCHEMA_MEMBERS lists: all, or those that TREE_OP picks around MEMBER_UNIQUE_NAME.
        static IEnumerable<Member> TreeOp(Cube c, Dictionary<string, List<string>> r)
        {
            var all = c.Hiers.SelectMany(h => h.Members);
            if (!r.TryGetValue("TREE_OP", out var op) || !r.TryGetValue("MEMBER_UNIQUE_NAME", out var un)) return all;
            var m = all.FirstOrDefault(x => Cube.Same(x.UName, un[0]));
            r.Remove("MEMBER_UNIQUE_NAME");
            if (m == null) return new Member[0];
            int t = int.Parse(op[0]); var list = new List<Member>();
            if ((t & 32) != 0) for (var p = m.Parent; p != null; p = p.Parent) list.Insert(0, p);
            if ((t & 4) != 0 && m.Parent != null && !list.Contains(m.Parent)) list.Add(m.Parent);
            if ((t & 2) != 0) list.AddRange((m.Parent?.Children ?? m.Level.Members).Where(x => x != m));
            if ((t & 8) != 0) list.Add(m);
            if ((t & 1) != 0) list.AddRange(m.Children);
            if ((t & 16) != 0) list.AddRange(all.Where(x => m.IsAncestorOf(x)));
            return list.Distinct();
        }

        public static string Discover(Cube c, string type, Dictionary<string, List<string>> restr, Dictionary<string, string> props)
        {
            // Only the rowsets listed in All are answered, and any other request type throws.
            // Analysis Services also answers Discover requests this stub lacks, such as
            // MDSCHEMA_FUNCTIONS and DISCOVER_LITERALS.
            if (!All.TryGetValue(type, out var s)) throw new MdxException("The stand-in server does not answer the Discover request " + type + ".");
            var rs = new Rowset(s.Columns);
            var rows = type == "DISCOVER_PROPERTIES" ? Properties(c, props) : s.Rows(c, restr).ToList();
            foreach (var row in rows)
            {
                bool ok = true;
                foreach (var kv in restr)
                {
                    if (kv.Value.Count == 0 || kv.Value.All(v => v == "") || kv.Key == "TREE_OP" || kv.Key == "COORDINATE" || kv.Key == "PROPERTY_TYPE") continue;
                    if (!row.TryGetValue(kv.Key, out var v)) { if (kv.Key.EndsWith("_VISIBILITY") || kv.Key.EndsWith("_ORIGIN") || kv.Key.EndsWith("SOURCE")) continue; ok = false; break; }
                    bool mask = kv.Key.EndsWith("_SOURCE") || kv.Key.EndsWith("_VISIBILITY") || kv.Key.EndsWith("_ORIGIN") || kv.Key == "ACTION_TYPE";
                    if (!kv.Value.Any(x => mask && int.TryParse(x, out var b) ? (Convert.ToInt32(v) & b) != 0 : Cube.Same(Program.Text(v), x))) { ok = false; break; }
                }
                if (ok) rs.Rows.Add(row);
            }
            return rs.Xml();
        }

        static IEnumerable<Dictionary<string, object>> Properties(Cube c, Dictionary<string, string> props)
        {
            // DISCOVER_PROPERTIES returns only this short fixed list. Each entry is reported with
            // type "string", access "ReadWrite" and not required. Analysis Services lists its full
            // set of properties, each with its own type and access mode.
            var values = new Dictionary<string, object> {
                ["Catalog"] = c.Catalog, ["DBMSVersion"] = "16.0.0.0", ["ProviderVersion"] = "16.0.0.0", ["ServerVersion"] = "16.0.0.0", ["ProviderName"] = "OLAP stand-in",
                ["LocaleIdentifier"] = "1033", ["DataSourceInfo"] = "Local Analysis Server", ["Format"] = "Multidimensional", ["AxisFormat"] = "TupleFormat", ["Content"] = "SchemaData",
                ["MdpropMdxSubqueries"] = "15", ["DbpropMsmdSubqueries"] = "2", ["MdpropMdxNamedSets"] = "15", ["ShowHiddenCubes"] = "false", ["DbpropMsmdMDXCompatibility"] = "1",
                ["DbpropMsmdActivityID"] = "", ["DbpropMsmdRequestID"] = "", ["DbpropMsmdCurrentActivityID"] = "", ["ClientProcessID"] = "", ["Application Context"] = "" };
            // A client property is echoed back only if its name is already in the list above. Any
            // other property the client sends is dropped silently.
            foreach (var p in props) if (values.ContainsKey(p.Key) && p.Key != "LocaleIdentifier") values[p.Key] = p.Value;
            return values.Select(v => Row("PropertyName", v.Key, "PropertyDescription", v.Key, "PropertyType", "string", "PropertyAccessType", "ReadWrite", "IsRequired", false, "Value", v.Value));
        }
    }
}
