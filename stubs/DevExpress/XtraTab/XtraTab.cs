// Stand-in for DevExpress.XtraTab of the DevExpress WinForms library (not the vendor's code): tab control and pages on the WinForms TabControl.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraTab
{
    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class TabPageChangingEventArgs : TabPageChangedEventArgs
    {
        public TabPageChangingEventArgs(XtraTabPage prevPage, XtraTabPage page) : base(prevPage, page) { }
        public bool Cancel { get; set; }
    }
    public delegate void TabPageChangingEventHandler(object sender, TabPageChangingEventArgs e);

    public class PageAppearance
    {
        public AppearanceObject Header { get; } = new AppearanceObject();
        public AppearanceObject HeaderActive { get; } = new AppearanceObject();
        public AppearanceObject HeaderDisabled { get; } = new AppearanceObject();
        public AppearanceObject HeaderHotTracked { get; } = new AppearanceObject();
        public AppearanceObject PageClient { get; } = new AppearanceObject();
    }

    public class XtraTabPage : TabPage
    {
        bool pageVisible = true;
        public XtraTabPage() { UseVisualStyleBackColor = false; }
        internal XtraTabControl Owner { get; set; }
        public bool PageVisible { get => pageVisible; set { pageVisible = value; Owner?.SyncPages(); } }
        public bool PageEnabled { get => Enabled; set => Enabled = value; }
    }

    /// <summary>All pages of the control, hidden ones (PageVisible false) included.</summary>
    public class XtraTabPageCollection : IEnumerable<XtraTabPage>
    {
        readonly XtraTabControl owner;
        readonly List<XtraTabPage> pages = new List<XtraTabPage>();
        internal XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        internal List<XtraTabPage> List => pages;
        public int Count => pages.Count;
        public XtraTabPage this[int index] => pages[index];
        public void Add(XtraTabPage page) { if (pages.Contains(page)) return; page.Owner = owner; pages.Add(page); owner.SyncPages(); }
        public void AddRange(XtraTabPage[] items) { foreach (var p in items) Add(p); }
        public void Remove(XtraTabPage page) { if (pages.Remove(page)) { page.Owner = null; owner.SyncPages(); } }
        public void Clear() { foreach (var p in pages) p.Owner = null; pages.Clear(); owner.SyncPages(); }
        public int IndexOf(XtraTabPage page) => pages.IndexOf(page);
        public IEnumerator<XtraTabPage> GetEnumerator() => pages.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => pages.GetEnumerator();
    }

    /// <summary>Tab control: SelectedPageChanging may cancel a switch, SelectedPageChanged follows it.</summary>
    public class XtraTabControl : TabControl, ISupportLookAndFeel, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        XtraTabPage current;
        bool syncing;
        public event TabPageChangedEventHandler SelectedPageChanged;
        public event TabPageChangingEventHandler SelectedPageChanging;

        public XtraTabControl()
        {
            TabPages = new XtraTabPageCollection(this);
            AppearancePage.PageClient.Changed += (s, e) => ApplyPageAppearance();
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new XtraTabPageCollection TabPages { get; }
        public new AppearanceObject Appearance { get; } = new AppearanceObject();
        public PageAppearance AppearancePage { get; } = new PageAppearance();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// BorderStyle, BorderStylePage, FirstVisiblePageIndex, LookAndFeel and Appearance are only
        /// stored and never read, so setting them changes nothing on screen, unlike DevExpress,
        /// where they drive painting and which header shows first.
        /// </summary>
        public BorderStyles BorderStyle { get; set; }
        public BorderStyles BorderStylePage { get; set; }
        public int FirstVisiblePageIndex { get; set; }
        public new Padding Padding { get => ((Control)this).Padding; set => ((Control)this).Padding = value; }

        public XtraTabPage SelectedTabPage { get => SelectedTab as XtraTabPage; set { if (value != null && value.PageVisible) SelectedTab = value; } }
        public int SelectedTabPageIndex { get => current == null ? -1 : TabPages.IndexOf(current); set { if (value >= 0 && value < TabPages.Count) SelectedTabPage = TabPages[value]; } }

        internal void SyncPages()
        {
            syncing = true;
            try
            {
                var visible = TabPages.List.Where(p => p.PageVisible).ToList();
                var basePages = base.TabPages;
                if (!basePages.Cast<TabPage>().SequenceEqual(visible))
                {
                    var selected = SelectedTab;
                    basePages.Clear();
                    foreach (var p in visible) basePages.Add(p);
                    if (selected != null && visible.Contains(selected)) SelectedTab = selected;
                }
                ApplyPageAppearance();
            }
            finally { syncing = false; }
            RaiseChanged();
        }

        /// <summary>
        /// Of all PageAppearance settings only PageClient.BackColor is applied, and only when its
        /// UseBackColor option is set and the color is not empty; header appearances have no effect
        /// here, unlike DevExpress.
        /// </summary>
        void ApplyPageAppearance()
        {
            var a = AppearancePage.PageClient;
            foreach (var p in TabPages) if (a.Options.UseBackColor && !a.BackColor.IsEmpty) p.BackColor = a.BackColor;
        }

        void RaiseChanged()
        {
            var page = SelectedTab as XtraTabPage;
            if (page == current) return;
            var prev = current;
            current = page;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, page));
        }

        protected override void OnSelecting(TabControlCancelEventArgs e)
        {
            base.OnSelecting(e);
            if (syncing || e.Cancel || e.TabPage == current) return;
            var args = new TabPageChangingEventArgs(current, e.TabPage as XtraTabPage);
            SelectedPageChanging?.Invoke(this, args);
            e.Cancel = args.Cancel;
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (!syncing) RaiseChanged();
        }
    }
}
