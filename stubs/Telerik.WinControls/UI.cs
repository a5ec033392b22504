// Stand-in for Telerik UI for WinForms (Telerik.WinControls.UI): tab strip, tab panels, menu items and date picker, on plain WinForms controls.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Localization;
using Telerik.WinControls.Primitives;

namespace Telerik.WinControls.UI
{
    public class RadMenuItem : RadItem { }

    public class RadTabStripElement : RadElement
    {
        public static readonly RadProperty IsSelectedProperty = new RadProperty("IsSelected");
    }

    public class TabEventArgs : EventArgs
    {
        public TabEventArgs(TabItem tabItem) { TabItem = tabItem; }
        public TabItem TabItem { get; }
    }

    /// <summary>A tab of a RadTabStrip: its ContentPanel is shown on a page of the strip's tab control.</summary>
    public class TabItem : RadItem
    {
        internal readonly TabPage Page = new TabPage();
        bool selected;

        public TabItem()
        {
            TextPrimitive = new TextPrimitive();
            Children.Add(TextPrimitive);
            Children.Add(new FillPrimitive { Class = "TabFill" });
            ContentPanel = new Panel { Dock = DockStyle.Fill };
            Page.Controls.Add(ContentPanel);
        }

        public TextPrimitive TextPrimitive { get; }
        public Panel ContentPanel { get; }
        public override string Text { get => Page.Text; set { Page.Text = value; TextPrimitive.Text = value; } }

        public bool IsSelected
        {
            get => selected;
            internal set { if (selected != value) { selected = value; RaisePropertyChanged(RadTabStripElement.IsSelectedProperty, !value, value); } }
        }

        public override void Dispose() => Page.Dispose();
    }

    public class RadItemCollection : Collection<RadItem>
    {
        readonly RadTabStrip owner;
        internal RadItemCollection(RadTabStrip owner) { this.owner = owner; }
        protected override void InsertItem(int index, RadItem item) { base.InsertItem(index, item); owner.Attach(item, index); }
        protected override void RemoveItem(int index) { var item = this[index]; base.RemoveItem(index); owner.Detach(item); }
        protected override void ClearItems() { var all = this.ToArray(); base.ClearItems(); foreach (var i in all) owner.Detach(i); }
    }

    /// <summary>Tab strip: a WinForms TabControl with one page per TabItem.</summary>
    public class RadTabStrip : RadControl
    {
        readonly TabControl tabs = new TabControl { Dock = DockStyle.Fill };
        TabItem lastSelected;

        public RadTabStrip()
        {
            Items = new RadItemCollection(this);
            Controls.Add(tabs);
            tabs.SelectedIndexChanged += (s, e) => SyncSelection();
        }

        public RadItemCollection Items { get; }
        public TabItem SelectedTab => Items.OfType<TabItem>().FirstOrDefault(t => t.IsSelected);

        public void SelectItem(RadItem item)
        {
            if (item is TabItem t && t.Page.Parent == tabs) tabs.SelectedTab = t.Page;
            SyncSelection();
        }

        internal void Attach(RadItem item, int index)
        {
            if (!(item is TabItem t)) return;
            if (index >= tabs.TabPages.Count) tabs.TabPages.Add(t.Page); else tabs.TabPages.Insert(index, t.Page);
            SyncSelection();
        }

        internal void Detach(RadItem item)
        {
            if (item is TabItem t) { tabs.TabPages.Remove(t.Page); t.IsSelected = false; SyncSelection(); }
        }

        void SyncSelection()
        {
            TabItem sel = null;
            foreach (var t in Items.OfType<TabItem>())
            {
                t.IsSelected = t.Page == tabs.SelectedTab;
                if (t.IsSelected) sel = t;
            }
            if (sel != null && sel != lastSelected) { lastSelected = sel; OnTabSelected(new TabEventArgs(sel)); }
        }

        protected override void OnCreateControl() { base.OnCreateControl(); OnLoad(Size); }
        protected virtual void OnLoad(Size desiredSize) { }
        protected virtual void OnTabSelected(TabEventArgs args) { }
    }

