// Stand-in for the print document library's units, styles and small value types: written from the
// calls the program makes, not the maker's library. Lengths are numbers with a unit or the simple
// expressions the program passes ("5mm", "100%", "parent.width", "height / 2", "auto").
using System;
using System.Drawing;
using System.Globalization;

namespace C1.C1Preview
{
    public enum UnitTypeEnum { Document, Point, Pixel, Mm, Cm, Inch, Twip }

    public enum AlignHorzEnum { Left, Center, Right, Justify }
    public enum ImageAlignHorzEnum { Left, Center, Right }
    public enum ImageAlignVertEnum { Top, Center, Bottom }
    public enum SplitBehaviorEnum { Never, SplitIfNeeded, SplitIfLarge }

    public struct Unit
    {
        private readonly string _expr;
        private readonly double _value;
        private readonly UnitTypeEnum _units;

        public Unit(double value, UnitTypeEnum units) { _value = value; _units = units; _expr = null; }
        private Unit(string expr) { _expr = expr; _value = 0; _units = UnitTypeEnum.Document; }

        public double Value { get { return _value; } }
        public UnitTypeEnum Units { get { return _units; } }
        internal bool IsAuto { get { return _expr == null ? false : _expr.Trim().Length == 0 || _expr.Trim().ToLowerInvariant() == "auto"; } }
        internal bool IsNone { get { return _expr == null && _value == 0 && _units == UnitTypeEnum.Document; } }

