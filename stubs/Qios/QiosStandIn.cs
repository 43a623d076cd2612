// Stand-in for the Qios DevSuite ribbon controls (Qios.DevSuite.Components, a commercial library
// that can't be had). Only the members CamMod's frmMain (003_SyvoVel) uses are here. The ribbon is
// shown with plain WinForms controls: QRibbon is a TabControl, a page a TabPage, panels are group
// boxes, groups flow panels, texts labels, an item a button. A click on an item raises
// ItemActivated; Checked (shown as a pressed button), Enabled, Visible, Title and ToolTipText work.
// The look settings (Configuration, ColorScheme, tool tip and tab strip settings, shapes) are kept
// as values only, except the direction (Down stacks the items) and the colour CompositeText.Current.
// Option buttons hosted in one group exclude each other; a page wider than the window scrolls.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Qios.DevSuite.Components
{
    public enum QTristateBool { False = 0, True = 1, Undefined = 2 }
    public enum QPartAlignment { Near, Center, Far }
    public enum QPartDirection { Horizontal, Down }
    public enum QCompositeItemLayout { Default, IconBesideCaption, CaptionAtBottom }
    public enum QCompositeMenuItemContentType { Default, CheckBox }
    public enum QBaseShapeType { Rectangle, InPushPinTool }

    public class QShape
    {
        public QShape(QBaseShapeType shapeType) { ShapeType = shapeType; }
        public QBaseShapeType ShapeType { get; private set; }
    }

    public struct QPadding
    {
        public QPadding(int top, int left, int bottom, int right) { Top = top; Left = left; Bottom = bottom; Right = right; }
        public int Top, Left, Bottom, Right;
    }

    public class QCompositeEventArgs : EventArgs
    {
        public QCompositeEventArgs(object item) { Item = item; }
        public object Item { get; private set; }
    }

    public delegate void QCompositeEventHandler(object sender, QCompositeEventArgs e);

    /// <summary>One class for every configuration level the designer sets; only Direction acts.</summary>
    public class QPartConfiguration
    {
        private readonly Action m_Changed;
        private QPartDirection m_Direction;
        private QPartConfiguration m_Caption, m_ShowDialog, m_Collapsed, m_Icon, m_ItemArea, m_Appearance;
        internal QPartConfiguration(Action changed) { m_Changed = changed; }

        public QPartDirection Direction { get { return m_Direction; } set { m_Direction = value; if (m_Changed != null) m_Changed(); } }
        public QTristateBool Visible { get; set; }
        public QPartAlignment AlignmentVertical { get; set; }
        public QCompositeItemLayout Layout { get; set; }
        public bool ShrinkVertical { get; set; }
        public Size IconSize { get; set; }
        public Size MinimumSize { get; set; }
        public QPadding Padding { get; set; }
        public QShape Shape { get; set; }
        public QPartConfiguration CaptionConfiguration { get { return m_Caption ?? (m_Caption = new QPartConfiguration(m_Changed)); } }
        public QPartConfiguration ShowDialogConfiguration { get { return m_ShowDialog ?? (m_ShowDialog = new QPartConfiguration(m_Changed)); } }
        public QPartConfiguration CollapsedConfiguration { get { return m_Collapsed ?? (m_Collapsed = new QPartConfiguration(m_Changed)); } }
        public QPartConfiguration IconConfiguration { get { return m_Icon ?? (m_Icon = new QPartConfiguration(m_Changed)); } }
        public QPartConfiguration ItemAreaConfiguration { get { return m_ItemArea ?? (m_ItemArea = new QPartConfiguration(m_Changed)); } }
        public QPartConfiguration Appearance { get { return m_Appearance ?? (m_Appearance = new QPartConfiguration(m_Changed)); } }

        internal bool StacksDown { get { return m_Direction == QPartDirection.Down || (m_ItemArea != null && m_ItemArea.Direction == QPartDirection.Down); } }
    }

    /// <summary>A colour of the scheme; Current is what the control draws with.</summary>
    public class QColor
    {
        internal QColor(Color color) { Current = color; }
        public Color Current { get; private set; }
        public void SetColor(string theme, Color color, bool setCurrent) { if (setCurrent || theme == "Default") Current = color; }
    }

    public class QColorScheme
    {
        private readonly QColor m_Text = new QColor(SystemColors.ControlText);
        private readonly QColor m_Hot1 = new QColor(SystemColors.Highlight);
        private readonly QColor m_Hot2 = new QColor(SystemColors.Highlight);
        public QColor CompositeText { get { return m_Text; } }
        public QColor CompositeScrollButtonHotBackground1 { get { return m_Hot1; } }
        public QColor CompositeScrollButtonHotBackground2 { get { return m_Hot2; } }
        public bool InheritCurrentThemeFromGlobal { get; set; }
    }

    /// <summary>Settings of tool tips and the tab strip, kept as values.</summary>
    public class QSettings
    {
        public bool AnimateWindow { get; set; }
        public int AutoPopDelay { get; set; }
        public bool FlipWindow { get; set; }
        public bool HelpButtonVisible { get; set; }
        public bool MdiCloseButtonVisible { get; set; }
        public bool MdiMinimizeButtonVisible { get; set; }
        public bool MdiRestoreButtonVisible { get; set; }
    }

    /// <summary>Items of a page, panel or group: Add puts the item's control into its owner.</summary>
    public class QCompositeItemCollection
    {
        private readonly Control m_Owner;
        internal QCompositeItemCollection(Control owner) { m_Owner = owner; }
        public void Add(Control item) { m_Owner.Controls.Add(item); }
        public int Count { get { return m_Owner.Controls.Count; } }
    }

    /// <summary>A group of items side by side, or one under the other with Direction Down.</summary>
    public class QCompositeGroup : FlowLayoutPanel
    {
        private readonly QPartConfiguration m_Configuration;
        private readonly QColorScheme m_ColorScheme = new QColorScheme();
        public QCompositeGroup()
        {
            m_Configuration = new QPartConfiguration(() => FlowDirection = m_Configuration.StacksDown ? FlowDirection.TopDown : FlowDirection.LeftToRight);
            Items = new QCompositeItemCollection(this);
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            WrapContents = false;
            Margin = new Padding(1);
        }
        public QCompositeItemCollection Items { get; private set; }
        public QPartConfiguration Configuration { get { return m_Configuration; } }
        public QColorScheme ColorScheme { get { return m_ColorScheme; } }
    }

    /// <summary>A caption.</summary>
    public class QCompositeText : Label
    {
        private readonly QPartConfiguration m_Configuration = new QPartConfiguration(null);
        private readonly QColorScheme m_ColorScheme = new QColorScheme();
        public QCompositeText() { AutoSize = true; Margin = new Padding(3, 6, 3, 3); }
        public string Title { get { return Text; } set { Text = value; } }
        public string ItemName { get; set; }
        public QPartConfiguration Configuration { get { return m_Configuration; } }
        public QColorScheme ColorScheme { get { return m_ColorScheme; } }
    }

    /// <summary>Hosts one ordinary control (a combo box, check box, radio button) in the ribbon.</summary>
    public class QCompositeItemControl : Panel
    {
        private Control m_Control;
        public QCompositeItemControl() { Margin = new Padding(1); }
        public Control Control
        {
            get { return m_Control; }
            set
            {
                m_Control = value;
                Controls.Add(value);
                // the option buttons of one group exclude each other, as on the ribbon's one surface
                RadioButton radio = value as RadioButton;
                if (radio != null) radio.CheckedChanged += (s, e) =>
                {
                    if (!radio.Checked || Parent == null) return;
                    foreach (Control other in Parent.Controls)
                    {
                        QCompositeItemControl item = other as QCompositeItemControl;
                        if (item != null && item != this && item.Control is RadioButton) ((RadioButton)item.Control).Checked = false;
                    }
                };
            }
        }
        public Size ControlSize { get { return Size; } set { Size = value; } }

        /// <summary>The hosted control sits at the top left, whatever location the designer gave it.</summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            if (m_Control != null && m_Control.Location != Point.Empty) m_Control.Location = Point.Empty;
            base.OnLayout(levent);
        }
    }
}

