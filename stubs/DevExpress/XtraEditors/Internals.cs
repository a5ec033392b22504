// Stand-in for the DevExpress WinForms editor internals (DevExpress.XtraEditors Registrator/ViewInfo/Drawing/Popup, not the vendor's code): editor registry, view infos, painters, popup forms.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;

namespace DevExpress.XtraEditors.Registrator
{
    public class EditorClassInfo
    {
        public EditorClassInfo(string name, Type editorType, Type propertiesType, Type viewInfoType, BaseEditPainter painter, bool designTimeVisible, Image image)
        { Name = name; EditorType = editorType; PropertiesType = propertiesType; ViewInfoType = viewInfoType; Painter = painter; DesignTimeVisible = designTimeVisible; Image = image; }
        public string Name { get; }
        public Type EditorType { get; }
        public Type PropertiesType { get; }
        public Type ViewInfoType { get; }
        public BaseEditPainter Painter { get; }
        public bool DesignTimeVisible { get; }
        public Image Image { get; }
        public RepositoryItem CreateRepositoryItem() => (RepositoryItem)Activator.CreateInstance(PropertiesType);
    }

    /// <summary>Editors by name; a later entry of the same name replaces the earlier one.</summary>
    public class EditorClassInfoCollection : Collection<EditorClassInfo>
    {
        public EditorClassInfo this[string name] => this.LastOrDefault(i => i.Name == name);
        protected override void InsertItem(int index, EditorClassInfo item)
        {
            var old = this[item.Name];
            if (old != null) { Remove(old); index = Count; }
            base.InsertItem(index, item);
        }
    }

    public class EditorRegistrationInfo
    {
        public static EditorRegistrationInfo Default { get; } = new EditorRegistrationInfo();
        public EditorClassInfoCollection Editors { get; } = new EditorClassInfoCollection();
        EditorRegistrationInfo()
        {
            // Every editor registered here gets a ButtonEditPainter and a null image, while the
            // library registers each editor with its own painter (for example, TextEdit with
            // TextEditPainter and CheckEdit with CheckEditPainter).
            void Add(string n, Type e, Type p, Type v) => Editors.Add(new EditorClassInfo(n, e, p, v, new ButtonEditPainter(), true, null));
            Add("BaseEdit", typeof(BaseEdit), typeof(RepositoryItem), typeof(BaseEditViewInfo));
            Add("TextEdit", typeof(TextEdit), typeof(RepositoryItemTextEdit), typeof(TextEditViewInfo));
            Add("ButtonEdit", typeof(ButtonEdit), typeof(RepositoryItemButtonEdit), typeof(ButtonEditViewInfo));
            Add("PopupBaseEdit", typeof(PopupBaseEdit), typeof(RepositoryItemPopupBase), typeof(ButtonEditViewInfo));
            Add("SpinEdit", typeof(SpinEdit), typeof(RepositoryItemSpinEdit), typeof(ButtonEditViewInfo));
            Add("MemoEdit", typeof(MemoEdit), typeof(RepositoryItemMemoEdit), typeof(MemoEditViewInfo));
            Add("ComboBoxEdit", typeof(ComboBoxEdit), typeof(RepositoryItemComboBox), typeof(ComboBoxViewInfo));
            Add("LookUpEditBase", typeof(LookUpEdit), typeof(RepositoryItemLookUpEditBase), typeof(ButtonEditViewInfo));
            Add("LookUpEdit", typeof(LookUpEdit), typeof(RepositoryItemLookUpEdit), typeof(ButtonEditViewInfo));
            Add("DateEdit", typeof(DateEdit), typeof(RepositoryItemDateEdit), typeof(DateEditViewInfo));
            Add("CheckEdit", typeof(CheckEdit), typeof(RepositoryItemCheckEdit), typeof(BaseEditViewInfo));
            Add("RadioGroup", typeof(RadioGroup), typeof(RepositoryItemRadioGroup), typeof(BaseEditViewInfo));
            Add("PictureEdit", typeof(PictureEdit), typeof(RepositoryItemPictureEdit), typeof(BaseEditViewInfo));
        }
    }
}

namespace DevExpress.XtraEditors.ViewInfo
{
    public class BaseEditViewInfo
    {
        public BaseEditViewInfo(RepositoryItem item) { Item = item; }
        public RepositoryItem Item { get; }
        public Rectangle Bounds { get; set; }
        public Rectangle ClientRect { get; set; }
        public Font Font { get; set; } = Control.DefaultFont;
        public ObjectPainter BorderPainter { get; } = new BorderPainter();
    }

    public class TextEditViewInfo : BaseEditViewInfo
    {
        public TextEditViewInfo(RepositoryItem item) : base(item) { }
        public Rectangle MaskBoxRect { get; set; }
    }

    public class ButtonEditViewInfo : TextEditViewInfo { public ButtonEditViewInfo(RepositoryItem item) : base(item) { } }
    public class ComboBoxViewInfo : ButtonEditViewInfo { public ComboBoxViewInfo(RepositoryItem item) : base(item) { } }
    public class DateEditViewInfo : ButtonEditViewInfo { public DateEditViewInfo(RepositoryItem item) : base(item) { } }

    public class MemoEditViewInfo : TextEditViewInfo
    {
        public MemoEditViewInfo(RepositoryItem item) : base(item) { }
        /// <summary>Height that the edit's text needs when wrapped to the given width.</summary>
        public int CalcHeight(GraphicsCache cache, int width)
        {
            var text = Item.OwnerEdit?.Text ?? "";
            return TextRenderer.MeasureText(cache.Graphics, text.Length == 0 ? " " : text, Font, new Size(Math.Max(1, width), int.MaxValue), TextFormatFlags.WordBreak | TextFormatFlags.TextBoxControl).Height;
        }
    }
}

