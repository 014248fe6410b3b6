// Stand-in for DevComponents DotNetBar written for this project (not the real product).
// Items and the controls that host them (ItemPanel, Bar, RibbonBar, ItemContainer). Each item is
// shown as a real Windows Forms control (its view); hosts lay their visible items out in a column
// (ItemPanel with vertical LayoutOrientation) or in a row (Bar, RibbonBar, ItemContainer).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    internal interface IItemHost
    {
        Control HostControl { get; }
        bool Vertical { get; }
        void ItemClicked(BaseItem item);
    }

    /// <summary>Base of every item: a component shown through a Windows Forms control.</summary>
    public abstract class BaseItem : Component
    {
        private Control view;
        private string name = "", text = "";
        private bool visible = true, enabled = true;
        internal IItemHost Host;

        public event EventHandler Click;

        internal abstract Control CreateView();

        internal Control View
        {
            get
            {
                if (view == null)
                {
                    view = CreateView();
                    view.Name = name;
                    view.Text = ViewText;
                    view.Visible = visible;
                    view.Enabled = enabled;
                }
                return view;
            }
        }

        /// <summary>Text given to the view control (some items show their text elsewhere).</summary>
        internal virtual string ViewText => text;

        public string Name
        {
            get => name;
            set { name = value ?? ""; if (view != null) view.Name = name; }
        }

        public virtual string Text
        {
            get => text;
            set { text = value ?? ""; if (view != null) view.Text = ViewText; Relayout(); }
        }

        public object Tag { get; set; }

        public bool Visible
        {
            get => visible;
            set { visible = value; if (view != null) view.Visible = value; Relayout(); }
        }

        public bool Enabled
        {
            get => enabled;
            set { enabled = value; if (view != null) view.Enabled = value; }
        }

        /// <summary>Fixed width / height (0: as the content needs).</summary>
        public int Width { get; set; }
        public int Height { get; set; }
        public eItemAlignment ItemAlignment { get; set; }
        /// <summary>In a row, takes the width left over.</summary>
        public bool Stretch { get; set; }

        /// <summary>Raises Click (and the hosting ItemPanel's ItemClick) as if the item were clicked.</summary>
        public void RaiseClick()
        {
            Click?.Invoke(this, EventArgs.Empty);
            Host?.ItemClicked(this);
        }

        internal void Relayout()
        {
            if (Host == null) return;
            Host.HostControl.PerformLayout();
            (Host as BaseItem)?.Relayout();
        }

        internal virtual Size GetPreferredSize()
        {
            Size s = ContentSize();
            return new Size(Width > 0 ? Width : s.Width, Height > 0 ? Height : s.Height);
        }

        internal virtual Size ContentSize()
        {
            if (text.Length == 0) return new Size(8, 6); // an empty label is a spacer
            Size t = TextRenderer.MeasureText(text, View.Font);
            return new Size(t.Width + 8, t.Height + 4);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && view != null) view.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The Items / SubItems collection of a host.</summary>
    public class SubItemsCollection : Collection<BaseItem>
    {
        private readonly IItemHost host;
        internal SubItemsCollection(IItemHost host) { this.host = host; }

        public void AddRange(BaseItem[] items) { foreach (BaseItem i in items) Add(i); }

        protected override void InsertItem(int index, BaseItem item)
        {
            base.InsertItem(index, item);
            item.Host = host;
            Control c = host.HostControl;
            c.Controls.Add(item.View);
            c.Controls.SetChildIndex(item.View, index);
            c.PerformLayout();
        }

        protected override void SetItem(int index, BaseItem item) { RemoveItem(index); InsertItem(index, item); }

        protected override void RemoveItem(int index)
        {
            BaseItem item = this[index];
            base.RemoveItem(index);
            Detach(item);
            host.HostControl.PerformLayout();
        }

        protected override void ClearItems()
        {
            var all = new List<BaseItem>(this);
            base.ClearItems();
            foreach (BaseItem i in all) Detach(i);
            host.HostControl.PerformLayout();
        }

        private void Detach(BaseItem item)
        {
            item.Host = null;
            host.HostControl.Controls.Remove(item.View);
        }
    }

    /// <summary>Places the visible items of a host in a column or in a row.</summary>
    internal static class ItemLayout
    {
        internal const int Spacing = 2;

        internal static Size RowSize(IList<BaseItem> items, int spacing)
        {
            int w = 0, h = 0, n = 0;
            foreach (BaseItem i in items)
            {
                if (!i.Visible) continue;
                Size s = i.GetPreferredSize();
                w += s.Width; h = Math.Max(h, s.Height); n++;
            }
            return new Size(w + Math.Max(0, n - 1) * spacing, h);
        }

        internal static int Column(IList<BaseItem> items, Rectangle area, int spacing)
        {
            int y = area.Top;
            foreach (BaseItem i in items)
            {
                if (!i.Visible) continue;
                int h = i.GetPreferredSize().Height;
                i.View.SetBounds(area.Left, y, area.Width, h);
                y += h + spacing;
            }
            return y - area.Top;
        }

        /// <summary>Items that do not fit in one row continue on the next lines.</summary>
        internal static void Wrapped(IList<BaseItem> items, Rectangle area, int spacing)
        {
            int x = area.Left, y = area.Top, lineHeight = 0;
            foreach (BaseItem i in items)
            {
                if (!i.Visible) continue;
                Size s = i.GetPreferredSize();
                if (x > area.Left && x + s.Width > area.Right) { x = area.Left; y += lineHeight + spacing; lineHeight = 0; }
                i.View.SetBounds(x, y, s.Width, s.Height);
                x += s.Width + spacing;
                lineHeight = Math.Max(lineHeight, s.Height);
            }
        }

        internal static void Row(IList<BaseItem> items, Rectangle area, int spacing, eHorizontalItemsAlignment align)
        {
            var near = new List<BaseItem>(); var far = new List<BaseItem>();
            var sizes = new Dictionary<BaseItem, Size>();
            int total = 0, stretch = 0;
            foreach (BaseItem i in items)
            {
                if (!i.Visible) continue;
                Size s = i.GetPreferredSize();
                sizes[i] = s;
                total += s.Width + spacing;
                if (i.Stretch) stretch++;
                (i.ItemAlignment == eItemAlignment.Far ? far : near).Add(i);
            }
            total = Math.Max(0, total - spacing);
            int extra = Math.Max(0, area.Width - total);
            int x = area.Left;
            if (stretch == 0 && align == eHorizontalItemsAlignment.Center) x += extra / 2;
            if (stretch == 0 && align == eHorizontalItemsAlignment.Right) x += extra;
            foreach (BaseItem i in near)
            {
                Size s = sizes[i];
                int w = s.Width + (i.Stretch ? extra / stretch : 0);
                i.View.SetBounds(x, area.Top + Math.Max(0, (area.Height - s.Height) / 2), w, Math.Min(s.Height, Math.Max(area.Height, 1)));
                x += w + spacing;
            }
            int r = area.Right;
            for (int k = far.Count - 1; k >= 0; k--)
            {
                BaseItem i = far[k]; Size s = sizes[i];
                int w = s.Width + (i.Stretch ? extra / stretch : 0);
                r -= w;
                i.View.SetBounds(Math.Max(r, x), area.Top + Math.Max(0, (area.Height - s.Height) / 2), w, Math.Min(s.Height, Math.Max(area.Height, 1)));
                r -= spacing;
            }
        }
    }

    public class LabelItem : BaseItem
    {
        /// <summary>
        /// BorderType is only stored and no border is drawn around the label, while the library's
        /// LabelItem draws the border that this setting selects.
        /// </summary>
        public eBorderType BorderType { get; set; }
        public Font Font { get => View.Font; set => View.Font = value; }
        public Color BackColor { get => View.BackColor; set => View.BackColor = value; }
        public Color ForeColor { get => View.ForeColor; set => View.ForeColor = value; }

        internal override Control CreateView() =>
            new Label { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft, UseMnemonic = false };
    }

    public class ButtonItem : BaseItem
    {
        public eButtonStyle ButtonStyle { get; set; }
        public Image Image { get => ((Button)View).Image; set { ((Button)View).Image = value; Relayout(); } }
        public eButtonImageListSelection ImageListSizeSelection { get; set; }
        public int ImagePaddingHorizontal { get; set; }
        public int SubItemsExpandWidth { get; set; }
        /// <summary>
        /// Symbol is only kept, so no symbol icon is drawn on the button, unlike the library's
        /// ButtonItem, which draws the chosen symbol as its image.
        /// </summary>
        public string Symbol { get; set; }

        internal override Control CreateView()
        {
            var b = new Button { TextImageRelation = TextImageRelation.ImageBeforeText, UseMnemonic = false };
            b.Click += (s, e) => RaiseClick();
            return b;
        }

        /// <summary>Shown in a vertical ItemPanel, a button looks like a list entry.</summary>
        internal void SetListLook(bool list)
        {
            var b = (Button)View;
            b.FlatStyle = list ? FlatStyle.Flat : FlatStyle.Standard;
            b.FlatAppearance.BorderSize = list ? 0 : 1;
            b.TextAlign = list ? ContentAlignment.MiddleLeft : ContentAlignment.MiddleCenter;
            b.TextImageRelation = list ? TextImageRelation.Overlay : TextImageRelation.ImageBeforeText;
        }

        internal void SetSelectedLook(bool selected)
        {
            View.BackColor = selected ? SystemColors.Highlight : SystemColors.Control;
            View.ForeColor = selected ? SystemColors.HighlightText : SystemColors.ControlText;
        }

        internal override Size ContentSize()
        {
            Size t = TextRenderer.MeasureText(Text.Length == 0 ? " " : Text, View.Font);
            Image img = Image;
            int w = t.Width + 16 + (img != null ? img.Width + 4 : 0);
            int h = Math.Max(t.Height + 10, img != null ? img.Height + 8 : 0);
            return new Size(w, Math.Max(h, 23));
        }
    }

    /// <summary>A TextBox; Text and ControlText are the text typed in it, TextBox the control itself.</summary>
    public class TextBoxItem : BaseItem
    {
        public event KeyEventHandler KeyUp;

        public TextBox TextBox => (TextBox)View;
        public string ControlText { get => TextBox.Text; set => TextBox.Text = value; }
        public override string Text { get => TextBox.Text; set => TextBox.Text = value; }
        public string Caption { get; set; }
        public int TextBoxWidth { get; set; } = 100;
        public char PasswordChar { get => TextBox.PasswordChar; set => TextBox.PasswordChar = value; }
        /// <summary>
        /// WatermarkText and WatermarkColor are only stored here, so an empty box shows no
        /// watermark, whereas the library's TextBoxItem shows this text while the box is empty.
        /// </summary>
        public string WatermarkText { get; set; }
        public Color WatermarkColor { get; set; }

        internal override string ViewText => "";

        internal override Control CreateView()
        {
            var t = new TextBox();
            t.KeyUp += (s, e) => KeyUp?.Invoke(this, e);
            return t;
        }

        internal override Size ContentSize() => new Size(TextBoxWidth, TextBox.PreferredHeight);
    }

    /// <summary>
    /// The arguments carry nothing in this stub; the library's CheckBoxChangeEventArgs also says
    /// what caused the change.
    /// </summary>
    public class CheckBoxChangeEventArgs : EventArgs
    {
    }

    public delegate void CheckBoxChangeEventHandler(object sender, CheckBoxChangeEventArgs e);

    public class CheckBoxItem : BaseItem
    {
        public event CheckBoxChangeEventHandler CheckedChanged;

        private CheckBox Box => (CheckBox)View;
        public bool Checked { get => Box.Checked; set => Box.Checked = value; }
        public CheckState CheckState { get => Box.CheckState; set => Box.CheckState = value; }

        internal override Control CreateView()
        {
            var c = new CheckBox { UseMnemonic = false };
            c.CheckedChanged += (s, e) => CheckedChanged?.Invoke(this, new CheckBoxChangeEventArgs());
            return c;
        }

        internal override Size ContentSize()
        {
            Size t = TextRenderer.MeasureText(Text.Length == 0 ? " " : Text, View.Font);
            return new Size(t.Width + 24, Math.Max(t.Height + 8, 22));
        }
    }

    /// <summary>A drop-down list (ComboBoxEx) with a caption shown on its left when AlwaysShowCaption is set.</summary>
    public class ComboBoxItem : BaseItem
    {
        private readonly Label caption = new Label { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft, Dock = DockStyle.Left };
        private readonly ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Fill };
        private bool alwaysShowCaption;

        public event EventHandler SelectedIndexChanged;

        public ComboBoxItem() { combo.SelectedIndexChanged += (s, e) => SelectedIndexChanged?.Invoke(this, e); }

        /// <summary>
        /// Gives a plain Windows Forms ComboBox, not the library's ComboBoxEx type, so members that
        /// only ComboBoxEx has are not reachable through this property.
        /// </summary>
        public ComboBox ComboBoxEx => combo;
        public object SelectedItem { get => combo.SelectedItem; set => combo.SelectedItem = value; }
        public int DropDownHeight { get => combo.DropDownHeight; set => combo.DropDownHeight = value; }
        public int ItemHeight { get => combo.ItemHeight; set => combo.ItemHeight = value; }
        public string Caption { get => caption.Text; set { caption.Text = value; Arrange(); } }
        public bool AlwaysShowCaption { get => alwaysShowCaption; set { alwaysShowCaption = value; Arrange(); } }

        internal override string ViewText => "";

        internal override Control CreateView()
        {
            var p = new Panel();
            p.Controls.Add(combo);
            p.Controls.Add(caption);
            return p;
        }

        private void Arrange()
        {
            caption.Visible = alwaysShowCaption && !string.IsNullOrEmpty(caption.Text);
            caption.Width = TextRenderer.MeasureText(caption.Text + "  ", View.Font).Width;
            Relayout();
        }

        internal override Size ContentSize() =>
            new Size((caption.Visible ? caption.Width : 0) + 150, combo.PreferredHeight + 4);
    }

    /// <summary>A label (LabelWidth wide, showing Text) followed by a TrackBar (Width wide).</summary>
    public class SliderItem : BaseItem
    {
        private readonly Label label = new Label { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft, Dock = DockStyle.Left, Width = 100, UseMnemonic = false };
        private readonly TrackBar bar = new TrackBar { AutoSize = false, TickStyle = TickStyle.None, Dock = DockStyle.Fill, Height = 22 };

        public event EventHandler ValueChanged;

        public SliderItem()
        {
            bar.Minimum = 0; bar.Maximum = 100;
            bar.ValueChanged += (s, e) => ValueChanged?.Invoke(this, e);
        }

        public int Minimum { get => bar.Minimum; set { if (value > bar.Maximum) bar.Maximum = value; bar.Minimum = value; } }
        public int Maximum { get => bar.Maximum; set { if (value < bar.Minimum) bar.Minimum = value; bar.Maximum = value; } }
        public int Value { get => bar.Value; set => bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value)); }
        public int LabelWidth { get => label.Width; set { label.Width = value; Relayout(); } }
        /// <summary>
        /// Tooltip is only stored and no tooltip appears over the slider, unlike the library, which
        /// shows an item's tooltip on mouse hover.
        /// </summary>
        public string Tooltip { get; set; }

        internal override string ViewText => "";
        public override string Text { get => label.Text; set => label.Text = value; }

        internal override Control CreateView()
        {
            var p = new Panel();
            p.Controls.Add(bar);
            p.Controls.Add(label);
            return p;
        }

        internal override Size GetPreferredSize() => new Size(label.Width + (Width > 0 ? Width : 120), 24);
    }

    /// <summary>A small marquee progress bar that moves while IsRunning.</summary>
    public class CircularProgressItem : BaseItem
    {
        public bool IsRunning
        {
            get => ((ProgressBar)View).MarqueeAnimationSpeed > 0;
            set => ((ProgressBar)View).MarqueeAnimationSpeed = value ? 50 : 0;
        }

        internal override string ViewText => "";

        /// <summary>
        /// The item is drawn as a flat marquee bar rather than as the library's spinning circle;
        /// only IsRunning, through MarqueeAnimationSpeed, changes what it shows.
        /// </summary>
        internal override Control CreateView() =>
            new ProgressBar { Style = ProgressBarStyle.Marquee, MarqueeAnimationSpeed = 0 };

        internal override Size ContentSize() => new Size(60, 16);
    }

    /// <summary>Lays its SubItems out in a row; hiding it hides the whole row.</summary>
    public class ItemContainer : BaseItem, IItemHost
    {
        public ItemContainer() { SubItems = new SubItemsCollection(this); }

        public SubItemsCollection SubItems { get; }
        public eHorizontalItemsAlignment HorizontalItemAlignment { get; set; }
        /// <summary>
        /// Both styles are only kept, and the panel is neither painted nor given a title from them,
        /// unlike the library's ItemContainer, which draws its background and title by these
        /// styles.
        /// </summary>
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();

        internal override string ViewText => "";

        internal override Control CreateView()
        {
            var p = new Panel();
            p.Layout += (s, e) => ItemLayout.Row(SubItems, p.ClientRectangle, ItemLayout.Spacing, HorizontalItemAlignment);
            return p;
        }

        internal override Size ContentSize()
        {
            Size s = ItemLayout.RowSize(SubItems, ItemLayout.Spacing);
            return new Size(s.Width, Math.Max(s.Height, 4));
        }

        Control IItemHost.HostControl => View;
        bool IItemHost.Vertical => false;
        void IItemHost.ItemClicked(BaseItem item) => Host?.ItemClicked(item);
    }

    /// <summary>A panel of items (a column with LayoutOrientation Vertical, else a row).
    /// AddItem adds a clickable entry; ItemClick is raised with the clicked item as sender.</summary>
    public class ItemPanel : Panel, IItemHost
    {
        private eOrientation orientation;

        public event EventHandler ItemClick;

        public ItemPanel() { Items = new SubItemsCollection(this); }

        public SubItemsCollection Items { get; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public int ItemSpacing { get; set; } = ItemLayout.Spacing;
        public eDotNetBarStyle Style { get; set; }

        public eOrientation LayoutOrientation
        {
            get => orientation;
            set { orientation = value; foreach (BaseItem i in Items) (i as ButtonItem)?.SetListLook(value == eOrientation.Vertical); PerformLayout(); }
        }

        public BaseItem AddItem(string text)
        {
            var item = new ButtonItem { Text = text };
            Items.Add(item);
            return item;
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            foreach (BaseItem i in Items)
                if (i.View == e.Control) (i as ButtonItem)?.SetListLook(orientation == eOrientation.Vertical);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle area = ClientRectangle;
            area.Inflate(-2, -2);
            if (orientation == eOrientation.Vertical)
            {
                if (AutoScroll) area.Offset(AutoScrollPosition);
                int h = ItemLayout.Column(Items, area, ItemSpacing);
                if (AutoScroll) AutoScrollMinSize = new Size(0, h + 4);
            }
            else
                ItemLayout.Row(Items, area, ItemSpacing, eHorizontalItemsAlignment.Left);
        }

        public override void Refresh() { PerformLayout(); base.Refresh(); }

        Control IItemHost.HostControl => this;
        bool IItemHost.Vertical => orientation == eOrientation.Vertical;

        void IItemHost.ItemClicked(BaseItem item)
        {
            foreach (BaseItem i in Items)
                if (i is ButtonItem b && orientation == eOrientation.Vertical) b.SetSelectedLook(b == item);
            ItemClick?.Invoke(item, EventArgs.Empty);
        }
    }

    /// <summary>A tool or status bar: its Items in a row (items with ItemAlignment Far on the right).</summary>
    public class Bar : Control, IItemHost, ISupportInitialize
    {
        public Bar() { Items = new SubItemsCollection(this); }

        public SubItemsCollection Items { get; }
        public eBarType BarType { get; set; }
        /// <summary>
        /// BarType, DockSide, Stretch and Style are only kept; this Bar's look and place do not
        /// change with them, unlike the library's Bar, which draws and docks itself by them.
        /// </summary>
        public eDockSide DockSide { get; set; }
        public bool Stretch { get; set; }
        public eDotNetBarStyle Style { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle area = ClientRectangle;
            area.Inflate(-2, -1);
            ItemLayout.Row(Items, area, ItemLayout.Spacing, eHorizontalItemsAlignment.Left);
        }

        public override void Refresh() { PerformLayout(); base.Refresh(); }
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { PerformLayout(); }

        Control IItemHost.HostControl => this;
        bool IItemHost.Vertical => false;
        void IItemHost.ItemClicked(BaseItem item) { }
    }

    /// <summary>A ribbon group shown as a plain row of its Items (wrapping onto more lines when they do not fit).</summary>
    public class RibbonBar : Control, IItemHost
    {
        public RibbonBar() { Items = new SubItemsCollection(this); }

        public SubItemsCollection Items { get; }
        /// <summary>
        /// With AutoOverflowEnabled the library's RibbonBar folds items that do not fit into an
        /// overflow button; here the flag is ignored and such items always wrap onto further lines.
        /// </summary>
        public bool AutoOverflowEnabled { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle BackgroundMouseOverStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyleMouseOver { get; } = new ElementStyle();
        /// <summary>
        /// TitleVisible and the title styles are only stored; no group title is drawn, while the
        /// library's RibbonBar shows its Text as a title under the items.
        /// </summary>
        public bool TitleVisible { get; set; } = true;
        public bool ContainerControlProcessDialogKey { get; set; }
        public eDotNetBarStyle Style { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            Rectangle area = ClientRectangle;
            area.Inflate(-2, 0);
            if (ItemLayout.RowSize(Items, ItemLayout.Spacing).Width > area.Width)
                ItemLayout.Wrapped(Items, area, ItemLayout.Spacing);
            else
                ItemLayout.Row(Items, area, ItemLayout.Spacing, eHorizontalItemsAlignment.Left);
        }

        public override void Refresh() { PerformLayout(); base.Refresh(); }

        Control IItemHost.HostControl => this;
        bool IItemHost.Vertical => false;
        void IItemHost.ItemClicked(BaseItem item) { }
    }
}
