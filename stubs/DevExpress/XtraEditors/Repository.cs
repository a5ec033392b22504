// Stand-in for DevExpress.XtraEditors.Repository of the DevExpress WinForms library (not the vendor's code): the editors' property holders.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Mask
{
    public class MaskProperties
    {
        string editMask = "";
        bool useMask;
        CultureInfo culture;
        internal event EventHandler Changed;
        public string EditMask { get => editMask; set { editMask = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool UseMaskAsDisplayFormat { get => useMask; set { useMask = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public CultureInfo Culture { get => culture; set { culture = value; Changed?.Invoke(this, EventArgs.Empty); } }
    }
}

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>Settings of one editor; the editor listens to PropertiesChanged to refresh.</summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        int updateCount;
        bool readOnly, autoHeight = true;
        BorderStyles borderStyle;
        internal event EventHandler PropertiesChanged;

        public RepositoryItem()
        {
            foreach (var a in new[] { Appearance, AppearanceReadOnly, AppearanceDisabled, AppearanceFocused }) a.Changed += (s, e) => OnPropertiesChanged();
            DisplayFormat.Changed += (s, e) => OnPropertiesChanged();
        }

        protected internal void OnPropertiesChanged() { if (updateCount == 0) PropertiesChanged?.Invoke(this, EventArgs.Empty); }
        public virtual void BeginUpdate() => updateCount++;
        public virtual void EndUpdate() { if (--updateCount <= 0) { updateCount = 0; OnPropertiesChanged(); } }
        void ISupportInitialize.BeginInit() => BeginUpdate();
        void ISupportInitialize.EndInit() => EndUpdate();

        public BaseEdit OwnerEdit { get; internal set; }
        public string Name { get; set; } = "";
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
        public AppearanceObject AppearanceDisabled { get; } = new AppearanceObject();
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public bool ReadOnly { get => readOnly; set { readOnly = value; OnPropertiesChanged(); } }
        public bool AutoHeight { get => autoHeight; set => autoHeight = value; }
        public BorderStyles BorderStyle { get => borderStyle; set { borderStyle = value; OnPropertiesChanged(); } }
        public bool AllowFocused { get; set; } = true;
        public AccessibleRole AccessibleRole { get; set; } = AccessibleRole.Default;
        public string NullText { get; set; } = "";
        public virtual EditValueChangedFiringMode EditValueChangedFiringMode { get; set; }
        /// <summary>Buffered editors raise EditValueChanged when the value is committed, not on a timer.</summary>
        public static int EditValueChangedFiringDelay { get; set; }

        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        internal void RaiseEditValueChanged(object sender, EventArgs e) => EditValueChanged?.Invoke(sender, e);
        internal void RaiseEditValueChanging(object sender, ChangingEventArgs e) => EditValueChanging?.Invoke(sender, e);
        public event EventHandler Click;
        public event EventHandler Leave;
        internal void RaiseClick(object sender, EventArgs e) => Click?.Invoke(sender, e);
        internal void RaiseLeave(object sender, EventArgs e) => Leave?.Invoke(sender, e);

        public virtual void Assign(RepositoryItem item)
        {
            BeginUpdate();
            try
            {
                Appearance.Assign(item.Appearance); AppearanceReadOnly.Assign(item.AppearanceReadOnly);
                AppearanceDisabled.Assign(item.AppearanceDisabled); AppearanceFocused.Assign(item.AppearanceFocused);
                DisplayFormat.FormatType = item.DisplayFormat.FormatType; DisplayFormat.FormatString = item.DisplayFormat.FormatString;
                EditFormat.FormatType = item.EditFormat.FormatType; EditFormat.FormatString = item.EditFormat.FormatString;
                readOnly = item.readOnly; autoHeight = item.autoHeight; borderStyle = item.borderStyle; NullText = item.NullText;
            }
            finally { EndUpdate(); }
        }

        public virtual string GetDisplayText(object editValue) => editValue == null || editValue is DBNull ? NullText : DisplayFormat.GetDisplayText(editValue);
    }

    public class RepositoryItemCollection : Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items) { foreach (var i in items) Add(i); }
    }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public RepositoryItemTextEdit() { Mask.Changed += (s, e) => OnPropertiesChanged(); }
        public MaskProperties Mask { get; } = new MaskProperties();
        public bool ValidateOnEnterKey { get; set; }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemTextEdit t)
            {
                Mask.EditMask = t.Mask.EditMask; Mask.UseMaskAsDisplayFormat = t.Mask.UseMaskAsDisplayFormat; Mask.Culture = t.Mask.Culture;
            }
        }

        public override string GetDisplayText(object editValue)
        {
            if (editValue != null && !(editValue is DBNull) && Mask.UseMaskAsDisplayFormat && !string.IsNullOrEmpty(Mask.EditMask) && editValue is IFormattable f)
                try { return f.ToString(Mask.EditMask, Mask.Culture ?? CultureInfo.CurrentCulture); } catch (FormatException) { }
            return base.GetDisplayText(editValue);
        }
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public RepositoryItemButtonEdit() { Buttons.Changed += (s, e) => OnPropertiesChanged(); }
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            // Only each button's Kind and Visible values are copied, while the library's Assign
            // copies the buttons with all their settings.
            if (item is RepositoryItemButtonEdit b && b.Buttons != Buttons) { Buttons.Clear(); foreach (var x in b.Buttons) Buttons.Add(new EditorButton(x.Kind) { Visible = x.Visible }); }
        }
    }

    public class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public Size PopupFormMinSize { get; set; }
        public event EventHandler Popup;
        public event ClosedEventHandler Closed;
        internal void RaisePopup(object sender) => Popup?.Invoke(sender, EventArgs.Empty);
        internal void RaiseClosed(object sender, ClosedEventArgs e) => Closed?.Invoke(sender, e);
    }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public RepositoryItemComboBox() { Items.Changed += (s, e) => OnPropertiesChanged(); }
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        /// <summary>
        /// This setting is only stored; typing in the combo box here never completes text from
        /// Items, while the library autocompletes when it is true.
        /// </summary>
        public bool AutoComplete { get; set; } = true;
        public event EventHandler SelectedIndexChanged;
        internal void RaiseSelectedIndexChanged(object sender) => SelectedIndexChanged?.Invoke(sender, EventArgs.Empty);
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemComboBox c && c.Items != Items) { Items.Clear(); Items.AddRange(c.Items); }
        }
    }

    public class RepositoryItemLookUpEditBase : RepositoryItemPopupBase
    {
        object dataSource;
        string displayMember = "", valueMember = "";
        public object DataSource { get => dataSource; set { dataSource = value; OnPropertiesChanged(); } }
        public string DisplayMember { get => displayMember; set { displayMember = value ?? ""; OnPropertiesChanged(); } }
        public string ValueMember { get => valueMember; set { valueMember = value ?? ""; OnPropertiesChanged(); } }

        internal IList List => dataSource == null ? null : ListBindingHelper.GetList(dataSource) as IList;

        internal static object GetMember(object row, string member)
        {
            if (row == null || string.IsNullOrEmpty(member)) return row;
            var p = TypeDescriptor.GetProperties(row)[member];
            return p == null ? null : p.GetValue(row);
        }

        internal int GetDataSourceRowIndex(string fieldName, object value)
        {
            var list = List;
            if (list == null) return -1;
            for (int i = 0; i < list.Count; i++) if (Equals(GetMember(list[i], fieldName), value)) return i;
            return -1;
        }
        internal object GetDataSourceValue(string fieldName, int rowIndex) { var list = List; return list == null || rowIndex < 0 || rowIndex >= list.Count ? null : GetMember(list[rowIndex], fieldName); }
        internal object GetKeyValue(int rowIndex) => GetDataSourceValue(valueMember, rowIndex);
        public override string GetDisplayText(object editValue)
        {
            if (editValue == null || editValue is DBNull) return NullText;
            int i = GetDataSourceRowIndex(valueMember, editValue);
            return i < 0 ? Convert.ToString(editValue) : DisplayFormat.GetDisplayText(GetDataSourceValue(displayMember, i));
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemLookUpEditBase l) { dataSource = l.dataSource; displayMember = l.displayMember; valueMember = l.valueMember; }
        }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public RepositoryItemLookUpEdit() { Columns.Changed += (s, e) => OnPropertiesChanged(); }
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public int DropDownRows { get; set; } = 7;
        /// <summary>
        /// The popup in this stub is a plain list that shows no header or footer, whatever these
        /// settings are; the library's look-up popup shows a column header and a footer by default.
        /// </summary>
        public bool ShowHeader { get; set; } = true;
        public bool ShowFooter { get; set; } = true;
        public BestFitMode BestFitMode { get; set; }
        /// <summary>
        /// BestFitMode and SearchMode are only stored; LookUpEdit.TryParse here accepts only an
        /// exact DisplayMember match, while the library autocompletes or filters the rows as the
        /// user types, according to SearchMode.
        /// </summary>
        public SearchMode SearchMode { get; set; }
        public int GetDataSourceRowCount() { var list = List; return list == null ? 0 : list.Count; }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemLookUpEdit l && l.Columns != Columns) { Columns.Clear(); Columns.AddRange(l.Columns.ToArray()); DropDownRows = l.DropDownRows; ShowHeader = l.ShowHeader; ShowFooter = l.ShowFooter; }
        }
    }

    public class RepositoryItemDateEdit : RepositoryItemPopupBase
    {
        public RepositoryItemButtonEdit VistaTimeProperties { get; } = new RepositoryItemButtonEdit();
        public override string GetDisplayText(object editValue)
        {
            if (!(editValue is DateTime d)) return NullText;
            if (DisplayFormat.FormatType != FormatType.None && !string.IsNullOrEmpty(DisplayFormat.FormatString)) return DisplayFormat.GetDisplayText(d);
            if (Mask.UseMaskAsDisplayFormat && !string.IsNullOrEmpty(Mask.EditMask)) return base.GetDisplayText(d);
            return d.ToShortDateString();
        }
    }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public decimal MinValue { get; set; }
        public decimal MaxValue { get; set; }
        public decimal Increment { get; set; } = 1m;
        public bool IsFloatValue { get; set; } = true;
        public event SpinEventHandler Spin;
        internal void RaiseSpin(object sender, SpinEventArgs e) => Spin?.Invoke(sender, e);

        /// <summary>Keeps a value inside MinValue..MaxValue; both zero means no limit.</summary>
        public decimal CheckMinMax(decimal value)
        {
            if (MinValue == 0m && MaxValue == 0m) return value;
            return Math.Max(MinValue, Math.Min(MaxValue, value));
        }
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemSpinEdit s) { MinValue = s.MinValue; MaxValue = s.MaxValue; Increment = s.Increment; IsFloatValue = s.IsFloatValue; }
        }
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        ScrollBars scrollBars = ScrollBars.Vertical;
        public ScrollBars ScrollBars { get => scrollBars; set { scrollBars = value; OnPropertiesChanged(); } }
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        string caption = "Check";
        public string Caption { get => caption; set { caption = value; OnPropertiesChanged(); } }
        public bool AutoWidth { get; set; }
        public event EventHandler CheckedChanged;
        internal void RaiseCheckedChanged(object sender) => CheckedChanged?.Invoke(sender, EventArgs.Empty);
        public override void Assign(RepositoryItem item)
        {
            base.Assign(item);
            if (item is RepositoryItemCheckEdit c) caption = c.caption;
        }
    }

    public class RepositoryItemRadioGroup : RepositoryItem
    {
        int columns;
        public RepositoryItemRadioGroup() { Items.Changed += (s, e) => OnPropertiesChanged(); }
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
        public int Columns { get => columns; set { columns = value; OnPropertiesChanged(); } }
    }

    public class RepositoryItemRichTextEdit : RepositoryItem { }

    public class RepositoryItemPictureEdit : RepositoryItem
    {
        PictureSizeMode sizeMode;
        public PictureSizeMode SizeMode { get => sizeMode; set { sizeMode = value; OnPropertiesChanged(); } }
        public PictureStoreMode PictureStoreMode { get; set; }
        /// <summary>
        /// This setting is only stored, and no editor here shows a context menu; the library's
        /// PictureEdit offers one (cut, copy, paste, load, save) when it is true.
        /// </summary>
        public bool ShowMenu { get; set; } = true;
    }
}