namespace DevExpress.XtraEditors.Drawing
{
    /// <summary>
    /// These painters add no drawing of their own in this stub, while the library's BaseEditPainter
    /// and ButtonEditPainter draw the editor's border, text and buttons.
    /// </summary>
    public class BaseEditPainter : ObjectPainter { }
    public class ButtonEditPainter : BaseEditPainter { }

    public class EditorButtonObjectInfoArgs : ObjectInfoArgs
    {
        public EditorButtonObjectInfoArgs(GraphicsCache cache, EditorButton button, AppearanceObject appearance) : base(cache) { Button = button; Appearance = appearance; }
        public EditorButton Button { get; }
        public AppearanceObject Appearance { get; }
    }

    public class EditorButtonPainter : ObjectPainter
    {
        /// <summary>
        /// Draws a classic WinForms button from the Pressed and Disabled flags only, with no glyph;
        /// the library paints editor buttons with the active skin or style and the button kind's
        /// glyph.
        /// </summary>
        public override void DrawObject(ObjectInfoArgs e)
        {
            var state = (e.State & ObjectState.Pressed) != 0 ? ButtonState.Pushed : (e.State & ObjectState.Disabled) != 0 ? ButtonState.Inactive : ButtonState.Normal;
            if (e.Bounds.Width > 0 && e.Bounds.Height > 0) ControlPaint.DrawButton(e.Graphics, e.Bounds, state);
        }
        public virtual void DrawCaption(ObjectInfoArgs e, string caption, Font font, Brush foreBrush, Rectangle bounds, StringFormat format) => e.Graphics.DrawString(caption, font, foreBrush, bounds, format);
    }
}

namespace DevExpress.XtraEditors.Popup
{
    /// <summary>Borderless window under the editor; ResultValue becomes EditValue when it closes.</summary>
    public class PopupBaseForm : Form
    {
        public PopupBaseForm(PopupBaseEdit ownerEdit)
        {
            OwnerEdit = ownerEdit;
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
        }
        public PopupBaseEdit OwnerEdit { get; internal set; }
        public virtual object ResultValue => OwnerEdit.EditValue;
        public virtual Size CalcFormSize() => Size;
        public virtual void ShowPopupForm() { Show(OwnerEdit.FindForm()); Activate(); }
        /// <summary>Closes after the current event has finished, since closing disposes this form.</summary>
        protected void ClosePopup(PopupCloseMode mode) => BeginInvoke((Action)(() => { if (OwnerEdit.PopupForm == this) OwnerEdit.ClosePopup(mode); }));
        protected override void OnDeactivate(EventArgs e) { base.OnDeactivate(e); if (Visible) ClosePopup(PopupCloseMode.Cancel); }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Escape) ClosePopup(PopupCloseMode.Cancel);
        }
    }

    /// <summary>List popup of the combo box and look-up editors.</summary>
    public class PopupListBoxForm : PopupBaseForm
    {
        readonly ListBox list = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
        readonly object[] values;
        readonly int rows;
        public PopupListBoxForm(PopupBaseEdit ownerEdit, object[] items, int selectedIndex, int dropDownRows, object[] values = null) : base(ownerEdit)
        {
            this.values = values ?? items;
            rows = Math.Max(1, Math.Min(items.Length, dropDownRows > 0 ? dropDownRows : 7));
            list.Items.AddRange(values == null ? items.Select(i => (object)ownerEdit.Properties.GetDisplayText(i)).ToArray() : items);
            if (selectedIndex >= 0 && selectedIndex < items.Length) list.SelectedIndex = selectedIndex;
            list.MouseClick += (s, e) => { if (list.IndexFromPoint(e.Location) >= 0) ClosePopup(PopupCloseMode.Normal); };
            list.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter && list.SelectedIndex >= 0) ClosePopup(PopupCloseMode.Normal); };
            Controls.Add(list);
        }
        public override object ResultValue => list.SelectedIndex >= 0 ? values[list.SelectedIndex] : OwnerEdit.EditValue;
        public override Size CalcFormSize() => new Size(OwnerEdit.Width, rows * list.ItemHeight + 6);
    }

    /// <summary>Calendar popup of DateEdit; CreateCalendar picks the calendar kind.</summary>
    public class PopupDateEditForm : PopupBaseForm
    {
        object result;
        DateEditCalendar calendar;
        public PopupDateEditForm(DateEdit ownerEdit) : base(ownerEdit) { result = ownerEdit.EditValue; }
        public new DateEdit OwnerEdit => (DateEdit)base.OwnerEdit;
        public DateEditCalendar Calendar
        {
            get
            {
                if (calendar == null)
                {
                    calendar = CreateCalendar();
                    calendar.Dock = DockStyle.Fill;
                    calendar.DateTimeCommit += (s, e) => { result = calendar.EditValue; ClosePopup(PopupCloseMode.Normal); };
                    Controls.Add(calendar);
                }
                return calendar;
            }
        }
        public override void ShowPopupForm() { Calendar.Focus(); base.ShowPopupForm(); }
        protected virtual DateEditCalendar CreateCalendar()
        {
            var edit = (DateEdit)base.OwnerEdit;
            return new DateEditCalendar(edit.Properties, edit.EditValue);
        }
        public override object ResultValue => result;
        /// <summary>
        /// The popup always has this fixed size in this stub, while the library sizes the date
        /// popup to fit its calendar.
        /// </summary>
        public override Size CalcFormSize() => new Size(220, 190);
    }
}
