// Stand-in for the 2D chart control the program uses (not served here): a Control that draws
// the groups, series, axes, legend, titles and labels it holds with GDI+ (Render.cs) and keeps
// its settings and data as text that it reads back itself (ChartState below).
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;

namespace C1.Win.C1ChartBase
{
    /// <summary>The control the chart derives from.</summary>
    public class baseChart : System.Windows.Forms.Control { }
}

namespace C1.Win.C1Chart
{
    public class VisualEffectLight
    {
        public LightShapeEnum Shape { get; set; }
        public LightGradientEnum Gradient { get; set; }
        public float Focus { get; set; }
        public float Intensity { get; set; }
        public float Scale { get; set; } = 1;
        public float Shift { get; set; }
        public float Size { get; set; } = 1;
    }

    public class VisualEffectShadow
    {
        public float Offset { get; set; } = 2;
        public bool Soft { get; set; }
        public int Transparency { get; set; } = 50;
    }

    /// <summary>
    /// Edge rounding and width, and the colour changes below, are stored and saved here but not
    /// drawn. In the ComponentOne chart they change how elements are drawn once visual effects are
    /// enabled.
    /// </summary>
    public class VisualEffectEdge
    {
        public float Rounding { get; set; }
        public float Width { get; set; }
    }

    public class VisualEffectColors
    {
        public float Brightness { get; set; }
        public float HueShift { get; set; }
        public float Saturation { get; set; }
    }

    /// <summary>One set of effect settings; when Enabled the stand-in draws a shadow under bars, areas and pies.</summary>
    public class VisualEffectsStyle
    {
        public bool Enabled { get; set; }
        public float Angle { get; set; }
        public bool Scalable { get; set; }
        public float ScaleEffect { get; set; }
        public VisualEffectLight Light { get; } = new VisualEffectLight();
        public VisualEffectShadow Shadow { get; } = new VisualEffectShadow();
        public VisualEffectEdge Edge { get; } = new VisualEffectEdge();
        public VisualEffectColors Colors { get; } = new VisualEffectColors();
    }

    public class VisualEffectsStylesCollection : ChartCollection<VisualEffectsStyle> { }

    public class InteractionAction
    {
        public MouseButtons MouseButton { get; set; }
        public Keys Modifier { get; set; }
        public AxisFlagEnum Axis { get; set; }
    }

    public class InteractionActionsCollection : ChartCollection<InteractionAction> { }

    /// <summary>Mouse actions the caller binds; the stand-in keeps them with the settings but does not zoom or scroll.</summary>
    public class Interaction
    {
        public Interaction() { for (int i = 0; i < 4; i++) Actions.Add(new InteractionAction()); }
        public bool Enabled { get; set; }
        public InteractionActionsCollection Actions { get; } = new InteractionActionsCollection();
    }

    public class VisualEffects
    {
        public VisualEffects() { Styles.Add(new VisualEffectsStyle()); }
        public VisualEffectsStylesCollection Styles { get; } = new VisualEffectsStylesCollection();
    }

    [ToolboxItem(true)]
    public class C1Chart : C1.Win.C1ChartBase.baseChart, ISupportInitialize
    {
        internal static readonly Color[] Palette = { Color.SteelBlue, Color.Orange, Color.ForestGreen, Color.Firebrick, Color.MediumPurple, Color.SaddleBrown, Color.HotPink, Color.Gray, Color.Olive, Color.DarkCyan };
        internal readonly Renderer Renderer;
        int updating;

        public C1Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.White;
            ChartGroups = new ChartGroups(this);
            Legend = new Legend { Owner = this };
            Renderer = new Renderer(this);
        }

        public Area ChartArea { get; } = new Area();
        public ChartGroups ChartGroups { get; }
        public Legend Legend { get; }
        public Style Style { get; } = new Style();
        public Title Header { get; } = new Title();
        public Title Footer { get; } = new Title { Compass = CompassEnum.South };
        public ChartLabels ChartLabels { get; } = new ChartLabels();
        public VisualEffects VisualEffects { get; } = new VisualEffects();
        public Interaction Interaction { get; } = new Interaction();
        public object DataSource { get; set; }

        /// <summary>The designer's saved settings, in the same text form as SaveChartToString.</summary>
        [Browsable(false)]
        public string PropBag
        {
            get { return SaveChartToString(); }
            set { LoadChartFromString(value); }
        }

        public void BeginUpdate() { updating++; }
        public void EndUpdate() { if (updating > 0) updating--; if (updating == 0) Invalidate(); }
        void ISupportInitialize.BeginInit() { BeginUpdate(); }
        void ISupportInitialize.EndInit() { EndUpdate(); }

        public string SaveChartToString() { return ChartState.Save(this).ToString(SaveOptions.DisableFormatting); }

        public void LoadChartFromString(string text)
        {
            if (string.IsNullOrEmpty(text) || !text.TrimStart().StartsWith("<")) return;
            ChartState.Load(this, XElement.Parse(text));
            Invalidate();
        }

        /// <summary>Draws the chart into bounds of any Graphics (printing, bitmaps, cells).</summary>
        public void Draw(Graphics g, Rectangle bounds) { Renderer.Render(g, bounds); }

        public ChartRegionEnum ChartRegionFromCoord(int x, int y) { return Renderer.RegionAt(new Point(x, y)); }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (updating > 0) return;
            Renderer.Render(e.Graphics, ClientRectangle);
            base.OnPaint(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (Renderer.Track(e.Location)) Invalidate();
            base.OnMouseMove(e);
        }