        public static implicit operator Unit(double value) { return new Unit(value, UnitTypeEnum.Document); }
        public static implicit operator Unit(string text)
        {
            string t = (text ?? "").Trim().ToLowerInvariant();
            foreach (var u in new[] { "mm", "cm", "in", "pt", "px", "tw" })
            {
                double v;
                if (t.EndsWith(u) && double.TryParse(t.Substring(0, t.Length - u.Length), NumberStyles.Float, CultureInfo.InvariantCulture, out v))
                    return new Unit(v, u == "mm" ? UnitTypeEnum.Mm : u == "cm" ? UnitTypeEnum.Cm : u == "in" ? UnitTypeEnum.Inch
                        : u == "pt" ? UnitTypeEnum.Point : u == "px" ? UnitTypeEnum.Pixel : UnitTypeEnum.Twip);
            }
            double n;
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out n)) return new Unit(n, UnitTypeEnum.Document);
            return new Unit(t);
        }

        internal static double PointsPer(UnitTypeEnum u)
        {
            switch (u)
            {
                case UnitTypeEnum.Point: return 1;
                case UnitTypeEnum.Pixel: return 0.75;
                case UnitTypeEnum.Mm: return 72 / 25.4;
                case UnitTypeEnum.Cm: return 72 / 2.54;
                case UnitTypeEnum.Twip: return 1 / 20.0;
                default: return 72;
            }
        }

        /// <summary>The length in another unit; expressions that need a layout throw.</summary>
        public double ConvertUnit(UnitTypeEnum target)
        {
            if (_expr != null) throw new InvalidOperationException("The unit '" + _expr + "' depends on the layout.");
            return _value * PointsPer(_units) / PointsPer(target);
        }

        /// <summary>Points, with parent and own sizes (points) for relative expressions.</summary>
        internal double ToPoints(UnitTypeEnum docUnit, double parentSize, double ownSize)
        {
            if (_expr == null) return _value * PointsPer(_units == UnitTypeEnum.Document ? docUnit : _units);
            string e = _expr.Replace(" ", "");
            // Only the first operator after the first character is split off, and the right side
            // is evaluated on its own. So "a*b+c" gives a*(b+c) and "a-b-c" gives a-(b-c) here,
            // unlike the usual precedence and left-to-right order that the library's expressions
            // follow.
            int op = e.IndexOfAny(new[] { '/', '*', '+', '-' }, 1);
            if (op > 0)
            {
                double a = ((Unit)e.Substring(0, op)).ToPoints(docUnit, parentSize, ownSize);
                double b;
                if (!double.TryParse(e.Substring(op + 1), NumberStyles.Float, CultureInfo.InvariantCulture, out b))
                    b = ((Unit)e.Substring(op + 1)).ToPoints(docUnit, parentSize, ownSize);
                switch (e[op]) { case '/': return b == 0 ? a : a / b; case '*': return a * b; case '+': return a + b; default: return a - b; }
            }
            if (e.EndsWith("%")) { double p; double.TryParse(e.TrimEnd('%'), NumberStyles.Float, CultureInfo.InvariantCulture, out p); return parentSize * p / 100; }
            if (e.StartsWith("parent.")) return parentSize;
            if (e == "width" || e == "height") return ownSize;
            return parentSize;
        }

        public override string ToString() { return _expr ?? _value.ToString(CultureInfo.InvariantCulture) + (_units == UnitTypeEnum.Document ? "" : _units.ToString()); }
    }

    public class LineDef
    {
        public LineDef(Unit width, Color color) { Width = width; Color = color; }
        internal Unit Width;
        internal Color Color;
    }

    public class Spacing
    {
        public Unit Left { get; set; }
    }

    public class Borders
    {
        public LineDef All { get; set; }
    }

    public class Style
    {
        internal static readonly Font DefaultFont = new Font(FontFamily.GenericSansSerif, 10);
        internal Font OwnFont;
        internal Style Parent;

        public Font Font { get { return OwnFont ?? (Parent != null ? Parent.Font : DefaultFont); } set { OwnFont = value; } }
        /// <summary>
        /// Each read gives a new collection, and Add returns a child that inherits from this style
        /// but is kept in no list. In the library, the child styles are held in the style's own
        /// collection.
        /// </summary>
        public StyleCollection Children { get { return new StyleCollection(this); } }
        public Spacing Spacing { get; private set; } = new Spacing();
        public LineDef ShapeLine { get; set; }
        public Borders Borders { get; private set; } = new Borders();

        public void AssignNonInheritedFrom(Style source)
        {
            OwnFont = source.OwnFont;
            Spacing = new Spacing { Left = source.Spacing.Left };
            ShapeLine = source.ShapeLine;
            Borders = new Borders { All = source.Borders.All };
        }

        internal Style Copy() { var s = new Style(); s.AssignNonInheritedFrom(this); return s; }
    }

    /// <summary>A style's child styles: Add gives a style that takes what it does not set from its parent.</summary>
    public class StyleCollection
    {
        private readonly Style _owner;
        internal StyleCollection(Style owner) { _owner = owner; }
        public Style Add() { return new Style { Parent = _owner }; }
    }

    public class ImageAlign
    {
        public ImageAlign() { KeepAspectRatio = true; }
        /// <summary>The last three flags are taken and not used: the stand-in draws at natural size or fitted.</summary>
        public ImageAlign(ImageAlignHorzEnum alignHorz, ImageAlignVertEnum alignVert, bool bestFit, bool keepAspectRatio,
            bool flag1, bool flag2, bool flag3)
        {
            AlignHorz = alignHorz; AlignVert = alignVert; BestFit = bestFit; KeepAspectRatio = keepAspectRatio;
        }
        public ImageAlignHorzEnum AlignHorz { get; set; }
        public ImageAlignVertEnum AlignVert { get; set; }
        public bool BestFit { get; set; }
        public bool KeepAspectRatio { get; set; }
    }

    public class DocumentInfo
    {
        public string Title { get; set; } = "";
        public string Author { get; set; } = "";
        public string Company { get; set; } = "";
        public string Comment { get; set; } = "";
        public string Creator { get; set; } = "";
        public DateTime CreationTime { get; set; } = DateTime.Now;
    }

    public class C1PageSettings
    {
        // Hundredths of an inch, as System.Drawing.Printing keeps them; A4 portrait by default.
        internal int PaperWidth = 827, PaperHeight = 1169, Left = 50, Right = 50, Top = 50, Bottom = 50;
        internal UnitTypeEnum Unit = UnitTypeEnum.Inch;

        public bool Landscape { get; set; }
        private Unit Get(double hundredths) { return new Unit(hundredths * 0.72 / C1.C1Preview.Unit.PointsPer(Unit), Unit); }
        public Unit Width { get { return Get(Landscape ? PaperHeight : PaperWidth); } }
        public Unit Height { get { return Get(Landscape ? PaperWidth : PaperHeight); } }
        public Unit LeftMargin { get { return Get(Left); } }
        public Unit RightMargin { get { return Get(Right); } }
        public Unit TopMargin { get { return Get(Top); } }
        public Unit BottomMargin { get { return Get(Bottom); } }

        public System.Drawing.Printing.PageSettings ToPageSettings()
        {
            var ps = new System.Drawing.Printing.PageSettings();
            ps.PaperSize = new System.Drawing.Printing.PaperSize("Custom", PaperWidth, PaperHeight);
            ps.Landscape = Landscape;
            ps.Margins = new System.Drawing.Printing.Margins(Left, Right, Top, Bottom);
            return ps;
        }

        internal C1PageSettings Clone() { return (C1PageSettings)MemberwiseClone(); }
    }

    public class PageLayout
    {
        public C1PageSettings PageSettings { get; set; } = new C1PageSettings();
        public RenderObject PageHeader { get; set; }
        public RenderObject PageFooter { get; set; }
        public PageLayout Clone() { var p = (PageLayout)MemberwiseClone(); p.PageSettings = PageSettings.Clone(); return p; }
    }

    public class PageLayouts
    {
        public PageLayout Default { get; set; } = new PageLayout();
        public PageLayout FirstPage { get; set; }
    }
}