namespace Qios.DevSuite.Components.Ribbon
{
    /// <summary>The ribbon: one tab a page.</summary>
    public class QRibbon : TabControl, ISupportInitialize
    {
        private readonly QSettings m_TabStrip = new QSettings();
        private readonly QSettings m_ToolTip = new QSettings();
        public QRibbonPage ActiveTabPage { get { return SelectedTab as QRibbonPage; } set { SelectedTab = value; } }
        public Guid PersistGuid { get; set; }
        public QSettings TabStripConfiguration { get { return m_TabStrip; } }
        public QSettings ToolTipConfiguration { get { return m_ToolTip; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A page of the ribbon; its panels stand side by side.</summary>
    public class QRibbonPage : TabPage, ISupportInitialize
    {
        private readonly FlowLayoutPanel m_Area = new FlowLayoutPanel();
        private readonly QSettings m_ToolTip = new QSettings();
        public QRibbonPage()
        {
            m_Area.Dock = DockStyle.Fill;
            m_Area.WrapContents = false;
            m_Area.AutoScroll = true;
            Controls.Add(m_Area);
            Items = new QCompositeItemCollection(m_Area);
        }
        public QCompositeItemCollection Items { get; private set; }
        public int ButtonOrder { get; set; }
        public Guid PersistGuid { get; set; }
        public QSettings ToolTipConfiguration { get { return m_ToolTip; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A panel of a page, shown as a group box with its title.</summary>
    public class QRibbonPanel : GroupBox
    {
        private readonly FlowLayoutPanel m_Area = new FlowLayoutPanel();
        private readonly QPartConfiguration m_Configuration;
        public QRibbonPanel()
        {
            m_Configuration = new QPartConfiguration(() => m_Area.FlowDirection = m_Configuration.StacksDown ? FlowDirection.TopDown : FlowDirection.LeftToRight);
            m_Area.AutoSize = true;
            m_Area.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            m_Area.WrapContents = false;
            m_Area.Location = new Point(3, 16);
            Controls.Add(m_Area);
            Items = new QCompositeItemCollection(m_Area);
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
        }
        public QCompositeItemCollection Items { get; private set; }
        public string Title { get { return Text; } set { Text = value; } }
        public Icon Icon { get; set; }
        public QPartConfiguration Configuration { get { return m_Configuration; } }
    }

    /// <summary>A group of items inside a panel.</summary>
    public class QRibbonItemGroup : QCompositeGroup
    {
    }

    /// <summary>
    /// A ribbon button: a click raises ItemActivated; Checked shows it pressed (the item doesn't
    /// toggle itself). Its text is the Title, or the tool tip while it has no title.
    /// </summary>
    public class QRibbonItem : Button
    {
        private static readonly ToolTip s_ToolTip = new ToolTip();
        private readonly QPartConfiguration m_Configuration = new QPartConfiguration(null);
        private bool m_Checked;
        private string m_Title, m_ToolTipText;
        private Icon m_Icon, m_CheckedIcon;

        public event QCompositeEventHandler ItemActivated;

        public QRibbonItem()
        {
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            TextImageRelation = TextImageRelation.ImageAboveText;
            MaximumSize = new Size(84, 0);
            Font = new Font(SystemFonts.DefaultFont.FontFamily, 7f);
            Margin = new Padding(2);
        }

        public bool Checked
        {
            get { return m_Checked; }
            set
            {
                m_Checked = value;
                FlatStyle = value ? FlatStyle.Flat : FlatStyle.Standard;
                BackColor = value ? SystemColors.GradientActiveCaption : SystemColors.Control;
                ShowIcon();
            }
        }
        public string Title { get { return m_Title; } set { m_Title = value; ShowText(); } }
        public string ToolTipText
        {
            get { return m_ToolTipText; }
            set { m_ToolTipText = value; s_ToolTip.SetToolTip(this, value); ShowText(); }
        }
        public Icon Icon { get { return m_Icon; } set { m_Icon = value; ShowIcon(); } }
        public Icon CheckedIcon { get { return m_CheckedIcon; } set { m_CheckedIcon = value; ShowIcon(); } }
        public QPartConfiguration Configuration { get { return m_Configuration; } }
        public QCompositeMenuItemContentType ContentType { get; set; }
        public Shortcut Shortcut { get; set; }

        private void ShowText() { Text = string.IsNullOrEmpty(m_Title) ? m_ToolTipText : m_Title; }

        private void ShowIcon()
        {
            Icon icon = (m_Checked && m_CheckedIcon != null) ? m_CheckedIcon : m_Icon;
            Image = icon == null ? null : icon.ToBitmap();
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (ItemActivated != null) ItemActivated(this, new QCompositeEventArgs(this));
        }
    }
}
