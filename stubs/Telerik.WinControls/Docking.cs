// Stand-in for Telerik UI for WinForms docking (Telerik.WinControls.UI.Docking): RadDock shows its windows in tab strips docked to its sides or in floating forms; no docking engine.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.UI.Localization;

namespace Telerik.WinControls.UI.Docking
{
    public enum DockState { Docked, Hidden, AutoHide, Floating }
    public enum DockPosition { Left, Top, Right, Bottom, Fill }
    public enum DockWindowCloseAction { CloseAndDispose, Hide }

    public class DockWindowEventArgs : EventArgs
    {
        public DockWindowEventArgs(DockWindow dockWindow) { DockWindow = dockWindow; }
        public DockWindow DockWindow { get; }
    }

    public class DockWindowCancelEventArgs : CancelEventArgs
    {
        public DockWindowCancelEventArgs(DockWindow dockWindow) { DockWindow = dockWindow; }
        public DockWindow DockWindow { get; }
    }

    public class ContextMenuDisplayingEventArgs : CancelEventArgs
    {
        public ContextMenuDisplayingEventArgs(List<RadMenuItem> items) { MenuItems = items; }
        public List<RadMenuItem> MenuItems { get; }
    }

    public class ContextMenuService
    {
        internal ContextMenuService(RadDock dock) { DockManager = dock; }
        public RadDock DockManager { get; }
        public event EventHandler<ContextMenuDisplayingEventArgs> ContextMenuDisplaying;
        internal void Raise(ContextMenuDisplayingEventArgs e) => ContextMenuDisplaying?.Invoke(this, e);
    }

    public class DockWindow : TabPanel
    {
        internal DockState State;

        public RadDock DockManager { get; internal set; }
        public DockWindowCloseAction CloseAction { get; set; } = DockWindowCloseAction.CloseAndDispose;
        public DockTabStrip DockTabStrip => TabStrip as DockTabStrip;
        public FloatingWindow FloatingParent => TabStrip?.Parent as FloatingWindow;
        public TabItem AutoHideTab { get; internal set; }

        public DockState DockState
        {
            get => State;
            set { if (DockManager != null) DockManager.SetState(this, value); else State = value; }
        }

