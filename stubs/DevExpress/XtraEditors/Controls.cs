// Stand-in for DevExpress.XtraEditors.Controls of the DevExpress WinForms library (not the vendor's code): editor enums, event args, item collections, localizer.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using DevExpress.Utils;

namespace DevExpress.XtraEditors.Controls
{
    public enum BorderStyles { Default, NoBorder, Simple, Flat, Style3D }
    public enum ButtonPredefines { Combo, DropDown, SpinUp, SpinDown }
    public enum EditValueChangedFiringMode { Default, Buffered }
    public enum ExceptionMode { DisplayError, ThrowException, Ignore }
    public enum PopupCloseMode { Normal, Cancel }
    public enum BestFitMode { None, BestFitResizePopup }
    public enum PictureSizeMode { Clip, Squeeze }
    public enum PictureStoreMode { Default, Image }
    public enum SearchMode { AutoComplete, OnlyInPopup }
    public enum StringId { None, DateEditToday, DateEditClear, InvalidValueText }

    public class ChangingEventArgs : System.ComponentModel.CancelEventArgs
    {
        public ChangingEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; }
    }
    public delegate void ChangingEventHandler(object sender, ChangingEventArgs e);

    public class SpinEventArgs : EventArgs
    {
        public SpinEventArgs(bool isSpinUp) { IsSpinUp = isSpinUp; }
        public bool IsSpinUp { get; }
        public bool Handled { get; set; }
    }
    public delegate void SpinEventHandler(object sender, SpinEventArgs e);

    public class InvalidValueExceptionEventArgs : EventArgs
    {
        public InvalidValueExceptionEventArgs(string errorText, Exception exception, object value) { ErrorText = errorText; Exception = exception; Value = value; }
        public string ErrorText { get; set; }
        public Exception Exception { get; }
        public object Value { get; }
        public ExceptionMode ExceptionMode { get; set; }
    }
    public delegate void InvalidValueExceptionEventHandler(object sender, InvalidValueExceptionEventArgs e);

    public class ClosedEventArgs : EventArgs
    {
        public ClosedEventArgs(PopupCloseMode closeMode) { CloseMode = closeMode; }
        public PopupCloseMode CloseMode { get; }
    }
    public delegate void ClosedEventHandler(object sender, ClosedEventArgs e);

    public class EditorButton : INotifyPropertyChanged
    {
        bool visible = true;
        public event PropertyChangedEventHandler PropertyChanged;
        public EditorButton() : this(ButtonPredefines.Combo) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        public ButtonPredefines Kind { get; set; }
        public bool Visible { get => visible; set { visible = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Visible))); } }
    }

    public class EditorButtonCollection : ChangedCollection<EditorButton>
    {
        public void AddRange(EditorButton[] buttons) => AddItems(buttons);
    }

    /// <summary>Base of the editor item lists: raises Changed so the owning editor refreshes.</summary>
    public class ChangedCollection<T> : Collection<T>
    {
        internal event EventHandler Changed;
        int lockCount;
        protected void OnChanged() { if (lockCount == 0) Changed?.Invoke(this, EventArgs.Empty); }
        public void BeginUpdate() => lockCount++;
        public void EndUpdate() { if (--lockCount <= 0) { lockCount = 0; OnChanged(); } }
        protected void AddItems(IEnumerable items) { BeginUpdate(); try { foreach (T i in items) Add(i); } finally { EndUpdate(); } }
        void ItemChanged(object sender, PropertyChangedEventArgs e) => OnChanged();
        void Hook(T item, bool on)
        {
            if (!(item is INotifyPropertyChanged n)) return;
            if (on) n.PropertyChanged += ItemChanged; else n.PropertyChanged -= ItemChanged;
        }
        protected override void InsertItem(int index, T item) { base.InsertItem(index, item); Hook(item, true); OnChanged(); }
        protected override void RemoveItem(int index) { Hook(this[index], false); base.RemoveItem(index); OnChanged(); }
        protected override void ClearItems() { foreach (var i in this) Hook(i, false); base.ClearItems(); OnChanged(); }
        protected override void SetItem(int index, T item) { Hook(this[index], false); base.SetItem(index, item); Hook(item, true); OnChanged(); }
    }

    public class ComboBoxItemCollection : ChangedCollection<object>
    {
        public void AddRange(ICollection items) => AddItems(items);
    }

    public class RadioGroupItem : INotifyPropertyChanged
    {
        bool enabled = true;
        public event PropertyChangedEventHandler PropertyChanged;
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public object Value { get; set; }
        public string Description { get; set; } = "";
        public bool Enabled { get => enabled; set { enabled = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Enabled))); } }
    }

    public class RadioGroupItemCollection : ChangedCollection<RadioGroupItem>
    {
        public void AddRange(RadioGroupItem[] items) => AddItems(items);
        public int GetItemIndexByValue(object value) { for (int i = 0; i < Count; i++) if (Equals(this[i].Value, value)) return i; return -1; }
        public RadioGroupItem GetItemByValue(object value) { int i = GetItemIndexByValue(value); return i < 0 ? null : this[i]; }
    }

    public class LookUpColumnInfo
    {
        public LookUpColumnInfo(string fieldName) { FieldName = fieldName; }
        public string FieldName { get; set; }
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
        public HorzAlignment Alignment { get; set; }
    }

    public class LookUpColumnInfoCollection : ChangedCollection<LookUpColumnInfo>
    {
        public void AddRange(LookUpColumnInfo[] items) => AddItems(items);
    }

    /// <summary>Texts the editors show; Active can be replaced to translate them.</summary>
    public class Localizer
    {
        static Localizer active;
        public static Localizer Active { get => active ?? (active = new Localizer()); set => active = value; }
        public virtual string GetLocalizedString(StringId id)
        {
            switch (id)
            {
                case StringId.DateEditToday: return "Today";
                case StringId.DateEditClear: return "Clear";
                case StringId.InvalidValueText: return "Invalid Value";
                // Only the three ids above have a text in this stub, so None or any other id gives
                // an empty string, unlike DevExpress, where the editors' localizer has a default
                // English text for each of its many ids.
                default: return "";
            }
        }
    }
}
