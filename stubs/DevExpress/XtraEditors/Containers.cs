// Stand-in for the DevExpress WinForms containers and plain controls (DevExpress.XtraEditors, not the vendor's code): forms, panels, labels, buttons, list box, splitter.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors
{
    public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }

    /// <summary>Shared appearances for many controls; controls pick them up when StyleController is set.</summary>
    public class StyleController : Component
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDropDown { get; } = new AppearanceObject();
    }

    public class XtraUserControl : UserControl, ISupportLookAndFeel
    {
        public XtraUserControl() { Appearance.Changed += (s, e) => AppearanceApplier.Apply(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public class XtraForm : Form, ISupportLookAndFeel
    {
        public XtraForm() { Appearance.Changed += (s, e) => AppearanceApplier.Apply(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
    }

    public class LabelControl : Label, ISupportLookAndFeel
    {
        LabelAutoSizeMode autoSizeMode;
        StyleController styleController;
        public LabelControl() { Appearance.Changed += (s, e) => ApplyAppearance(); AutoSize = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public StyleController StyleController { get => styleController; set { styleController = value; ApplyAppearance(); } }
        public LabelAutoSizeMode AutoSizeMode
        {
            get => autoSizeMode;
            set { autoSizeMode = value; AutoSize = value == LabelAutoSizeMode.Default || value == LabelAutoSizeMode.Horizontal; ApplyAppearance(); }
        }
        void ApplyAppearance()
        {
            if (styleController != null) AppearanceApplier.Apply(this, styleController.Appearance);
            AppearanceApplier.Apply(this, Appearance);
            if (Appearance.Options.UseTextOptions) TextAlign = AppearanceApplier.Content(Appearance.TextOptions.HAlignment);
            FitHeight();
        }
        void FitHeight()
        {
            if (autoSizeMode == LabelAutoSizeMode.Vertical && Width > 0 && Dock != DockStyle.Fill && Dock != DockStyle.Left && Dock != DockStyle.Right)
                Height = TextRenderer.MeasureText(Text ?? "", Font, new Size(Width, int.MaxValue), TextFormatFlags.WordBreak).Height + Padding.Vertical;
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); FitHeight(); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); FitHeight(); }
    }

    public class PanelControl : Panel, ISupportLookAndFeel, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        BorderStyles borderStyle;
        public PanelControl() { Appearance.Changed += (s, e) => AppearanceApplier.Apply(this, Appearance); SetStyle(ControlStyles.ResizeRedraw, true); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public new BorderStyles BorderStyle { get => borderStyle; set { borderStyle = value; Invalidate(); } }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (borderStyle != BorderStyles.NoBorder) ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }
    }

    public class GroupControl : PanelControl
    {
        bool showCaption = true;
        public GroupControl() { AppearanceCaption.Changed += (s, e) => Invalidate(); UpdatePadding(); }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public bool ShowCaption { get => showCaption; set { showCaption = value; UpdatePadding(); Invalidate(); } }
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public override string Text { get => base.Text; set { base.Text = value; Invalidate(); } }
        int CaptionHeight => showCaption ? (AppearanceCaption.Options.UseFont ? AppearanceCaption.Font : Font).Height + 6 : 0;
        void UpdatePadding() => Padding = new Padding(2, CaptionHeight + 2, 2, 2);
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); UpdatePadding(); }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (!showCaption) return;
            var r = new Rectangle(0, 0, Width, CaptionHeight);
            var back = AppearanceCaption.Options.UseBackColor && !AppearanceCaption.BackColor.IsEmpty ? AppearanceCaption.BackColor : SystemColors.ControlLight;
            using (var b = new SolidBrush(back)) e.Graphics.FillRectangle(b, r);
            var fore = AppearanceCaption.ForeColor.IsEmpty ? ForeColor : AppearanceCaption.ForeColor;
            TextRenderer.DrawText(e.Graphics, Text, AppearanceCaption.Options.UseFont ? AppearanceCaption.Font : Font, Rectangle.Inflate(r, -4, 0), fore, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        }
    }

    public class SimpleButton : Button, ISupportLookAndFeel
    {
        StyleController styleController;
        public SimpleButton() { Appearance.Changed += (s, e) => AppearanceApplier.Apply(this, Appearance); UseVisualStyleBackColor = true; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public StyleController StyleController { get => styleController; set { styleController = value; if (value != null) AppearanceApplier.Apply(this, value.Appearance); } }
    }

    public class BaseListBoxControl : ListBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public new SelectedItemCollection SelectedItems => new SelectedItemCollection(this);
        // A bound list that shrank unannounced leaves Mono's CurrencyManager past its end, which throws on the next selection change; the vendor's list box doesn't.
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            if (DataManager != null && DataManager.Position >= DataManager.Count) DataManager.Refresh();
            base.OnSelectedIndexChanged(e);
        }

        public class SelectedItemCollection
        {
            readonly ListBox owner;
            internal SelectedItemCollection(ListBox owner) { this.owner = owner; }
            public int Count => owner.SelectedItems.Count;
            public object this[int index] => owner.SelectedItems[index];
        }
    }

    public class ListBoxControl : BaseListBoxControl, ISupportLookAndFeel
    {
        public ListBoxControl() { Appearance.Changed += (s, e) => AppearanceApplier.Apply(this, Appearance); }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        /// <summary>
        /// HotTrackItems is only stored and nothing here reads it, so no item is highlighted under
        /// the mouse, while DevExpress's list box does this when the property is true.
        /// </summary>
        public bool HotTrackItems { get; set; }
        /// <summary>
        /// This BorderStyle is only stored and hides ListBox.BorderStyle, so setting it leaves the
        /// list box's border as it was, while DevExpress's list box draws the chosen border style.
        /// </summary>
        public new BorderStyles BorderStyle { get; set; }
    }

    /// <summary>Two panels and a splitter; Horizontal puts them side by side.</summary>
    public class SplitContainerControl : SplitContainer, ISupportLookAndFeel
    {
        bool horizontal = true;
        int position = -1;
        public SplitContainerControl() { Orientation = Orientation.Vertical; SplitterMoved += (s, e) => position = SplitterDistance; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public bool Horizontal { get => horizontal; set { horizontal = value; Orientation = value ? Orientation.Vertical : Orientation.Horizontal; ApplyPosition(); } }
        public int SplitterPosition { get => position >= 0 ? position : SplitterDistance; set { position = value; ApplyPosition(); } }
        void ApplyPosition() { if (position >= 0) try { SplitterDistance = position; } catch (Exception) { } }
        protected override void OnSizeChanged(EventArgs e) { base.OnSizeChanged(e); ApplyPosition(); }
    }
}