        public void Close() => DockManager?.CloseWindow(this);

        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);
            if (DockManager != null) DockManager.ActiveWindow = this;
        }
    }

    public class HostWindow : DockWindow
    {
        public HostWindow(Control content)
        {
            if (content is Form f) { f.TopLevel = false; f.FormBorderStyle = FormBorderStyle.None; }
            content.Dock = DockStyle.Fill;
            Controls.Add(content);
            Text = content.Text;
            Size = content.Size;
        }

        /// <summary>A hosted form is shown once the window is on screen, after the caller has finished setting it up.</summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            if (Controls.Count > 0 && Controls[0] is Form f && !f.Visible) BeginInvoke((Action)(() => { if (!f.IsDisposed) f.Show(); }));
        }
    }

    public class ToolWindow : DockWindow { }

    /// <summary>Stands for a window read back by LoadFromXml; DockWindowName is the name it was saved under.</summary>
    public class DockWindowPlaceholder : DockWindow
    {
        public string DockWindowName { get; set; }
    }

    public class DockTabStrip : TabStripPanel
    {
        internal DockPosition Position;
    }

    public class ToolTabStrip : DockTabStrip
    {
        private FillPrimitive captionFill = new FillPrimitive();
        private TextPrimitive captionText = new TextPrimitive();
    }

    public class FloatingWindow : Form
    {
        internal readonly ToolTabStrip Strip = new ToolTabStrip { Dock = DockStyle.Fill };
        readonly RadDock dock;
        internal bool ClosingByDock;

        internal FloatingWindow(RadDock dock)
        {
            this.dock = dock;
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            Controls.Add(Strip);
            Strip.Tabs.SelectedIndexChanged += (s, e) => Text = Strip.SelectedPanel?.Text;
        }

        public RadFormElement FormElement { get; } = new RadFormElement();

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (!ClosingByDock && Strip.TabPanels.Count > 0)
            {
                e.Cancel = true;
                foreach (var w in Strip.TabPanels.OfType<DockWindow>().ToArray()) dock.CloseWindow(w);
            }
            base.OnFormClosing(e);
        }
    }

    public static class DockHelper
    {
        public static IEnumerable<DockWindow> GetDockWindows(Control parent, bool recursive, RadDock manager)
        {
            foreach (Control c in parent.Controls)
            {
                if (c is DockWindow w && (manager == null || w.DockManager == manager)) yield return w;
                if (recursive) foreach (var inner in GetDockWindows(c, true, manager)) yield return inner;
            }
        }

        public static Rectangle CenterRect(Rectangle bounds, Size size) =>
            new Rectangle(bounds.X + (bounds.Width - size.Width) / 2, bounds.Y + (bounds.Height - size.Height) / 2, size.Width, size.Height);
    }

    /// <summary>
    /// Docking host: each docked window sits as a tab in a strip docked to a side (with a splitter) or filling the
    /// middle; floating windows sit in FloatingWindow forms. Auto-hidden windows stay docked with an AutoHideTab.
    /// </summary>
    public class RadDock : RadControl
    {
        readonly List<DockWindow> windows = new List<DockWindow>();
        readonly ContextMenuService menuService;
        DockWindow active;

        public RadDock() { menuService = new ContextMenuService(this); }

        /// <summary>
        /// Only stored; nothing reads it, so unlike Telerik's RadDock the main document area is not
        /// hidden when it is set to false.
        /// </summary>
        public bool MainDocumentContainerVisible { get; set; } = true;
        public DockWindow[] DockWindows => windows.ToArray();
        public event EventHandler<DockWindowCancelEventArgs> DockWindowClosing;

        /// <summary>
        /// Only ContextMenuService is held here, so asking for any other service type gives null,
        /// whereas Telerik's RadDock also supplies other services, such as its drag-and-drop
        /// service.
        /// </summary>
        public T GetService<T>() where T : class => menuService as T;

        public DockWindow ActiveWindow
        {
            get => active;
            set
            {
                if (value == active) return;
                if (value != null)
                {
                    var e = new DockWindowCancelEventArgs(value);
                    OnActiveWindowChanging(e);
                    if (e.Cancel) return;
                }
                active = value;
                if (value == null) return;
                value.TabStrip?.Select(value);
                OnActiveWindowChanged(new DockWindowEventArgs(value));
            }
        }

        protected virtual void OnDockWindowAdded(DockWindowEventArgs e) { }
        protected virtual void OnDockWindowRemoved(DockWindowEventArgs e) { }
        protected virtual void OnDockWindowClosed(DockWindowEventArgs e) { }
        protected virtual void OnDockStateChanged(DockWindowEventArgs e) { }
        protected virtual void OnActiveWindowChanged(DockWindowEventArgs e) { }
        protected virtual void OnActiveWindowChanging(DockWindowCancelEventArgs e) { }

        public HostWindow DockControl(Control control, DockPosition position) => DockControl(control, null, position);

        public HostWindow DockControl(Control control, DockTabStrip target, DockPosition position)
        {
            var w = new HostWindow(control);
            Place(w, target, position, DockState.Docked, w.Size, false);
            return w;
        }

        public void FloatWindow(DockWindow window, Rectangle bounds)
        {
            var f = new FloatingWindow(this) { Bounds = bounds, Text = window.Text };
            Detach(window);
            f.Strip.Add(window);
            Register(window, DockState.Floating);
            f.Show(FindForm());
        }

        public void RemoveWindow(DockWindow window)
        {
            if (!windows.Remove(window)) return;
            Detach(window);
            if (active == window) active = null;
            OnDockWindowRemoved(new DockWindowEventArgs(window));
            window.DockManager = null;
            if (window.CloseAction == DockWindowCloseAction.CloseAndDispose) window.Dispose();
        }

        public void CloseAllWindows() { foreach (var w in DockWindows) CloseWindow(w); }

        /// <summary>
        /// The notify argument is ignored and the block only suspends WinForms layout until
        /// EndTransactionBlock; Telerik's RadDock also defers its own docking updates inside a
        /// transaction.
        /// </summary>
        public void BeginTransactionBlock(bool notify) => SuspendLayout();
        public void EndTransactionBlock() => ResumeLayout();

        internal void CloseWindow(DockWindow window)
        {
            var e = new DockWindowCancelEventArgs(window);
            DockWindowClosing?.Invoke(this, e);
            if (e.Cancel) return;
            if (windows.Contains(window))
            {
                if (window.CloseAction == DockWindowCloseAction.Hide) SetState(window, DockState.Hidden);
                else RemoveWindow(window);
            }
            OnDockWindowClosed(new DockWindowEventArgs(window));
        }

        internal void SetState(DockWindow w, DockState state)
        {
            if (w.State == state) return;
            if (state == DockState.Floating)
                FloatWindow(w, new Rectangle(Cursor.Position, w.Size));
            else if (state == DockState.Hidden)
                Detach(w);
            else if (w.State == DockState.Floating || w.State == DockState.Hidden)
                Place(w, null, DockPosition.Right, state, w.Size, false);
            // AutoHide only sets AutoHideTab here; the window stays shown in its strip, where
            // Telerik's RadDock would collapse it into a tab at the dock edge.
            w.AutoHideTab = state == DockState.AutoHide ? new TabItem { Text = w.Text } : null;
            w.State = state;
            OnDockStateChanged(new DockWindowEventArgs(w));
        }

        /// <summary>Puts the window in the target strip, or in a new strip at the position sized from size (kept as it is when exact).</summary>
        void Place(DockWindow w, DockTabStrip target, DockPosition position, DockState state, Size size, bool exact)
        {
            Detach(w);
            if (target == null || position != DockPosition.Fill) target = NewStrip(position, size, exact);
            target.Add(w);
            Register(w, state);
        }

        void Register(DockWindow w, DockState state)
        {
            w.State = state;
            if (windows.Contains(w)) return;
            windows.Add(w);
            w.DockManager = this;
            OnDockWindowAdded(new DockWindowEventArgs(w));
        }

        DockTabStrip NewStrip(DockPosition position, Size size, bool exact)
        {
            var strip = new ToolTabStrip { Position = position };
            if (position == DockPosition.Fill)
            {
                strip.Dock = DockStyle.Fill;
                Controls.Add(strip);
                strip.BringToFront();
            }
            else
            {
                var dock = (DockStyle)Enum.Parse(typeof(DockStyle), position.ToString());
                bool side = position == DockPosition.Left || position == DockPosition.Right;
                if (side) strip.Width = exact ? size.Width : Math.Max(100, Math.Min(size.Width, Math.Max(100, Width / 2)));
                else strip.Height = exact ? size.Height : Math.Max(80, Math.Min(size.Height, Math.Max(80, Height / 2)));
                strip.Dock = dock;
                strip.Splitter = new Splitter { Dock = dock };
                Controls.Add(strip.Splitter);
                strip.Splitter.SendToBack();
                Controls.Add(strip);
                strip.SendToBack();
            }
            strip.ContextMenuStrip = new ContextMenuStrip();
            strip.ContextMenuStrip.Opening += (s, e) => e.Cancel = !FillMenu(strip.ContextMenuStrip, strip.SelectedPanel as DockWindow);
            strip.Tabs.SelectedIndexChanged += (s, e) => { if (strip.SelectedPanel is DockWindow d && d.DockManager == this) ActiveWindow = d; };
            return strip;
        }

        void Detach(DockWindow w)
        {
            var strip = w.TabStrip;
            if (strip == null) return;
            strip.Remove(w);
            if (strip.TabPanels.Count > 0) return;
            if (strip.Parent is FloatingWindow f) { f.ClosingByDock = true; f.Close(); f.Dispose(); return; }
            strip.Splitter?.Dispose();
            strip.Dispose();
        }

        bool FillMenu(ContextMenuStrip menu, DockWindow w)
        {
            menu.Items.Clear();
            if (w == null) return false;
            ActiveWindow = w;
            var items = new List<RadMenuItem>();
            void Add(string name, Action act)
            {
                var item = new RadMenuItem { Name = name, Text = RadDockLocalizationProvider.CurrentProvider.GetLocalizedString("ContextMenu" + name) };
                item.Click += (s, e) => act();
                items.Add(item);
            }
            Add("Floating", () => SetState(w, DockState.Floating));
            Add("Dockable", () => SetState(w, DockState.Docked));
            Add("AutoHide", () => SetState(w, DockState.AutoHide));
            Add("Hidden", () => SetState(w, DockState.Hidden));
            Add("Close", () => CloseWindow(w));
            Add("CloseAllButThis", () => { foreach (var o in DockWindows) if (o != w) CloseWindow(o); });
            Add("CloseAll", CloseAllWindows);
            var args = new ContextMenuDisplayingEventArgs(items);
            menuService.Raise(args);
            if (args.Cancel) return false;
            foreach (var item in args.MenuItems.Where(i => i.Visibility == ElementVisibility.Visible))
            {
                var i = item;
                menu.Items.Add(i.Text, null, (s, e) => i.PerformClick());
            }
            return menu.Items.Count > 0;
        }

        /// <summary>Writes each strip (position, size, floating bounds) with the name, text and state of its windows.</summary>
        public void SaveToXml(TextWriter writer)
        {
            var root = new XElement("RadDock");
            foreach (var strip in windows.Select(w => w.TabStrip).OfType<DockTabStrip>().Distinct())
            {
                var f = strip.Parent as FloatingWindow;
                var r = f != null ? f.Bounds : strip.Bounds;
                root.Add(new XElement("Strip", new XAttribute("Position", strip.Position), new XAttribute("Floating", f != null),
                    new XAttribute("Bounds", $"{r.X},{r.Y},{r.Width},{r.Height}"),
                    strip.TabPanels.OfType<DockWindow>().Select(WindowXml)));
            }
            root.Add(windows.Where(w => w.TabStrip == null).Select(WindowXml));
            new XDocument(root).Save(writer);
        }

        static XElement WindowXml(DockWindow w) => new XElement("Window",
            new XAttribute("Name", w is DockWindowPlaceholder p && string.IsNullOrEmpty(w.Name) ? p.DockWindowName ?? "" : w.Name ?? ""),
            new XAttribute("Text", w.Text ?? ""), new XAttribute("State", w.State));

        /// <summary>Reads back what SaveToXml wrote: every window comes back as a DockWindowPlaceholder in its strip.</summary>
        public void LoadFromXml(TextReader reader)
        {
            // Windows already in the dock are left as they are and new placeholders are added
            // beside them; Telerik's RadDock instead reapplies the saved layout to existing
            // windows with matching names and makes placeholders only for names it cannot find.
            var root = XDocument.Load(reader).Root;
            foreach (var s in root.Elements("Strip"))
            {
                var b = ((string)s.Attribute("Bounds")).Split(',').Select(int.Parse).ToArray();
                var bounds = new Rectangle(b[0], b[1], b[2], b[3]);
                var position = (DockPosition)Enum.Parse(typeof(DockPosition), (string)s.Attribute("Position"));
                DockTabStrip strip = null;
                foreach (var we in s.Elements("Window"))
                {
                    var w = Placeholder(we);
                    if ((bool)s.Attribute("Floating"))
                    {
                        if (strip == null) { FloatWindow(w, bounds); strip = w.DockTabStrip; }
                        else { strip.Add(w); Register(w, DockState.Floating); }
                    }
                    else
                    {
                        Place(w, strip, strip == null ? position : DockPosition.Fill, w.State, bounds.Size, true);
                        strip = w.DockTabStrip;
                    }
                }
            }
            foreach (var we in root.Elements("Window")) Register(Placeholder(we), DockState.Hidden);
        }

        static DockWindowPlaceholder Placeholder(XElement e) => new DockWindowPlaceholder
        {
            DockWindowName = (string)e.Attribute("Name"),
            Text = (string)e.Attribute("Text"),
            State = (DockState)Enum.Parse(typeof(DockState), (string)e.Attribute("State")),
        };
    }
}
