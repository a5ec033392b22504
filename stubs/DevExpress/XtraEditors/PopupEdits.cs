// Stand-in for the DevExpress WinForms drop-down editors (DevExpress.XtraEditors, not the vendor's code): combo box, look-up and date editors with WinForms popups.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Popup;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public class PopupBaseEdit : ButtonEdit
    {
        PopupBaseForm popupForm;
        DateTime lastClose;
        public event EventHandler Popup { add => Properties.Popup += value; remove => Properties.Popup -= value; }
        public event ClosedEventHandler Closed { add => Properties.Closed += value; remove => Properties.Closed -= value; }
        public override string EditorTypeName => "PopupBaseEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
        protected override EditorButton[] DefaultButtons => new[] { new EditorButton(ButtonPredefines.Combo) };
        public bool IsPopupOpen => popupForm != null && popupForm.Visible;
        protected internal PopupBaseForm PopupForm => popupForm;

        protected virtual PopupBaseForm CreatePopupForm() => null;

        public virtual void ShowPopup()
        {
            if (IsPopupOpen || Properties.ReadOnly || !Enabled) return;
            DoValidate();
            popupForm = CreatePopupForm();
            if (popupForm == null) return;
            popupForm.OwnerEdit = this;
            var size = popupForm.CalcFormSize();
            size = new Size(Math.Max(size.Width, Math.Max(Width, Properties.PopupFormMinSize.Width)), Math.Max(size.Height, Properties.PopupFormMinSize.Height));
            popupForm.Bounds = new Rectangle(PointToScreen(new Point(0, Height)), size);
            popupForm.ShowPopupForm();
            Properties.RaisePopup(this);
        }

        public void ClosePopup() => ClosePopup(PopupCloseMode.Normal);

        /// <summary>Closes the popup; unless cancelled, its ResultValue becomes EditValue.</summary>
        public virtual void ClosePopup(PopupCloseMode mode)
        {
            var f = popupForm;
            if (f == null) return;
            popupForm = null;
            lastClose = DateTime.Now;
            object result = f.ResultValue;
            f.Hide();
            f.Dispose();
            if (mode != PopupCloseMode.Cancel) SetEditValue(result, true);
            Properties.RaiseClosed(this, new ClosedEventArgs(mode));
            if (CanFocus) MaskBox.Focus();
        }

        protected override void OnClickButton(EditorButton button)
        {
            if (button.Kind == ButtonPredefines.Combo || button.Kind == ButtonPredefines.DropDown)
            {
                if (IsPopupOpen) ClosePopup(PopupCloseMode.Cancel);
                else if ((DateTime.Now - lastClose).TotalMilliseconds > 300) ShowPopup();
            }
        }
        protected override void OnMaskBoxKeyDown(KeyEventArgs e)
        {
            if ((e.KeyCode == Keys.Down && e.Alt) || e.KeyCode == Keys.F4) { ShowPopup(); e.Handled = true; }
            else if (e.KeyCode == Keys.Escape && IsPopupOpen) ClosePopup(PopupCloseMode.Cancel);
            else base.OnMaskBoxKeyDown(e);
        }
        protected override void Dispose(bool disposing) { if (disposing) popupForm?.Dispose(); base.Dispose(disposing); }
    }

    /// <summary>Drop-down list of Properties.Items; EditValue is the chosen item (or typed text).</summary>
    public class ComboBoxEdit : PopupBaseEdit
    {
        int lastIndex = -1;
        public event EventHandler SelectedIndexChanged { add => Properties.SelectedIndexChanged += value; remove => Properties.SelectedIndexChanged -= value; }
        public event EventHandler SelectedValueChanged;
        public override string EditorTypeName => "ComboBoxEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
        public int SelectedIndex { get => Properties.Items.IndexOf(EditValue); set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value] : null; }
        public object SelectedItem { get => SelectedIndex >= 0 ? EditValue : null; set => EditValue = value; }
        /// <summary>
        /// The list always shows 7 rows here; the library's RepositoryItemComboBox reads the row
        /// count from its DropDownRows setting, which defaults to 7.
        /// </summary>
        protected override PopupBaseForm CreatePopupForm() => new PopupListBoxForm(this, Properties.Items.Cast<object>().ToArray(), SelectedIndex, 7);
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            int i = SelectedIndex;
            if (i != lastIndex) { lastIndex = i; Properties.RaiseSelectedIndexChanged(this); SelectedValueChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override bool TryParse(string text, out object value)
        {
            value = Properties.Items.Cast<object>().FirstOrDefault(o => Properties.GetDisplayText(o) == text) ?? (text.Length == 0 ? null : text);
            return true;
        }
        protected override void OnMaskBoxKeyDown(KeyEventArgs e)
        {
            if (!e.Alt && (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && Properties.Items.Count > 0 && !Properties.ReadOnly)
            {
                SelectedIndex = Math.Max(0, Math.Min(Properties.Items.Count - 1, SelectedIndex + (e.KeyCode == Keys.Down ? 1 : -1)));
                e.Handled = true;
            }
            else base.OnMaskBoxKeyDown(e);
        }
    }

    public class LookUpEditBase : PopupBaseEdit
    {
        public override string EditorTypeName => "LookUpEditBase";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemLookUpEditBase Properties => (RepositoryItemLookUpEditBase)base.Properties;
    }

    /// <summary>Drop-down over Properties.DataSource; EditValue is the ValueMember of the chosen row, the text its DisplayMember.</summary>
    public class LookUpEdit : LookUpEditBase
    {
        public override string EditorTypeName => "LookUpEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;
        public int ItemIndex { get => Properties.GetDataSourceRowIndex(Properties.ValueMember, EditValue); set => EditValue = Properties.GetKeyValue(value); }

        protected override PopupBaseForm CreatePopupForm()
        {
            var list = Properties.List;
            var rows = list == null ? new object[0] : list.Cast<object>().ToArray();
            var cols = Properties.Columns.ToArray();
            // Each row becomes a single string, with the column texts joined by three spaces,
            // while the library's look-up popup shows the columns side by side in a grid.
            string[] texts = rows.Select(r => cols.Length == 0 ? Properties.DisplayFormat.GetDisplayText(RepositoryItemLookUpEditBase.GetMember(r, Properties.DisplayMember))
                : string.Join("   ", cols.Select(c => new FormatInfo { FormatType = c.FormatType, FormatString = c.FormatString }.GetDisplayText(RepositoryItemLookUpEditBase.GetMember(r, c.FieldName))))).ToArray();
            object[] keys = rows.Select(r => RepositoryItemLookUpEditBase.GetMember(r, Properties.ValueMember)).ToArray();
            return new PopupListBoxForm(this, texts, ItemIndex, Properties.DropDownRows, keys);
        }
        protected override bool TryParse(string text, out object value)
        {
            int i = Properties.GetDataSourceRowIndex(Properties.DisplayMember, text);
            value = i >= 0 ? Properties.GetKeyValue(i) : EditValue;
            return i >= 0 || text.Length == 0;
        }
        protected override void OnMaskBoxKeyDown(KeyEventArgs e)
        {
            var list = Properties.List;
            if (!e.Alt && (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) && list != null && list.Count > 0 && !Properties.ReadOnly)
            {
                ItemIndex = Math.Max(0, Math.Min(list.Count - 1, ItemIndex + (e.KeyCode == Keys.Down ? 1 : -1)));
                e.Handled = true;
            }
            else base.OnMaskBoxKeyDown(e);
        }
    }

    /// <summary>Date editor: EditValue is a DateTime (or null); the popup is a calendar.</summary>
    public class DateEdit : PopupBaseEdit
    {
        public event CustomDrawDayNumberCellEventHandler DrawItem;
        public override string EditorTypeName => "DateEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemDateEdit Properties => (RepositoryItemDateEdit)base.Properties;
        public DateTime DateTime { get => EditValue is DateTime d ? d : DateTime.MinValue; set => EditValue = value; }
        protected override PopupBaseForm CreatePopupForm() => new PopupDateEditForm(this);
        protected internal virtual void RaiseDrawItem(CustomDrawDayNumberCellEventArgs e) => DrawItem?.Invoke(this, e);
        protected override bool TryParse(string text, out object value)
        {
            value = null;
            if (text.Trim().Length == 0) return true;
            var culture = Properties.Mask.Culture ?? System.Globalization.CultureInfo.CurrentCulture;
            if (!System.DateTime.TryParse(text, culture, System.Globalization.DateTimeStyles.None, out DateTime d)) return false;
            value = d;
            return true;
        }
    }

    public class CheckEdit : BaseEdit
    {
        readonly CheckBox box = new CheckBox { Dock = DockStyle.Fill, AutoCheck = false, UseVisualStyleBackColor = false };
        public event EventHandler CheckedChanged { add => Properties.CheckedChanged += value; remove => Properties.CheckedChanged -= value; }
        public CheckEdit()
        {
            Controls.Add(box);
            box.Click += (s, e) => { if (!Properties.ReadOnly) Toggle(); OnClick(e); };
            base.EditValue = false;
            Size = new Size(75, 19);
            OnPropertiesChanged();
        }
        public override string EditorTypeName => "CheckEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
        /// <summary>
        /// Checked is true only when EditValue is the boolean true; this stub has no ValueChecked,
        /// ValueUnchecked or grayed state, all of which the library's CheckEdit supports through
        /// its properties.
        /// </summary>
        public bool Checked { get => Equals(EditValue, true); set => EditValue = value; }
        public void Toggle() => Checked = !Checked;
        public override string Text { get => Properties.Caption; set => Properties.Caption = value; }
        protected override void RefreshText() { box.Checked = Checked; }
        protected override void OnEditValueChanged() { box.Checked = Checked; base.OnEditValueChanged(); Properties.RaiseCheckedChanged(this); }
        protected override void OnPropertiesChanged()
        {
            box.Text = Properties.Caption;
            AppearanceApplier.Apply(box, !Enabled && Properties.AppearanceDisabled.Options.UseBackColor ? Properties.AppearanceDisabled : Properties.Appearance);
            if (Properties.Appearance.Options.UseTextOptions) box.TextAlign = AppearanceApplier.Content(Properties.Appearance.TextOptions.HAlignment);
            if (Properties.AutoWidth) Width = box.PreferredSize.Width;
            box.Checked = Checked;
        }
    }

    /// <summary>Radio buttons for Properties.Items laid out in Columns; EditValue is the chosen item's Value.</summary>
    public class RadioGroup : BaseEdit
    {
        bool building, settingIndex;
        int lastIndex = -1;
        public event EventHandler SelectedIndexChanged;
        public RadioGroup() { Size = new Size(100, 96); }
        /// <summary>
        /// This property is only stored, and nothing here resizes the group by it; in the library
        /// it lets the group size itself inside a LayoutControl.
        /// </summary>
        public bool AutoSizeInLayoutControl { get; set; }
        public override string EditorTypeName => "RadioGroup";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
        // The index is kept apart from EditValue, as the vendor's is: items may share one Value (null when only a description is given).
        public int SelectedIndex
        {
            get => lastIndex >= 0 && lastIndex < Properties.Items.Count && Equals(Properties.Items[lastIndex].Value, EditValue) ? lastIndex : Properties.Items.GetItemIndexByValue(EditValue);
            set
            {
                int i = value >= 0 && value < Properties.Items.Count ? value : -1;
                settingIndex = true;
                try { EditValue = i >= 0 ? Properties.Items[i].Value : null; } finally { settingIndex = false; }
                if (i != lastIndex) { lastIndex = i; RefreshText(); SelectedIndexChanged?.Invoke(this, EventArgs.Empty); }
            }
        }
        protected override void RefreshText()
        {
            int i = SelectedIndex;
            building = true;
            try { for (int k = 0; k < Controls.Count; k++) ((RadioButton)Controls[k]).Checked = k == i; } finally { building = false; }
        }
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            if (settingIndex) return;
            int i = Properties.Items.GetItemIndexByValue(EditValue);
            if (i != lastIndex) { lastIndex = i; SelectedIndexChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override void OnPropertiesChanged()
        {
            AppearanceApplier.Apply(this, Properties.Appearance);
            SuspendLayout();
            Controls.Clear();
            var items = Properties.Items;
            int cols = Columns(items.Count), rows = Math.Max(1, (items.Count + cols - 1) / cols);
            for (int k = 0; k < items.Count; k++)
            {
                int index = k;
                var rb = new RadioButton { Text = items[k].Description, AutoCheck = false, Enabled = items[k].Enabled && !Properties.ReadOnly, UseVisualStyleBackColor = false };
                rb.Click += (s, e) => { if (!building && !Properties.ReadOnly) SelectedIndex = index; };
                Controls.Add(rb);
            }
            LayoutItems(cols, rows);
            ResumeLayout();
            RefreshText();
        }
        // Columns 0 is automatic: as many rows as the height holds (about 17 px each), the rest in further columns.
        int Columns(int count) { int fit = Math.Max(1, (ClientSize.Height - 4) / 17); return Properties.Columns > 0 ? Properties.Columns : Math.Max(1, (count + fit - 1) / fit); }
        void LayoutItems(int cols, int rows)
        {
            int w = Math.Max(1, (ClientSize.Width - 4) / cols), h = Math.Max(1, (ClientSize.Height - 4) / rows);
            for (int k = 0; k < Controls.Count; k++) Controls[k].Bounds = new Rectangle(2 + k / rows * w, 2 + k % rows * h, w, h);
        }
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            int cols = Columns(Controls.Count);
            LayoutItems(cols, Math.Max(1, (Controls.Count + cols - 1) / cols));
        }
        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); foreach (Control c in Controls) c.Enabled = Enabled; }
    }

    public class PictureEdit : BaseEdit
    {
        readonly PictureBox box = new PictureBox { Dock = DockStyle.Fill };
        public PictureEdit() { Controls.Add(box); }
        public override string EditorTypeName => "PictureEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemPictureEdit Properties => (RepositoryItemPictureEdit)base.Properties;
        public Image Image { get => EditValue as Image; set => EditValue = value; }
        protected override void RefreshText() { box.Image = EditValue as Image ?? (EditValue is byte[] b ? Image.FromStream(new System.IO.MemoryStream(b)) : null); }
        protected override void OnPropertiesChanged()
        {
            AppearanceApplier.Apply(box, Properties.Appearance);
            var m = Properties.SizeMode;
            // Squeeze maps to Zoom, which also enlarges small images, while the library's Squeeze
            // only shrinks images larger than the box; every other mode shows the image at its own
            // size here, unlike the library's stretching and zooming modes.
            box.SizeMode = m == PictureSizeMode.Squeeze ? PictureBoxSizeMode.Zoom : PictureBoxSizeMode.Normal;
            RefreshText();
        }
    }
}
