// Stand-in for the ComponentOne grid: cell styles, their borders and the grid's style collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>A named set of display settings; what it does not set comes from its base style.</summary>
    public class CellStyle
    {
        static readonly string[] Keys = { "Font", "BackColor", "ForeColor", "TextAlign", "Border", "Format", "TextDirection", "ImageAlign", "WordWrap", "Trimming", "DataType", "ImageSpacing", "Margins", "TextEffect" };
        readonly Dictionary<string, object> values = new Dictionary<string, object>();
        internal CellStyleCollection Owner;
        internal CellStyle BaseStyle;
        CellBorder border;
        string name;

        internal CellStyle(CellStyleCollection owner, string name, CellStyle baseStyle)
        {
            Owner = owner; this.name = name; BaseStyle = baseStyle;
        }

        public string Name
        {
            get { return name; }
            set { if (Owner != null) Owner.Rename(this, value); name = value; }
        }

        internal object Get(string key)
        {
            for (CellStyle s = this; s != null; s = s.BaseStyle)
            {
                object v;
                if (s.values.TryGetValue(key, out v)) return v;
            }
            return null;
        }

        internal void Set(string key, object value)
        {
            values[key] = value;
            if (Owner != null) Owner.Changed();
        }

        internal bool Has(string key) { return values.ContainsKey(key); }

        public Font Font { get { return Get("Font") as Font ?? GridFont; } set { Set("Font", value); } }
        Font GridFont
        {
            get
            {
                CellStyle s = this;
                while (s.Owner == null && s.BaseStyle != null) s = s.BaseStyle;
                return s.Owner != null && s.Owner.Grid != null ? s.Owner.Grid.Font : Control.DefaultFont;
            }
        }

        public Color BackColor { get { object v = Get("BackColor"); return v == null ? SystemColors.Window : (Color)v; } set { Set("BackColor", value); } }
        public Color ForeColor { get { object v = Get("ForeColor"); return v == null ? SystemColors.WindowText : (Color)v; } set { Set("ForeColor", value); } }
        public TextAlignEnum TextAlign { get { object v = Get("TextAlign"); return v == null ? TextAlignEnum.GeneralCenter : (TextAlignEnum)v; } set { Set("TextAlign", value); } }
        public TextDirectionEnum TextDirection { get { object v = Get("TextDirection"); return v == null ? TextDirectionEnum.Normal : (TextDirectionEnum)v; } set { Set("TextDirection", value); } }
        public ImageAlignEnum ImageAlign { get { object v = Get("ImageAlign"); return v == null ? ImageAlignEnum.LeftCenter : (ImageAlignEnum)v; } set { Set("ImageAlign", value); } }
        public TextEffectEnum TextEffect { get { object v = Get("TextEffect"); return v == null ? TextEffectEnum.Flat : (TextEffectEnum)v; } set { Set("TextEffect", value); } }
        public bool WordWrap { get { object v = Get("WordWrap"); return v != null && (bool)v; } set { Set("WordWrap", value); } }
        public StringTrimming Trimming { get { object v = Get("Trimming"); return v == null ? StringTrimming.None : (StringTrimming)v; } set { Set("Trimming", value); } }
        public string Format { get { return Get("Format") as string ?? ""; } set { Set("Format", value); } }
        public Type DataType { get { return Get("DataType") as Type; } set { Set("DataType", value); } }
        public int ImageSpacing { get { object v = Get("ImageSpacing"); return v == null ? 2 : (int)v; } set { Set("ImageSpacing", value); } }
        public System.Drawing.Printing.Margins Margins
        {
            get { return Get("Margins") as System.Drawing.Printing.Margins ?? new System.Drawing.Printing.Margins(2, 2, 1, 1); }
            set { Set("Margins", value); }
        }
        public object UserData { get; set; }

        /// <summary>The border; setting its parts makes this style's own copy.</summary>
        public CellBorder Border
        {
            get
            {
                if (border == null) border = new CellBorder(this);
                return border;
            }
        }

        internal CellBorder EffectiveBorder
        {
            get
            {
                for (CellStyle s = this; s != null; s = s.BaseStyle)
                    if (s.values.ContainsKey("Border")) return s.border;
                return null;
            }
        }

        public void Clear() { Clear(StyleElementFlags.All); }

        public void Clear(StyleElementFlags flags)
        {
            foreach (string k in Keys)
            {
                StyleElementFlags f;
                if (Enum.TryParse(k, out f) && (flags & f) == f) values.Remove(k);
            }
            if ((flags & StyleElementFlags.Border) != 0) border = null;
            if ((flags & StyleElementFlags.UserData) != 0) UserData = null;
            if (Owner != null) Owner.Changed();
        }

        /// <summary>Copies the settings of another style (all or those in flags).</summary>
        internal void MergeWith(CellStyle source)
        {
            foreach (string k in Keys)
            {
                object v = source.Get(k);
                if (v == null) continue;
                if (k == "Border") source.EffectiveBorder.CopyTo(Border);
                else Set(k, v);
            }
        }

        public string BuildString() { return BuildString(StyleElementFlags.All); }

        public string BuildString(StyleElementFlags flags)
        {
            var sb = new StringBuilder();
            foreach (string k in Keys)
            {
                if (!values.ContainsKey(k)) continue;
                StyleElementFlags f;
                if (Enum.TryParse(k, out f) && (flags & f) != f) continue;
                sb.Append(k).Append(':').Append(ToText(k)).Append(';');
            }
            return sb.ToString();
        }

        string ToText(string k)
        {
            object v = values[k];
            switch (k)
            {
                case "Border": return border.Style + "," + border.Width + "," + ColorText(border.Color) + "," + border.Direction;
                case "BackColor": case "ForeColor": return ColorText((Color)v);
                case "DataType": return ((Type)v).FullName;
                case "Margins": var m = (System.Drawing.Printing.Margins)v; return m.Left + "," + m.Top + "," + m.Right + "," + m.Bottom;
                case "Font": return TypeDescriptor.GetConverter(typeof(Font)).ConvertToInvariantString(v);
                case "Format": string f = (string)v; return f.IndexOf(';') >= 0 ? "\"" + f + "\"" : f;
                default: return Convert.ToString(v, CultureInfo.InvariantCulture);
            }
        }

        // A colour without a name is written as the program's own style strings write it: "R, G, B" ("A, R, G, B" when not opaque).
        static string ColorText(Color c) { return c.IsNamedColor ? c.Name : (c.A < 255 ? c.A + ", " : "") + c.R + ", " + c.G + ", " + c.B; }

        static Color ParseColor(string s)
        {
            s = s.Trim();
            if (s.StartsWith("#")) return Color.FromArgb(int.Parse(s.Substring(1), NumberStyles.HexNumber));
            string[] p = s.Split(',');
            if (p.Length == 4) return Color.FromArgb(int.Parse(p[0]), int.Parse(p[1]), int.Parse(p[2]), int.Parse(p[3]));
            if (p.Length == 3) return Color.FromArgb(int.Parse(p[0]), int.Parse(p[1]), int.Parse(p[2]));
            return Color.FromName(s.Trim());
        }

        /// <summary>Reads "Key:Value;..." pairs as BuildString writes them; unknown keys are skipped.</summary>
        public bool ParseString(string text)
        {
            if (text == null) return false;
            bool ok = true;
            foreach (string pair in SplitPairs(text))
            {
                int i = pair.IndexOf(':');
                if (i <= 0) continue;
                string k = pair.Substring(0, i).Trim(), v = pair.Substring(i + 1).Trim();
                try
                {
                    switch (k)
                    {
                        case "Font": Set(k, TypeDescriptor.GetConverter(typeof(Font)).ConvertFromInvariantString(v)); break;
                        case "BackColor": case "ForeColor": Set(k, ParseColor(v)); break;
                        case "TextAlign": Set(k, Enum.Parse(typeof(TextAlignEnum), v)); break;
                        case "TextDirection": Set(k, Enum.Parse(typeof(TextDirectionEnum), v)); break;
                        case "ImageAlign": Set(k, Enum.Parse(typeof(ImageAlignEnum), v)); break;
                        case "TextEffect": Set(k, Enum.Parse(typeof(TextEffectEnum), v)); break;
                        case "Trimming": Set(k, Enum.Parse(typeof(StringTrimming), v)); break;
                        case "WordWrap": Set(k, bool.Parse(v)); break;
                        case "ImageSpacing": Set(k, int.Parse(v)); break;
                        case "Format": Set(k, v); break;
                        case "DataType": Set(k, Type.GetType(v)); break;
                        case "Margins":
                            string[] m = v.Split(',');
                            Set(k, new System.Drawing.Printing.Margins(int.Parse(m[0]), int.Parse(m[2]), int.Parse(m[1]), int.Parse(m[3])));
                            break;
                        case "Border":
                            string[] b = v.Split(',');
                            Border.Style = (BorderStyleEnum)Enum.Parse(typeof(BorderStyleEnum), b[0]);
                            if (b.Length > 1) Border.Width = int.Parse(b[1]);
                            // "Style,Width,Colour,Direction": the colour may hold commas itself, the direction is the last part.
                            int last = b.Length > 3 ? b.Length - 1 : b.Length;
                            if (last > 2) Border.Color = ParseColor(string.Join(",", b, 2, last - 2));
                            if (b.Length > 3) Border.Direction = (BorderDirEnum)Enum.Parse(typeof(BorderDirEnum), b[last]);
                            break;
                    }
                }
                catch (Exception) { ok = false; }
            }
            return ok;
        }

        internal static IEnumerable<string> SplitPairs(string text)
        {
            // Splits on ';' outside quotes.
            var sb = new StringBuilder();
            bool quoted = false;
            foreach (char ch in text)
            {
                if (ch == '"') { quoted = !quoted; continue; }
                if (ch == ';' && !quoted) { yield return sb.ToString(); sb.Length = 0; }
                else sb.Append(ch);
            }
            if (sb.Length > 0) yield return sb.ToString();
        }

        public override string ToString() { return name; }
    }

    /// <summary>The lines a style draws around its cells.</summary>
    public class CellBorder
    {
        readonly CellStyle owner;
        BorderStyleEnum style = BorderStyleEnum.Flat;
        int width = 1;
        Color color = SystemColors.ControlDark;
        BorderDirEnum direction = BorderDirEnum.Both;

        internal CellBorder(CellStyle owner) { this.owner = owner; }

        void Own()
        {
            if (owner.Has("Border")) return;
            CellBorder inherited = owner.BaseStyle == null ? null : owner.BaseStyle.EffectiveBorder;
            if (inherited != null && inherited != this) { style = inherited.style; width = inherited.width; color = inherited.color; direction = inherited.direction; }
            owner.Set("Border", true);
        }

        CellBorder Effective { get { return owner.EffectiveBorder ?? this; } }

        public BorderStyleEnum Style { get { return Effective.style; } set { Own(); style = value; owner.Set("Border", true); } }
        public int Width { get { return Effective.width; } set { Own(); width = value; owner.Set("Border", true); } }
        public Color Color { get { return Effective.color; } set { Own(); color = value; owner.Set("Border", true); } }
        public BorderDirEnum Direction { get { return Effective.direction; } set { Own(); direction = value; owner.Set("Border", true); } }

        internal void CopyTo(CellBorder target) { target.Style = style; target.Width = width; target.Color = color; target.Direction = direction; }
    }

    /// <summary>The grid's named styles, built-in ones first.</summary>
    public class CellStyleCollection : IEnumerable
    {
        internal static readonly string[] BuiltIn = { "Normal", "Alternate", "Fixed", "Highlight", "Focus", "Editor", "Search", "Frozen", "NewRow", "EmptyArea", "SelectedColumnHeader", "SelectedRowHeader", "GrandTotal", "Subtotal0", "Subtotal1", "Subtotal2", "Subtotal3", "Subtotal4", "Subtotal5" };
        readonly List<CellStyle> list = new List<CellStyle>();
        readonly Dictionary<string, CellStyle> byName = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
        internal readonly C1FlexGridBase Grid;

        internal CellStyleCollection(C1FlexGridBase grid)
        {
            Grid = grid;
            Reset();
        }

        /// <summary>A free-standing collection of the built-in styles, with those the "Name{Key:Value;...}" text defines.</summary>
        public CellStyleCollection(string styles) : this((C1FlexGridBase)null) { ParseAll(styles); }

        void Reset()
        {
            list.Clear(); byName.Clear();
            CellStyle normal = AddStyle("Normal", null);
            foreach (string n in BuiltIn) if (n != "Normal") AddStyle(n, normal);
            normal.Border.Style = BorderStyleEnum.Flat;
            normal.Border.Color = SystemColors.ControlDark;
            Alternate.Clear();
            Fixed.BackColor = SystemColors.Control; Fixed.ForeColor = SystemColors.ControlText;
            Fixed.Border.Color = SystemColors.ControlDark;
            Fixed.TextAlign = TextAlignEnum.LeftCenter;
            Highlight.BackColor = SystemColors.Highlight; Highlight.ForeColor = SystemColors.HighlightText;
            Focus.BackColor = SystemColors.Info;
            EmptyArea.BackColor = SystemColors.AppWorkspace; EmptyArea.Border.Style = BorderStyleEnum.None;
            Frozen.BackColor = Color.AliceBlue;
            SelectedColumnHeader.BackColor = SystemColors.ControlLight;
            SelectedRowHeader.BackColor = SystemColors.ControlLight;
            GrandTotal.BackColor = Color.Black; GrandTotal.ForeColor = Color.White;
            Color[] sub = { Color.DarkGray, Color.Gray, Color.LightGray, Color.Gainsboro, Color.WhiteSmoke, Color.White };
            for (int i = 0; i < 6; i++) this["Subtotal" + i].BackColor = sub[i];
        }

        CellStyle AddStyle(string name, CellStyle baseStyle)
        {
            var s = new CellStyle(this, name, baseStyle);
            list.Add(s); byName[name] = s;
            return s;
        }

        internal void Changed() { if (Grid != null) Grid.StyleChanged(); }

        internal void Rename(CellStyle s, string newName)
        {
            if (s.Name != null && byName.ContainsKey(s.Name) && byName[s.Name] == s) byName.Remove(s.Name);
            if (newName != null) byName[newName] = s;
        }

        public CellStyle Normal { get { return byName["Normal"]; } }
        public CellStyle Alternate { get { return byName["Alternate"]; } }
        public CellStyle Fixed { get { return byName["Fixed"]; } }
        public CellStyle Highlight { get { return byName["Highlight"]; } }
        public CellStyle Focus { get { return byName["Focus"]; } }
        public CellStyle Editor { get { return byName["Editor"]; } }
        public CellStyle Frozen { get { return byName["Frozen"]; } }
        public CellStyle EmptyArea { get { return byName["EmptyArea"]; } }
        public CellStyle GrandTotal { get { return byName["GrandTotal"]; } }
        public CellStyle SelectedColumnHeader { get { return byName["SelectedColumnHeader"]; } }
        public CellStyle SelectedRowHeader { get { return byName["SelectedRowHeader"]; } }

        public int Count { get { return list.Count; } }

        /// <summary>The named style, or Nothing when there is none.</summary>
        public CellStyle this[string name]
        {
            get { CellStyle s; return name != null && byName.TryGetValue(name, out s) ? s : null; }
        }

        public CellStyle this[int index] { get { return list[index]; } }

        public bool Contains(string name) { return name != null && byName.ContainsKey(name); }
        public bool Contains(CellStyle style) { return list.Contains(style); }

        /// <summary>Adds a style based on Normal, or returns the one of that name.</summary>
        public CellStyle Add(string name) { return Add(name, (CellStyle)null); }

        /// <summary>Adds a style holding the settings of basedOn (all Normal's otherwise).</summary>
        public CellStyle Add(string name, CellStyle basedOn)
        {
            CellStyle s = this[name];
            if (s == null) s = AddStyle(name, Normal);
            if (basedOn != null && basedOn != s) s.MergeWith(basedOn);
            Changed();
            return s;
        }

        public CellStyle Add(string name, string basedOn) { return Add(name, this[basedOn]); }

        public void Remove(string name)
        {
            CellStyle s = this[name];
            if (s != null) Remove(s);
        }

        public void Remove(CellStyle style)
        {
            if (style == null || Array.IndexOf(BuiltIn, style.Name) >= 0) return;
            list.Remove(style);
            if (style.Name != null) byName.Remove(style.Name);
            style.Owner = null;
            Changed();
        }

        public void Remove(int index) { Remove(list[index]); }

        /// <summary>Drops the custom styles and sets the built-in ones back.</summary>
        public void Clear()
        {
            Reset();
            Changed();
        }

        /// <summary>Parses the "Name{Key:Value;...}" text a designer stores.</summary>
        internal void ParseAll(string text)
        {
            if (string.IsNullOrEmpty(text)) return;
            int pos = 0;
            while (pos < text.Length)
            {
                int open = text.IndexOf('{', pos);
                if (open < 0) break;
                int close = text.IndexOf('}', open);
                if (close < 0) break;
                string name = text.Substring(pos, open - pos).Trim();
                CellStyle s = this[name] ?? Add(name);
                s.ParseString(text.Substring(open + 1, close - open - 1));
                pos = close + 1;
            }
        }

        internal string BuildAll()
        {
            var sb = new StringBuilder();
            foreach (CellStyle s in list) sb.Append(s.Name).Append('{').Append(s.BuildString()).Append('}');
            return sb.ToString();
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }
}
