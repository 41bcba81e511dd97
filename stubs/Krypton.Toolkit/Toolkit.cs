// Stand-in for Krypton.Toolkit (not served): each Krypton control is the Windows Forms control it dresses,
// with the Values, StateCommon and ButtonSpecs members that this suite sets. Palettes are kept, not drawn.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Krypton.Toolkit
{
    public enum PaletteMode { Global, Office2010Silver, Custom }
    public enum BasePaletteType { Custom }
    public enum PaletteRelativeEdgeAlign { Inherit, Near, Far }
    public enum PaletteButtonSpecStyle { Generic, ArrowLeft, ArrowRight, ArrowUp, ArrowDown }
    public enum PaletteButtonStyle { Inherit }
    public enum PaletteBackStyle { GridBackgroundList, ButtonCustom1 }
    public enum PaletteTextTrim { Inherit }
    public enum PaletteImageStyle { Inherit }
    public enum VisualOrientation { Top, Bottom, Left, Right }
    public enum DataGridViewStyle { List, Sheet }
    public enum LabelStyle { NormalControl, BoldControl, ToolTip }

    /// <summary>A text font or colour kept by a state; setting it applies it to the control.</summary>
    public class PaletteContentText
    {
        private readonly Action<Font> _apply;
        private Font _font;
        public PaletteContentText(Action<Font> apply) { _apply = apply; }
        public Font Font { get { return _font; } set { _font = value; if (value != null) _apply(value); } }
        public PaletteTextTrim Trim { get; set; }
        public PaletteImageStyle ImageStyle { get; set; }
    }

    public class PaletteContent
    {
        public PaletteContent(Action<Font> apply) { ShortText = new PaletteContentText(apply); }
        public PaletteContentText ShortText { get; private set; }
    }

    public class PaletteBack
    {
        private readonly Action<Color> _apply;
        private Color _color;
        public PaletteBack(Action<Color> apply) { _apply = apply; }
        public Color Color1 { get { return _color; } set { _color = value; _apply(value); } }
    }

    public class PaletteHeader
    {
        public PaletteHeader(Action<Font> apply) { Content = new PaletteContent(apply); }
        public PaletteContent Content { get; private set; }
    }

    /// <summary>The values a control shows; Text is the control's own text.</summary>
    public class LabelValues
    {
        private readonly Control _owner;
        public LabelValues(Control owner) { _owner = owner; }
        public string Text { get { return _owner.Text; } set { _owner.Text = value; } }
    }

    public class KryptonForm : Form { }

    public class KryptonPanel : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class KryptonLabel : Label
    {
        private LabelStyle _labelStyle;
        public KryptonLabel()
        {
            AutoSize = true;
            Values = new LabelValues(this);
            StateCommon = new PaletteContent(f => Font = f);
            StateNormal = new PaletteContent(f => Font = f);
        }
        public LabelValues Values { get; private set; }
        public PaletteContent StateCommon { get; private set; }
        public PaletteContent StateNormal { get; private set; }
        public LabelStyle LabelStyle
        {
            get { return _labelStyle; }
            set { _labelStyle = value; Font = new Font(Font, value == LabelStyle.BoldControl ? FontStyle.Bold : FontStyle.Regular); }
        }
    }

    public class KryptonButton : Button
    {
        public KryptonButton() { Values = new LabelValues(this); }
        public LabelValues Values { get; private set; }
    }

    public class KryptonCheckBox : CheckBox
    {
        public KryptonCheckBox() { Values = new LabelValues(this); }
        public LabelValues Values { get; private set; }
    }

    public class KryptonTextBox : TextBox { }
    public class KryptonComboBox : ComboBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }
    public class KryptonListBox : ListBox { }
    public class KryptonCheckedListBox : CheckedListBox { }
    public class KryptonDateTimePicker : DateTimePicker { }
    public class KryptonNumericUpDown : NumericUpDown { }
    public class KryptonSplitterPanel : Panel, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A split container whose Panel1 and Panel2 are panels filling the two sides.</summary>
    public class KryptonSplitContainer : SplitContainer
    {
        public KryptonSplitContainer()
        {
            Panel1 = new KryptonSplitterPanel { Dock = DockStyle.Fill };
            Panel2 = new KryptonSplitterPanel { Dock = DockStyle.Fill };
            base.Panel1.Controls.Add(Panel1);
            base.Panel2.Controls.Add(Panel2);
        }
        public new KryptonSplitterPanel Panel1 { get; private set; }
        public new KryptonSplitterPanel Panel2 { get; private set; }
    }

    public class KryptonDataGridView : DataGridView
    {
        public KryptonDataGridView() { StateCommon = new GridStates(this); GridStyles = new GridStyleSettings(); }
        public GridStates StateCommon { get; private set; }
        public GridStyleSettings GridStyles { get; private set; }

        public class GridStyleSettings
        {
            public DataGridViewStyle Style { get; set; }
        }

        public class GridStates
        {
            public GridStates(DataGridView grid) { Background = new PaletteBack(c => grid.BackgroundColor = c); }
            public PaletteBackStyle BackStyle { get; set; }
            public PaletteBack Background { get; private set; }
        }
    }

    /// <summary>A group box whose contents go in Panel; Values.Heading is its caption.</summary>
    public class KryptonGroupBox : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        public KryptonGroupBox()
        {
            Panel = new KryptonPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel);
            Values = new GroupValues(this);
            StateCommon = new GroupStates(this);
        }
        public KryptonPanel Panel { get; private set; }
        public GroupValues Values { get; private set; }
        public GroupStates StateCommon { get; private set; }

        public class GroupValues
        {
            private readonly Control _owner;
            public GroupValues(Control owner) { _owner = owner; }
            public string Heading { get { return _owner.Text; } set { _owner.Text = value; } }
        }

        public class GroupStates
        {
            public GroupStates(Control owner) { Back = new PaletteBack(c => owner.BackColor = c); }
            public PaletteBack Back { get; private set; }
        }
    }

    /// <summary>A button drawn in a header; Click is raised when it is pressed.</summary>
    public class ButtonSpec : Component
    {
        private PaletteRelativeEdgeAlign _edge = PaletteRelativeEdgeAlign.Far;
        internal Action Changed;
        public PaletteButtonSpecStyle Type { get; set; }
        public PaletteButtonStyle Style { get; set; }
        public LabelStyle ToolTipStyle { get; set; }
        public string UniqueName { get; set; }
        public PaletteRelativeEdgeAlign Edge { get { return _edge; } set { _edge = value; if (Changed != null) Changed(); } }
        public event EventHandler Click;
        internal void PerformClick() { if (Click != null) Click(this, EventArgs.Empty); }

        internal string Glyph()
        {
            switch (Type)
            {
                case PaletteButtonSpecStyle.ArrowLeft: return "<";
                case PaletteButtonSpecStyle.ArrowRight: return ">";
                case PaletteButtonSpecStyle.ArrowUp: return "^";
                case PaletteButtonSpecStyle.ArrowDown: return "v";
                default: return "";
            }
        }
    }

    public class ButtonSpecHeaderGroup : ButtonSpec { }

    public class ButtonSpecHeaderGroupCollection : Collection<ButtonSpecHeaderGroup>
    {
        private readonly KryptonHeaderGroup _owner;
        public ButtonSpecHeaderGroupCollection(KryptonHeaderGroup owner) { _owner = owner; }
        public void AddRange(ButtonSpecHeaderGroup[] specs) { foreach (ButtonSpecHeaderGroup spec in specs) Add(spec); }
        protected override void InsertItem(int index, ButtonSpecHeaderGroup item)
        {
            base.InsertItem(index, item);
            item.Changed = _owner.LayoutHeader;
            _owner.LayoutHeader();
        }
    }

    /// <summary>
    /// A panel with a header strip (heading and ButtonSpecs) on the HeaderPositionPrimary edge; contents go in Panel.
    /// </summary>
    public class KryptonHeaderGroup : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
        private const int HeaderThickness = 24;
        private readonly Panel _header = new Panel();
        private readonly Label _heading = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft, AutoEllipsis = true };
        private VisualOrientation _position = VisualOrientation.Top;

        public KryptonHeaderGroup()
        {
            Panel = new KryptonPanel { Dock = DockStyle.Fill };
            ButtonSpecs = new ButtonSpecHeaderGroupCollection(this);
            ValuesPrimary = new HeaderValues(_heading);
            StateCommon = new HeaderGroupStates(f => _heading.Font = f);
            _header.BackColor = SystemColors.ActiveCaption;
            _header.Controls.Add(_heading);
            Controls.Add(Panel);
            Controls.Add(_header);
            LayoutHeader();
        }

        public KryptonPanel Panel { get; private set; }
        public ButtonSpecHeaderGroupCollection ButtonSpecs { get; private set; }
        public HeaderValues ValuesPrimary { get; private set; }
        public HeaderGroupStates StateCommon { get; private set; }
        public bool HeaderVisibleSecondary { get; set; }
        public PaletteMode PaletteMode { get; set; }

        public VisualOrientation HeaderPositionPrimary
        {
            get { return _position; }
            set { _position = value; LayoutHeader(); }
        }

        /// <summary>The preferred height is the header's thickness, the size a collapsed group keeps.</summary>
        public override Size GetPreferredSize(Size proposedSize) { return new Size(HeaderThickness, HeaderThickness); }

        internal void LayoutHeader()
        {
            bool vertical = _position == VisualOrientation.Left || _position == VisualOrientation.Right;
            _header.Dock = _position == VisualOrientation.Top ? DockStyle.Top : _position == VisualOrientation.Bottom ? DockStyle.Bottom : _position == VisualOrientation.Left ? DockStyle.Left : DockStyle.Right;
            _header.Width = _header.Height = HeaderThickness;
            _heading.Visible = !vertical;
            for (int i = _header.Controls.Count - 1; i >= 0; i--)
            {
                if (_header.Controls[i] != _heading) _header.Controls.RemoveAt(i);
            }
            foreach (ButtonSpecHeaderGroup spec in ButtonSpecs)
            {
                ButtonSpecHeaderGroup current = spec;
                Button button = new Button { Text = spec.Glyph(), Width = HeaderThickness, Height = HeaderThickness, FlatStyle = FlatStyle.Flat };
                button.Dock = vertical ? DockStyle.Top : spec.Edge == PaletteRelativeEdgeAlign.Near ? DockStyle.Left : DockStyle.Right;
                button.Click += (s, e) => current.PerformClick();
                _header.Controls.Add(button);
            }
        }

        public class HeaderValues
        {
            private readonly Label _heading;
            public HeaderValues(Label heading) { _heading = heading; }
            public string Heading { get { return _heading.Text; } set { _heading.Text = value; } }
            public Image Image { get { return _heading.Image; } set { _heading.Image = value; } }
        }

        public class HeaderGroupStates
        {
            public HeaderGroupStates(Action<Font> apply) { HeaderPrimary = new PaletteHeader(apply); }
            public PaletteHeader HeaderPrimary { get; private set; }
        }
    }

    /// <summary>Palette settings of a form; kept, as the stand-in draws with the system colours.</summary>
    public class KryptonCustomPaletteBase : Component
    {
        public KryptonCustomPaletteBase(IContainer container) { if (container != null) container.Add(this); }
        public Font BaseFont { get; set; }
        public float BaseFontSize { get; set; }
        public BasePaletteType BasePaletteType { get; set; }
        public string ThemeName { get; set; }
        public bool UseKryptonFileDialogs { get; set; }
    }

    public class KryptonManager : Component
    {
        public KryptonManager(IContainer container) { if (container != null) container.Add(this); }
        public KryptonCustomPaletteBase GlobalPalette { get; set; }
        public PaletteMode GlobalPaletteMode { get; set; }
    }
}
