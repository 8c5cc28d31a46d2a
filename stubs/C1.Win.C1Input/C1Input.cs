// Stand-in for the ComponentOne input controls (C1.Win.C1Input), which no registry serves.
// Only the members the program calls, written from its callers: text boxes that hold a typed
// Value, show it with the display format, edit it with the edit format, and parse what the user
// types back into the Value (raising ValueChanged and TextChanged).
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public enum VisualStyle { Office2003, Office2003Blue, Office2007Blue }

    // Values the program casts from numbers and names none of (6, 18 and 19) format as "G".
    public enum FormatTypeEnum { GeneralNumber, CustomFormat, StandardNumber, Numeric }

    [Flags] public enum DropDownControlButtonFlags { None = 0, UpDown = 1, DropDown = 2 }
    [Flags] public enum FormatInfoInheritFlags { NullText = 1, EmptyAsNull = 2, TrimStart = 4, TrimEnd = 8 }
    [Flags] public enum ParseInfoInheritFlags { }
    [Flags] public enum NumericInputKeyFlags { }
    // Bits as in System.Globalization.NumberStyles, which parses with them.
    [Flags] public enum NumberStyleFlags { }

    /// <summary>How a value is shown; what is not set here comes from the control.</summary>
    public class FormatInfo
    {
        private FormatTypeEnum? formatType;
        public FormatTypeEnum FormatType { get => formatType ?? FormatTypeEnum.GeneralNumber; set => formatType = value; }
        public string CustomFormat { get; set; }
        public string NullText { get; set; }
        public FormatInfoInheritFlags Inherit { get; set; }

        internal string Format(C1TextBox box)
        {
            if (box.ValueIsDbNull) return NullText ?? "";
            FormatTypeEnum type = formatType ?? box.FormatType;
            string format = type == FormatTypeEnum.CustomFormat ? CustomFormat ?? box.CustomFormat
                : type == FormatTypeEnum.StandardNumber ? "N" : "G";
            try { return box.Value is IFormattable f ? f.ToString(format, box.CultureInfo) : box.Value.ToString(); }
            catch (FormatException) { return Convert.ToString(box.Value, box.CultureInfo); }
        }
    }

    public class ParseInfo
    {
        public FormatTypeEnum FormatType { get; set; }
        public ParseInfoInheritFlags Inherit { get; set; }
        public NumberStyleFlags NumberStyle { get; set; } = (NumberStyleFlags)NumberStyles.Any;
    }

    /// <summary>Colors of the drop-down calculator.</summary>
    public class DropDownCalculator
    {
        public Color BackColor { get; set; } = SystemColors.Window;
        public VisualStyle VisualStyle { get; set; }
        public VisualStyle VisualStyleBaseStyle { get; set; }
        public string AccessibleName { get; set; }
    }

    public class C1TextBox : TextBox, ISupportInitialize
    {
        private object value = DBNull.Value;
        private Type dataType = typeof(string);
        private bool showing;
        private int initializing;
        private Button dropDownButton;

        public event EventHandler ValueChanged;

        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public ParseInfo ParseInfo { get; } = new ParseInfo();
        public FormatTypeEnum FormatType { get; set; }
        public string CustomFormat { get; set; } = "";
        public Color BorderColor { get; set; }
        public VisualStyle VisualStyle { get; set; }
        public VisualStyle VisualStyleBaseStyle { get; set; }

        /// <summary>The culture of formats and parsing, by its LCID.</summary>
        public int Culture { get => CultureInfo.LCID; set { CultureInfo = new CultureInfo(value); ShowValue(); } }
        internal CultureInfo CultureInfo { get; private set; } = CultureInfo.CurrentCulture;

        public Type DataType { get => dataType; set { dataType = value ?? typeof(string); Value = this.value; } }

        public bool ValueIsDbNull => value == null || value is DBNull;

        /// <summary>Whether empty text is the null value (DBNull); when False (the default) empty text does not parse.</summary>
        public bool EmptyAsNull { get; set; }

        public object Value
        {
            get => value;
            set
            {
                SetValue(Coerce(value));
                ShowValue();
            }
        }

        private object Coerce(object v)
        {
            if (v == null || v is DBNull) return DBNull.Value;
            if (v is string s && s.Length == 0 && dataType != typeof(string)) return EmptyAsNull ? DBNull.Value : value;
            try { return Convert.ChangeType(v, dataType, CultureInfo); }
            catch (Exception ex) when (ex is InvalidCastException || ex is FormatException || ex is OverflowException) { return v; }
        }

        private void SetValue(object v)
        {
            if (Equals(value, v)) return;
            value = v;
            if (initializing == 0) ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Shows the value in the edit format while the box has focus, else in the display format.</summary>
        protected void ShowValue()
        {
            showing = true;
            Text = (Focused ? EditFormat : DisplayFormat).Format(this);
            showing = false;
        }

        /// <summary>Reads typed text into the value; text that does not parse (empty text too, unless
        /// EmptyAsNull) leaves the value as it was. The display format's NullText only shows a null value.</summary>
        protected override void OnTextChanged(EventArgs e)
        {
            if (!showing && TryParse(Text, out object parsed)) SetValue(parsed);
            if (initializing == 0) base.OnTextChanged(e);
        }

        private bool TryParse(string text, out object parsed)
        {
            parsed = DBNull.Value;
            text = text.Trim();
            if (text.Length == 0 && EmptyAsNull) return true;
            if (dataType == typeof(string)) { parsed = text; return true; }
            if (dataType == typeof(DateTime))
            {
                bool ok = DateTime.TryParse(text, CultureInfo, DateTimeStyles.None, out DateTime date);
                parsed = date;
                return ok;
            }
            bool percent = text.Contains("%");
            if (!double.TryParse(text.Replace("%", ""), (NumberStyles)ParseInfo.NumberStyle, CultureInfo, out double number)) return false;
            try { parsed = Convert.ChangeType(percent ? number / 100 : number, dataType, CultureInfo); return true; }
            catch (Exception ex) when (ex is InvalidCastException || ex is OverflowException) { return false; }
        }

        protected override void OnEnter(EventArgs e) { base.OnEnter(e); ShowValue(); }
        protected override void OnLeave(EventArgs e) { base.OnLeave(e); ShowValue(); }

        void ISupportInitialize.BeginInit() => initializing++;
        void ISupportInitialize.EndInit() { if (initializing > 0 && --initializing == 0) ShowValue(); }

        /// <summary>Shows or hides the small button at the right that opens <see cref="CreateDropDown"/>.</summary>
        protected void ShowDropDownButton(bool show)
        {
            if (show && dropDownButton == null)
            {
                dropDownButton = new Button { Text = "\u25BE", Dock = DockStyle.Right, Width = 16, FlatStyle = FlatStyle.Flat, Cursor = Cursors.Default, TabStop = false };
                dropDownButton.FlatAppearance.BorderSize = 0;
                dropDownButton.Click += (s, e) => OpenDropDown();
                Controls.Add(dropDownButton);
            }
            if (dropDownButton != null) dropDownButton.Visible = show;
        }

        protected virtual Control CreateDropDown() => null;

        protected void OpenDropDown()
        {
            Control content = CreateDropDown();
            if (content == null) return;
            var drop = new ToolStripDropDown { Padding = Padding.Empty };
            drop.Items.Add(new ToolStripControlHost(content) { Margin = Padding.Empty, AutoSize = false, Size = content.Size });
            drop.Closed += (s, e) => drop.Dispose();
            drop.Show(this, 0, Height);
            content.Focus();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if ((e.Alt && e.KeyCode == Keys.Down) || e.KeyCode == Keys.F4) { OpenDropDown(); e.Handled = true; }
            base.OnKeyDown(e);
        }

        protected void CloseDropDown(Control content) => (content.Parent as ToolStripDropDown)?.Close();
    }

    public class C1NumericEdit : C1TextBox
    {
        private DropDownControlButtonFlags visibleButtons;

        public C1NumericEdit() { DataType = typeof(double); Value = 0d; }

        public DropDownCalculator Calculator { get; } = new DropDownCalculator();
        public NumericInputKeyFlags NumericInputKeys { get; set; }

        public DropDownControlButtonFlags VisibleButtons
        {
            get => visibleButtons;
            set { visibleButtons = value; ShowDropDownButton((value & DropDownControlButtonFlags.DropDown) != 0); }
        }

        /// <summary>Only digits, signs, separators, percent, exponent and the currency symbol are typed.</summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            NumberFormatInfo n = CultureInfo.NumberFormat;
            string allowed = "+-%eE() " + n.NumberDecimalSeparator + n.NumberGroupSeparator + n.CurrencySymbol + n.PercentSymbol;
            if (!char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar) && allowed.IndexOf(e.KeyChar) < 0) e.Handled = true;
            base.OnKeyPress(e);
        }

        /// <summary>With the up/down buttons shown, the arrow keys and the mouse wheel step the value by one.</summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (!e.Alt && (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down)) { e.Handled = Step(e.KeyCode == Keys.Up ? 1 : -1); if (e.Handled) return; }
            base.OnKeyDown(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            Step(Math.Sign(e.Delta));
            base.OnMouseWheel(e);
        }

        private bool Step(int by)
        {
            if ((visibleButtons & DropDownControlButtonFlags.UpDown) == 0) return false;
            Value = (ValueIsDbNull ? 0d : Convert.ToDouble(Value)) + by;
            SelectionStart = Text.Length;
            return true;
        }

        /// <summary>The calculator: an arithmetic expression, worked out on Enter into the value.</summary>
        protected override Control CreateDropDown()
        {
            var box = new TextBox { Width = Math.Max(Width, 120), BackColor = Calculator.BackColor, Text = ValueIsDbNull ? "" : Convert.ToString(Value, CultureInfo.InvariantCulture) };
            box.KeyDown += (s, e) =>
            {
                if (e.KeyCode != Keys.Enter) return;
                try { using (var table = new DataTable()) Value = table.Compute(box.Text, ""); CloseDropDown(box); }
                catch (Exception ex) when (ex is EvaluateException || ex is SyntaxErrorException || ex is InvalidCastException) { box.SelectAll(); }
                e.SuppressKeyPress = true;
            };
            return box;
        }
    }

    public class C1DateEdit : C1TextBox
    {
        public C1DateEdit() { DataType = typeof(DateTime); ShowDropDownButton(true); }

        /// <summary>Settings of the drop-down calendar; each drop-down shows a new calendar with its colors.</summary>
        public MonthCalendar Calendar { get; } = new MonthCalendar();

        protected override Control CreateDropDown()
        {
            var calendar = new MonthCalendar { MaxSelectionCount = 1, TitleBackColor = Calendar.TitleBackColor };
            if (!ValueIsDbNull) calendar.SetDate((DateTime)Value);
            calendar.DateSelected += OnDateSelected;
            return calendar;
        }

        private void OnDateSelected(object sender, DateRangeEventArgs e)
        {
            Value = e.Start;
            CloseDropDown((Control)sender);
        }
    }
}