    /// <summary>A panel shown as one tab of a TabStripPanel.</summary>
    public class TabPanel : Panel
    {
        internal TabPage Page;
        public TabStripPanel TabStrip { get; internal set; }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (Page != null) Page.Text = Text;
        }
    }

    /// <summary>Holds TabPanels, one page each of a WinForms TabControl.</summary>
    public class TabStripPanel : Panel
    {
        internal readonly TabControl Tabs = new TabControl { Dock = DockStyle.Fill };
        internal Splitter Splitter;

        public TabStripPanel() { Controls.Add(Tabs); }

        public List<TabPanel> TabPanels { get; } = new List<TabPanel>();
        internal TabPanel SelectedPanel => TabPanels.FirstOrDefault(p => p.Page == Tabs.SelectedTab);

        internal void Add(TabPanel p)
        {
            TabPanels.Add(p);
            p.TabStrip = this;
            p.Page = new TabPage(p.Text);
            p.Dock = DockStyle.Fill;
            p.Page.Controls.Add(p);
            Tabs.TabPages.Add(p.Page);
            Tabs.SelectedTab = p.Page;
        }

        internal void Remove(TabPanel p)
        {
            TabPanels.Remove(p);
            p.TabStrip = null;
            if (p.Page == null) return;
            p.Page.Controls.Remove(p);
            Tabs.TabPages.Remove(p.Page);
            p.Page.Dispose();
            p.Page = null;
        }

        internal void Select(TabPanel p) { if (p.Page != null) Tabs.SelectedTab = p.Page; }
    }

    public class RadFormTitleBarElement : RadElement
    {
        public FillPrimitive FillPrimitive { get; } = new FillPrimitive();
        public TextPrimitive TitlePrimitive { get; } = new TextPrimitive();
    }

    public class RadFormElement : RadElement
    {
        public RadFormTitleBarElement TitleBar { get; } = new RadFormTitleBarElement();
    }

    // ---- date picker: a WinForms DateTimePicker; the calendar element tree holds the styling the code sets.
    public enum DayNameFormat { Short }
    public enum SizingMode { None }

    public class RadButtonElement : RadElement
    {
        public FillPrimitive ButtonFillElement { get; } = new FillPrimitive();
        public BorderPrimitive BorderElement { get; } = new BorderPrimitive();
    }

    public class RadLabelElement : RadElement { }

    public class RadDateTimePickerArrowButtonElement : RadElement
    {
        public BorderPrimitive Border { get; } = new BorderPrimitive();
        public FillPrimitive Fill { get; } = new FillPrimitive();
    }

    public class CalendarCellElement : RadElement
    {
        public DateTime Date { get; set; }
        public bool Selected { get; set; }
    }

    public class CalendarTableElement : RadElement { }
    public class CalendarStatusElement : RadElement { }

    public class CalendarNavigationElement : RadElement
    {
        public GradientStyles BorderGradientStyle { get; set; }
        public BorderBoxStyle BorderBoxStyle { get; set; }
        public Color BorderBottomColor { get; set; }
        public float BorderLeftWidth { get; set; }
        public float BorderRightWidth { get; set; }
        public float BorderTopWidth { get; set; }
        public float BorderBottomWidth { get; set; }
    }

    public class MonthViewElement : RadElement
    {
        public CalendarTableElement TableElement { get; } = new CalendarTableElement();
    }

    public class RadCalendarElement : RadElement
    {
        public CalendarNavigationElement CalendarNavigationElement { get; } = new CalendarNavigationElement();
        public CalendarStatusElement CalendarStatusElement { get; } = new CalendarStatusElement();
        public RadElement CalendarVisualElement { get; } = new MonthViewElement();
    }

    public class RenderElementEventArgs : EventArgs
    {
        public RenderElementEventArgs(RadElement element, DateTime day) { Element = element; Day = day; }
        public RadElement Element { get; }
        public DateTime Day { get; }
    }

    public class RadCalendar : RadControl
    {
        public RadCalendarElement CalendarElement { get; } = new RadCalendarElement();
        public RadButtonElement TodayButton { get; } = new RadButtonElement { Text = "Today" };
        public bool ShowFooter { get; set; }
        public string TitleFormat { get; set; }
        public DayNameFormat DayNameFormat { get; set; }
        /// <summary>
        /// ElementRender is declared but never raised in this stub, so its handlers never run,
        /// unlike Telerik's RadCalendar, which raises it as it renders each cell element.
        /// </summary>
        public event EventHandler<RenderElementEventArgs> ElementRender;
    }

    public class RadDateTimePickerDropDown
    {
        public SizingMode SizingMode { get; set; }
    }

    public class RadDateTimePickerCalendar
    {
        public RadDateTimePickerDropDown PopupControl { get; } = new RadDateTimePickerDropDown();
        public RadCalendar Calendar { get; } = new RadCalendar();
    }

    public class RadDateTimePickerElement : RadElement
    {
        readonly RadDateTimePickerCalendar behavior = new RadDateTimePickerCalendar();

        public RadDateTimePickerElement()
        {
            Children.Add(new BorderPrimitive { Class = "DateTimePickerBorder" });
            var panel = new DockLayoutPanel();
            panel.Children.Add(new RadDateTimePickerArrowButtonElement { Class = "ArrowButton" });
            Children.Add(panel);
        }

        /// <summary>
        /// Culture is only stored and never passed to the WinForms picker, which formats by the
        /// system culture, unlike Telerik's picker, which formats its text by this Culture.
        /// </summary>
        public CultureInfo Culture { get; set; }
        public RadDateTimePickerCalendar GetCurrentBehavior() => behavior;
    }

    public class RadDateTimePicker : RadControl
    {
        readonly DateTimePicker picker = new DateTimePicker { Dock = DockStyle.Fill };

        public RadDateTimePicker()
        {
            Controls.Add(picker);
            Height = picker.PreferredHeight;
            picker.ValueChanged += (s, e) => ValueChanged?.Invoke(this, e);
            picker.DropDown += (s, e) => OnOpened(e);
        }

        public RadDateTimePickerElement DateTimePickerElement { get; } = new RadDateTimePickerElement();
        public DateTime Value { get => picker.Value; set => picker.Value = value; }
        public DateTime MaxDate { get => picker.MaxDate; set => picker.MaxDate = value; }
        public DateTime MinDate { get => picker.MinDate; set => picker.MinDate = value; }
        public DateTimePickerFormat Format { get => picker.Format; set => picker.Format = value; }
        public string CustomFormat { get => picker.CustomFormat; set => picker.CustomFormat = value; }
        public event EventHandler ValueChanged;
        protected virtual void OnOpened(EventArgs e) { }
    }
}

namespace Telerik.WinControls.UI.Localization
{
    public class RadDockLocalizationProvider : LocalizationProvider<RadDockLocalizationProvider> { }
}
