// Stand-in for DevComponents DotNetBar written for this project (not the real product).
// Forms and controls, each a plain Windows Forms control plus the appearance properties the
// designers set (kept, not drawn).
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class Office2007Form : Form
    {
        public bool EnableGlass { get; set; } = true;
    }

    public class PanelEx : Panel
    {
        public Color CanvasColor { get; set; } = SystemColors.Control;
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public PanelStyle Style { get; } = new PanelStyle();
    }

    public class LabelX : Label
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
    }

    public class ButtonX : Button
    {
        public ButtonX() { TextImageRelation = TextImageRelation.ImageBeforeText; }
        public eButtonColor ColorTable { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }

    public class ExpandableSplitter : Splitter
    {
        /// <summary>
        /// ExpandableControl is only stored: this stub, a plain Splitter, never collapses or
        /// expands it, whereas DotNetBar's ExpandableSplitter does so when clicked.
        /// </summary>
        public Control ExpandableControl { get; set; }
        public eSplitterStyle Style { get; set; }
        public Color BackColor2 { get; set; }
        public eColorSchemePart BackColorSchemePart { get; set; }
        public eColorSchemePart BackColor2SchemePart { get; set; }
        public Color ExpandFillColor { get; set; }
        public eColorSchemePart ExpandFillColorSchemePart { get; set; }
        public Color ExpandLineColor { get; set; }
        public eColorSchemePart ExpandLineColorSchemePart { get; set; }
        public Color GripDarkColor { get; set; }
        public eColorSchemePart GripDarkColorSchemePart { get; set; }
        public Color GripLightColor { get; set; }
        public eColorSchemePart GripLightColorSchemePart { get; set; }
        public Color HotBackColor { get; set; }
        public eColorSchemePart HotBackColorSchemePart { get; set; }
        public Color HotBackColor2 { get; set; }
        public eColorSchemePart HotBackColor2SchemePart { get; set; }
        public Color HotExpandFillColor { get; set; }
        public eColorSchemePart HotExpandFillColorSchemePart { get; set; }
        public Color HotExpandLineColor { get; set; }
        public eColorSchemePart HotExpandLineColorSchemePart { get; set; }
        public Color HotGripDarkColor { get; set; }
        public eColorSchemePart HotGripDarkColorSchemePart { get; set; }
        public Color HotGripLightColor { get; set; }
        public eColorSchemePart HotGripLightColorSchemePart { get; set; }
    }

    /// <summary>One tab of a TabControl; its header is a button, AttachedControl the page shown.</summary>
    public class TabItem : BaseItem
    {
        internal TabControl TabOwner;
        public TabItem() { }
        public TabItem(IContainer container) { container?.Add(this); }
        public Control AttachedControl { get; set; }

        internal override Control CreateView()
        {
            var b = new Button { AutoSize = true, Margin = new Padding(1, 1, 1, 0), FlatStyle = FlatStyle.Flat };
            b.Click += (s, e) => { if (TabOwner != null) TabOwner.SelectedTab = this; RaiseClick(); };
            return b;
        }
    }

    public class TabsCollection : Collection<TabItem>
    {
        private readonly TabControl owner;
        internal TabsCollection(TabControl owner) { this.owner = owner; }
        protected override void InsertItem(int index, TabItem item) { base.InsertItem(index, item); owner.TabAdded(item); }
        protected override void SetItem(int index, TabItem item) { owner.TabRemoved(this[index]); base.SetItem(index, item); owner.TabAdded(item); }
        protected override void RemoveItem(int index) { var t = this[index]; base.RemoveItem(index); owner.TabRemoved(t); }
        protected override void ClearItems() { var all = new TabItem[Count]; CopyTo(all, 0); base.ClearItems(); foreach (var t in all) owner.TabRemoved(t); }
    }

    /// <summary>A strip of tab headers on top; choosing a tab shows its TabControlPanel and hides the others.</summary>
    public class TabControl : Control, ISupportInitialize
    {
        private readonly FlowLayoutPanel strip = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 25, WrapContents = false };
        private int selectedIndex = -1;

        public TabControl()
        {
            Tabs = new TabsCollection(this);
            Controls.Add(strip);
        }

        public TabsCollection Tabs { get; }
        /// <summary>
        /// Stored only. Tabs cannot be dragged into a new order in this stub, unlike DotNetBar,
        /// where this flag enables that.
        /// </summary>
        public bool CanReorderTabs { get; set; }
        public Font SelectedTabFont { get; set; }
        public eTabStripStyle Style { get; set; }
        public eTabLayoutType TabLayoutType { get; set; }

        public int SelectedTabIndex
        {
            get => selectedIndex;
            set { selectedIndex = value; ShowSelected(); }
        }

        public TabItem SelectedTab
        {
            get => selectedIndex >= 0 && selectedIndex < Tabs.Count ? Tabs[selectedIndex] : null;
            set { SelectedTabIndex = Tabs.IndexOf(value); }
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { ShowSelected(); }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // the header strip must dock first so the pages fill the rest
            if (e.Control != strip) strip.SendToBack();
        }

        internal void TabAdded(TabItem tab)
        {
            tab.TabOwner = this;
            strip.Controls.Add(tab.View);
            if (selectedIndex < 0) selectedIndex = 0;
            ShowSelected();
        }

        internal void TabRemoved(TabItem tab)
        {
            tab.TabOwner = null;
            strip.Controls.Remove(tab.View);
            ShowSelected();
        }

        private void ShowSelected()
        {
            TabItem sel = SelectedTab;
            foreach (TabItem t in Tabs)
            {
                bool on = t == sel;
                if (t.AttachedControl != null) t.AttachedControl.Visible = on;
                t.View.Font = on ? (SelectedTabFont ?? new Font(Font, FontStyle.Bold)) : Font;
                t.View.BackColor = on ? SystemColors.Window : SystemColors.Control;
            }
            sel?.AttachedControl?.BringToFront();
        }
    }

    public class TabControlPanel : Panel
    {
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public PanelStyle Style { get; } = new PanelStyle();
        public TabItem TabItem { get; set; }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public class TextBoxX : TextBox
    {
        public ElementStyle Border { get; } = new ElementStyle();
    }

    /// <summary>A CheckBox; with CheckBoxStyle RadioButton it behaves as a radio button among the
    /// CheckBoxX radio buttons of the same parent (checking one unchecks the others, each raising CheckedChanged).</summary>
    public class CheckBoxX : CheckBox
    {
        private eCheckBoxStyle style;

        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public object CheckValue { get; set; }

        public eCheckBoxStyle CheckBoxStyle
        {
            get => style;
            set { style = value; AutoCheck = value != eCheckBoxStyle.RadioButton; Invalidate(); }
        }

        private bool IsRadio => style == eCheckBoxStyle.RadioButton;

        protected override void OnClick(EventArgs e)
        {
            if (IsRadio && !Checked) Checked = true;
            base.OnClick(e);
        }

        protected override void OnCheckedChanged(EventArgs e)
        {
            if (IsRadio && Checked && Parent != null)
            {
                foreach (Control c in Parent.Controls)
                    if (c != this && c is CheckBoxX other && other.IsRadio && other.Checked)
                        other.Checked = false;
            }
            base.OnCheckedChanged(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!IsRadio) return;
            // draw a round glyph over the square one
            int s = 13, y = (Height - s) / 2;
            using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, 0, y - 1, s + 3, s + 2);
            ControlPaint.DrawRadioButton(e.Graphics, new Rectangle(1, y, s, s),
                (Checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive));
        }
    }

    public class ProgressBarX : ProgressBar
    {
        private eProgressItemType type;
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public Color ChunkColor { get; set; }
        public Color ChunkColor2 { get; set; }
        public eProgressItemType ProgressType
        {
            get => type;
            set { type = value; Style = value == eProgressItemType.Marquee ? ProgressBarStyle.Marquee : ProgressBarStyle.Blocks; }
        }
    }

    public class RichTextBoxEx : RichTextBox
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
    }

    public class DataGridViewX : DataGridView
    {
    }

    /// <summary>Shows its markup text (&lt;b&gt;, &lt;i&gt;, &lt;font size="+n" color=".."&gt;) as plain text in that size and style.</summary>
    public class ReflectionLabel : Control
    {
        public ReflectionLabel()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }

        /// <summary>
        /// Draws only the text, without the reflection that DotNetBar's ReflectionLabel paints
        /// beneath it. Any color in the markup is ignored and ForeColor is used.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            string markup = Text ?? "";
            string plain = Regex.Replace(markup, "<[^>]*>", "");
            float size = Font.Size;
            Match m = Regex.Match(markup, "size=\"\\+(\\d+)\"");
            if (m.Success) size += float.Parse(m.Groups[1].Value);
            FontStyle fs = FontStyle.Regular;
            if (markup.Contains("<b>")) fs |= FontStyle.Bold;
            if (markup.Contains("<i>")) fs |= FontStyle.Italic;
            using (var f = new Font(Font.FontFamily, size, fs))
                TextRenderer.DrawText(e.Graphics, plain, f, ClientRectangle, ForeColor,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.WordBreak);
        }
    }
}