        // The settings objects do not report their changes, so a shown chart compares its state
        // a few times a second and draws again when it differs.
        readonly Timer watch = new Timer { Interval = 400 };
        string shownState;

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            watch.Tick -= Watch; watch.Tick += Watch; watch.Start();
        }

        protected override void OnHandleDestroyed(EventArgs e) { watch.Stop(); base.OnHandleDestroyed(e); }

        void Watch(object sender, EventArgs e)
        {
            if (!Visible || updating > 0) return;
            string now = SaveChartToString();
            if (now != shownState) { shownState = now; Invalidate(); }
        }

        protected override void Dispose(bool disposing) { if (disposing) watch.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>
    /// Writes the chart's settings and data as XML: each public property of the chart's objects
    /// that can be set, each list item by item. Load reads the same form back.
    /// </summary>
    internal static class ChartState
    {
        static readonly string[] ChartParts = { "Style", "ChartArea", "ChartGroups", "Legend", "Header", "Footer", "ChartLabels", "VisualEffects", "Interaction" };

        internal static XElement Save(C1Chart chart)
        {
            var root = new XElement("Chart", new XAttribute("BackColor", chart.BackColor.ToArgb()), new XAttribute("ForeColor", chart.ForeColor.ToArgb()),
                new XAttribute("Font", new FontConverter().ConvertToInvariantString(chart.Font)));
            foreach (string name in ChartParts) root.Add(SaveObject(name, typeof(C1Chart).GetProperty(name).GetValue(chart, null)));
            return root;
        }

        internal static void Load(C1Chart chart, XElement root)
        {
            if ((string)root.Attribute("BackColor") != null) chart.BackColor = Color.FromArgb((int)root.Attribute("BackColor"));
            if ((string)root.Attribute("ForeColor") != null) chart.ForeColor = Color.FromArgb((int)root.Attribute("ForeColor"));
            if ((string)root.Attribute("Font") != null) chart.Font = (Font)new FontConverter().ConvertFromInvariantString((string)root.Attribute("Font"));
            foreach (string name in ChartParts)
            {
                var e = root.Element(name);
                if (e != null) LoadObject(typeof(C1Chart).GetProperty(name).GetValue(chart, null), e);
            }
        }

        static bool IsValue(Type t) { return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(Color) || t == typeof(Font) || t == typeof(double); }

        static string ToText(object v)
        {
            if (v is Color c) return c.ToArgb().ToString(CultureInfo.InvariantCulture);
            if (v is Font f) return new FontConverter().ConvertToInvariantString(f);
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        static object FromText(string s, Type t)
        {
            if (t == typeof(Color)) return Color.FromArgb(int.Parse(s, CultureInfo.InvariantCulture));
            if (t == typeof(Font)) return new FontConverter().ConvertFromInvariantString(s);
            if (t.IsEnum) return Enum.Parse(t, s);
            return Convert.ChangeType(s, t, CultureInfo.InvariantCulture);
        }

        static XElement SaveObject(string name, object o)
        {
            var e = new XElement(name);
            if (o is ChartDataArray a) { e.Value = string.Join(" ", a.Values.ConvertAll(v => v.ToString("R", CultureInfo.InvariantCulture))); return e; }
            if (o is ChartGroups groups) { foreach (ChartGroup g in groups) e.Add(SaveObject("Group", g)); return e; }
            if (o is IEnumerable list) foreach (object item in list) e.Add(SaveObject("Item", item));
            foreach (PropertyInfo p in o.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (p.GetIndexParameters().Length > 0 || p.Name == "Value" && o is ValueLabel) continue;
                object v = p.GetValue(o, null);
                if (IsValue(p.PropertyType)) { if (p.CanWrite && v != null) e.Add(new XAttribute(p.Name, ToText(v))); }
                else if (!p.CanWrite && v != null && p.PropertyType.Namespace == typeof(C1Chart).Namespace && p.Name != "Owner") e.Add(SaveObject(p.Name, v));
            }
            return e;
        }

        static void LoadObject(object o, XElement e)
        {
            if (o is ChartDataArray a)
            {
                a.Values.Clear();
                foreach (string s in e.Value.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) a.Values.Add(double.Parse(s, CultureInfo.InvariantCulture));
                return;
            }
            // The Auto flags go last: setting a limit, origin or step turns its flag off.
            foreach (XAttribute at in e.Attributes().OrderBy(x => x.Name.LocalName.StartsWith("Auto")))
            {
                PropertyInfo p = o.GetType().GetProperty(at.Name.LocalName);
                if (p != null && p.CanWrite) p.SetValue(o, FromText(at.Value, p.PropertyType), null);
            }
            foreach (XElement child in e.Elements())
            {
                PropertyInfo p = o.GetType().GetProperty(child.Name.LocalName);
                if (p != null && p.GetIndexParameters().Length == 0) LoadObject(p.GetValue(o, null), child);
            }
            if (o is ChartGroups groups)
            {
                int i = 0;
                foreach (XElement g in e.Elements("Group")) if (i < groups.Count) LoadObject(groups[i++], g);
            }
            else if (o is IEnumerable && o.GetType().GetMethod("Clear") != null)
            {
                o.GetType().GetMethod("Clear").Invoke(o, null);
                MethodInfo addNew = o.GetType().GetMethod("AddNew", BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.FlattenHierarchy);
                MethodInfo addNewSeries = o.GetType().GetMethod("AddNewSeries");
                foreach (XElement item in e.Elements("Item")) LoadObject((addNewSeries ?? addNew).Invoke(o, null), item);
            }
        }
    }
}
