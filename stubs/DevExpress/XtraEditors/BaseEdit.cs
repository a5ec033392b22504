// Stand-in for the DevExpress WinForms editors (DevExpress.XtraEditors, not the vendor's code): base controls and text/button/spin/memo editors on WinForms.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;

namespace DevExpress.XtraEditors
{
    internal static class AppearanceApplier
    {
        public static void Apply(Control c, AppearanceObject a)
        {
            if (a == null) return;
            try { if (a.Options.UseBackColor && !a.BackColor.IsEmpty) c.BackColor = a.BackColor; } catch (ArgumentException) { }
            if (a.Options.UseForeColor && !a.ForeColor.IsEmpty) c.ForeColor = a.ForeColor;
            if (a.Options.UseFont) c.Font = a.Font;
        }
        public static HorizontalAlignment Align(HorzAlignment h) => h == HorzAlignment.Far ? HorizontalAlignment.Right : h == HorzAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
        public static ContentAlignment Content(HorzAlignment h) => h == HorzAlignment.Far ? ContentAlignment.MiddleRight : h == HorzAlignment.Center ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
    }

    public class BaseControl : Control, ISupportLookAndFeel
    {
        StyleController styleController;
        public BaseControl() { SetStyle(ControlStyles.SupportsTransparentBackColor, true); }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public StyleController StyleController { get => styleController; set { styleController = value; OnStyleControllerChanged(); } }
        protected virtual void OnStyleControllerChanged() { if (styleController != null) AppearanceApplier.Apply(this, styleController.Appearance); }
    }

    /// <summary>An editor: EditValue with Changing/Changed events, settings in Properties (looked up by EditorTypeName).</summary>
    public class BaseEdit : BaseControl
    {
        RepositoryItem properties;
        object editValue;
        public event EventHandler EditValueChanged;
        public event ChangingEventHandler EditValueChanging;
        public event InvalidValueExceptionEventHandler InvalidValue;
        public event EventHandler Modified;

        public BaseEdit() { Size = new Size(100, 20); DataBindings.CollectionChanged += OnBindingAdded; }

        /// <summary>Mono's Binding ignores INotifyPropertyChanged of a plain object source: a bound editor rereads its member when the source names it.</summary>
        void OnBindingAdded(object sender, CollectionChangeEventArgs e)
        {
            if (e.Action != CollectionChangeAction.Add || !(e.Element is Binding b) || !(b.DataSource is INotifyPropertyChanged n)) return;
            n.PropertyChanged += (s, a) =>
            {
                if (a.PropertyName != b.BindingMemberInfo.BindingField || DataBindings[b.PropertyName] != b || IsDisposed) return;
                if (IsHandleCreated && InvokeRequired) BeginInvoke(new Action(b.ReadValue)); else b.ReadValue();
            };
        }

        public virtual string EditorTypeName => "BaseEdit";

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public RepositoryItem Properties
        {
            get
            {
                if (properties == null)
                {
                    var info = EditorRegistrationInfo.Default.Editors[EditorTypeName];
                    properties = info != null ? info.CreateRepositoryItem() : new RepositoryItem();
                    properties.OwnerEdit = this;
                    properties.PropertiesChanged += (s, e) => OnPropertiesChanged();
                }
                return properties;
            }
        }

        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); OnPropertiesChanged(); }
        protected virtual void OnPropertiesChanged() { AppearanceApplier.Apply(this, Properties.ReadOnly ? Properties.AppearanceReadOnly : Properties.Appearance); RefreshText(); }

        [Bindable(true)]
        public virtual object EditValue { get => editValue; set => SetEditValue(value, true); }
        public bool IsModified { get; set; }
        public string ErrorText { get; set; } = "";
        public BorderStyles BorderStyle { get => Properties.BorderStyle; set => Properties.BorderStyle = value; }

        /// <summary>Sets the value through EditValueChanging (which may cancel or change it) and raises EditValueChanged.</summary>
        protected internal bool SetEditValue(object value, bool refreshText)
        {
            if (Equals(editValue, value)) { if (refreshText) RefreshText(); return true; }
            var e = new ChangingEventArgs(editValue, value);
            OnEditValueChanging(e);
            if (e.Cancel) { RefreshText(); return false; }
            editValue = e.NewValue;
            IsModified = true;
            if (refreshText) RefreshText();
            OnEditValueChanged();
            return true;
        }

        protected virtual void OnEditValueChanging(ChangingEventArgs e) { Properties.RaiseEditValueChanging(this, e); EditValueChanging?.Invoke(this, e); }
        protected virtual void OnEditValueChanged() { Properties.RaiseEditValueChanged(this, EventArgs.Empty); EditValueChanged?.Invoke(this, EventArgs.Empty); Modified?.Invoke(this, EventArgs.Empty); }

        protected virtual void RefreshText() { base.Text = Properties.GetDisplayText(editValue); Invalidate(); }

        public override string Text { get => Properties.GetDisplayText(editValue); set => EditValue = value; }

        /// <summary>Raises InvalidValue; the handler's ExceptionMode decides whether a message is shown or an exception thrown.</summary>
        protected virtual void OnInvalidValue(string text, Exception ex)
        {
            var e = new InvalidValueExceptionEventArgs(Localizer.Active.GetLocalizedString(StringId.InvalidValueText), ex, text);
            InvalidValue?.Invoke(this, e);
            if (e.ExceptionMode == ExceptionMode.ThrowException) throw ex ?? new FormatException(e.ErrorText);
            // DisplayError only stores ErrorText in this stub; DevExpress shows the error to the
            // user.
            if (e.ExceptionMode == ExceptionMode.DisplayError) ErrorText = e.ErrorText;
            RefreshText();
        }

        /// <summary>
        /// Always true in this stub; in DevExpress, DoValidate runs the editor's validation and
        /// returns false when the value fails it.
        /// </summary>
        public virtual bool DoValidate() => true;
        public virtual void SelectAll() { }
        public virtual void Reset() => EditValue = null;
        public virtual BaseEditViewInfo GetViewInfo() => new BaseEditViewInfo(Properties) { Bounds = Bounds, ClientRect = ClientRectangle };
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Controls.Count == 0) TextRenderer.DrawText(e.Graphics, base.Text, Font, ClientRectangle, ForeColor, TextFormatFlags.VerticalCenter);
        }
    }

    /// <summary>Single-line editor over a TextBox; typed text becomes EditValue of the current value's type.</summary>
    public class TextEdit : BaseEdit
    {
        bool refreshing;
        public TextEdit()
        {
            MaskBox = new TextBox { Dock = DockStyle.Fill, BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle };
            Controls.Add(MaskBox);
            MaskBox.TextChanged += (s, e) => { if (!refreshing) OnMaskBoxTextChanged(); };
            MaskBox.Leave += (s, e) => DoValidate();
            MaskBox.KeyDown += (s, e) => OnMaskBoxKeyDown(e);
            MaskBox.KeyDown += (s, e) => OnKeyDown(e);
            MaskBox.KeyUp += (s, e) => OnKeyUp(e);
            MaskBox.KeyPress += (s, e) => OnKeyPress(e);
            MaskBox.Click += (s, e) => OnClick(e);
            MaskBox.MouseDown += (s, e) => OnMaskBoxMouseDown(e);
            MaskBox.GotFocus += (s, e) => OnGotFocus(e);
        }

        protected internal TextBox MaskBox { get; }
        public override string EditorTypeName => "TextEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        public override string Text { get => MaskBox.Focused ? MaskBox.Text : base.Text; set => EditValue = value; }
        public override void SelectAll() => MaskBox.SelectAll();

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); if (!MaskBox.Focused && MaskBox.CanFocus) MaskBox.Focus(); }
        protected virtual void OnMaskBoxMouseDown(MouseEventArgs e) { }
        protected virtual void OnMaskBoxKeyDown(KeyEventArgs e) { if (e.KeyCode == Keys.Enter) DoValidate(); }

        protected virtual void OnMaskBoxTextChanged()
        {
            // In Buffered mode, typed text reaches EditValue here only through DoValidate (on
            // Enter or on leaving the box); DevExpress applies it after EditValueChangedDelay.
            if (Properties.EditValueChangedFiringMode == EditValueChangedFiringMode.Buffered) return;
            if (TryParse(MaskBox.Text, out object v)) SetEditValue(v, false);
        }

        /// <summary>Turns typed text into a value of the type the editor holds.</summary>
        protected virtual bool TryParse(string text, out object value)
        {
            value = text;
            var culture = Properties.Mask.Culture ?? CultureInfo.CurrentCulture;
            Type t = EditValue?.GetType();
            if (t == null || t == typeof(string) || t == typeof(DBNull)) return true;
            if (text.Length == 0) { value = null; return true; }
            try { value = Convert.ChangeType(text, t, culture); return true; } catch (Exception) { return false; }
        }

        public override bool DoValidate()
        {
            if (!MaskBox.Modified) { RefreshText(); return true; }
            MaskBox.Modified = false;
            if (TryParse(MaskBox.Text, out object v)) { SetEditValue(v, true); return true; }
            OnInvalidValue(MaskBox.Text, new FormatException(MaskBox.Text));
            return false;
        }

        protected override void OnPropertiesChanged()
        {
            var p = Properties;
            MaskBox.ReadOnly = p.ReadOnly;
            MaskBox.BorderStyle = p.BorderStyle == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : p.BorderStyle == BorderStyles.Style3D ? System.Windows.Forms.BorderStyle.Fixed3D : System.Windows.Forms.BorderStyle.FixedSingle;
            var a = p.ReadOnly && (p.AppearanceReadOnly.Options.UseBackColor || p.AppearanceReadOnly.Options.UseForeColor) ? p.AppearanceReadOnly : !Enabled && p.AppearanceDisabled.Options.UseBackColor ? p.AppearanceDisabled : p.Appearance;
            AppearanceApplier.Apply(MaskBox, a);
            if (p.Appearance.Options.UseTextOptions) MaskBox.TextAlign = AppearanceApplier.Align(p.Appearance.TextOptions.HAlignment);
            RefreshText();
        }

        protected override void OnEnabledChanged(EventArgs e) { base.OnEnabledChanged(e); OnPropertiesChanged(); }
        protected override void OnStyleControllerChanged() { base.OnStyleControllerChanged(); if (StyleController != null) AppearanceApplier.Apply(MaskBox, StyleController.Appearance); }

        protected override void RefreshText()
        {
            base.RefreshText();
            refreshing = true;
            try { MaskBox.Text = base.Text; MaskBox.Modified = false; } finally { refreshing = false; }
        }

        public override BaseEditViewInfo GetViewInfo() => new TextEditViewInfo(Properties) { Bounds = Bounds, ClientRect = ClientRectangle, MaskBoxRect = MaskBox.Bounds, Font = MaskBox.Font };
    }

    /// <summary>Text editor with buttons at the right; a click raises ButtonClick.</summary>
    public class ButtonEdit : TextEdit
    {
        readonly FlowLayoutPanel buttonPanel = new FlowLayoutPanel { Dock = DockStyle.Right, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, Margin = Padding.Empty, Padding = Padding.Empty };
        public ButtonEdit() { Controls.Add(buttonPanel); buttonPanel.SendToBack(); MaskBox.BringToFront(); RebuildButtons(); }
        public override string EditorTypeName => "ButtonEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        protected virtual EditorButton[] DefaultButtons => new EditorButton[0];
        protected virtual System.Collections.Generic.IList<EditorButton> ShownButtons => Properties.Buttons.Count > 0 ? (System.Collections.Generic.IList<EditorButton>)Properties.Buttons : DefaultButtons;
        protected virtual bool StackButtons => false;

        protected void RebuildButtons()
        {
            buttonPanel.Controls.Clear();
            buttonPanel.FlowDirection = StackButtons ? FlowDirection.TopDown : FlowDirection.LeftToRight;
            foreach (var b in ShownButtons)
            {
                if (!b.Visible) continue;
                var eb = b;
                // Buttons get a fixed width of 17 pixels in this stub, whereas DevExpress sizes
                // them from the button's own Width setting.
                var btn = new EditorButtonControl(b) { Width = 17, Enabled = !Properties.ReadOnly };
                btn.Click += (s, e) => { if (!Properties.ReadOnly) OnClickButton(eb); };
                buttonPanel.Controls.Add(btn);
            }
            buttonPanel.Visible = buttonPanel.Controls.Count > 0;
            SizeButtons();
        }

        void SizeButtons()
        {
            int h = Math.Max(ClientSize.Height, 8);
            foreach (Control c in buttonPanel.Controls) c.Height = StackButtons ? h / 2 : h;
        }

        protected virtual void OnClickButton(EditorButton button) { }
        protected override void OnPropertiesChanged() { base.OnPropertiesChanged(); RebuildButtons(); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); SizeButtons(); }
    }

    /// <summary>One editor button, drawn as an arrow.</summary>
    internal class EditorButtonControl : Button
    {
        readonly EditorButton button;
        public EditorButtonControl(EditorButton button) { this.button = button; Margin = Padding.Empty; TabStop = false; }
        /// <summary>
        /// Every kind other than SpinUp is drawn as a down arrow here; DevExpress draws each
        /// predefined button kind with its own glyph.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) =>
            ControlPaint.DrawScrollButton(e.Graphics, ClientRectangle, button.Kind == ButtonPredefines.SpinUp ? ScrollButton.Up : ScrollButton.Down, Enabled ? ButtonState.Normal : ButtonState.Inactive);
    }

    public class BaseSpinEdit : ButtonEdit
    {
        public event SpinEventHandler Spin { add => Properties.Spin += value; remove => Properties.Spin -= value; }
        public override string EditorTypeName => "SpinEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
        protected override EditorButton[] DefaultButtons => new[] { new EditorButton(ButtonPredefines.SpinUp), new EditorButton(ButtonPredefines.SpinDown) };
        /// <summary>A spin editor shows its up/down pair unless every listed button is hidden.</summary>
        protected override System.Collections.Generic.IList<EditorButton> ShownButtons => Properties.Buttons.Count > 0 && Properties.Buttons.All(b => !b.Visible) ? new EditorButton[0] : DefaultButtons;
        protected override bool StackButtons => true;

        protected override void OnClickButton(EditorButton button) => DoSpin(button.Kind == ButtonPredefines.SpinUp);
        protected override void OnMaskBoxKeyDown(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Up || e.KeyCode == Keys.Down) { DoSpin(e.KeyCode == Keys.Up); e.Handled = true; }
            else base.OnMaskBoxKeyDown(e);
        }
        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); if (e.Delta != 0 && Focused) DoSpin(e.Delta > 0); }

        /// <summary>Raises Spin; when no handler marks it handled, steps the value by Increment.</summary>
        protected virtual void DoSpin(bool isUp)
        {
            if (Properties.ReadOnly) return;
            DoValidate();
            var e = new SpinEventArgs(isUp);
            Properties.RaiseSpin(this, e);
            if (!e.Handled) OnSpinStep(isUp);
        }
        protected virtual void OnSpinStep(bool isUp) { }
    }

    /// <summary>Numeric editor: EditValue and Value are decimals; what the user types or spins is kept within MinValue..MaxValue, values set in code are kept as set.</summary>
    public class SpinEdit : BaseSpinEdit
    {
        public event EventHandler ValueChanged;
        public SpinEdit() { base.EditValue = 0m; }
        protected override void OnEditValueChanged() { base.OnEditValueChanged(); ValueChanged?.Invoke(this, EventArgs.Empty); }
        public override string EditorTypeName => "SpinEdit";
        public decimal Value { get => EditValue == null || EditValue is DBNull ? 0m : Convert.ToDecimal(EditValue); set => EditValue = value; }
        public override object EditValue
        {
            get => base.EditValue;
            set => base.EditValue = value == null || value is DBNull ? value : (object)ToDecimal(value);
        }
        static decimal ToDecimal(object v) => v is string s ? decimal.Parse(s, CultureInfo.CurrentCulture) : Convert.ToDecimal(v, CultureInfo.CurrentCulture);
        protected override void OnSpinStep(bool isUp) => Value = Properties.CheckMinMax(Value + (isUp ? Properties.Increment : -Properties.Increment));
        protected override bool TryParse(string text, out object value)
        {
            value = null;
            if (text.Trim().Length == 0) return true;
            var culture = Properties.Mask.Culture ?? CultureInfo.CurrentCulture;
            bool percent = Properties.Mask.EditMask.StartsWith("p", StringComparison.OrdinalIgnoreCase); // a percent mask: 10 typed is 10 %, the value 0.1
            if (!decimal.TryParse(percent ? text.Replace(culture.NumberFormat.PercentSymbol, "") : text, NumberStyles.Any, culture, out decimal d)) return false;
            if (percent) d /= 100m;
            if (!Properties.IsFloatValue) d = Math.Round(d);
            value = Properties.CheckMinMax(d);
            return true;
        }
        protected override void OnPropertiesChanged()
        {
            base.OnPropertiesChanged();
            if (!Properties.Appearance.Options.UseTextOptions) MaskBox.TextAlign = HorizontalAlignment.Right;
        }
    }

    public class MemoEdit : TextEdit
    {
        public MemoEdit() { MaskBox.Multiline = true; MaskBox.ScrollBars = ScrollBars.Vertical; MaskBox.AcceptsReturn = true; Size = new Size(100, 96); }
        public override string EditorTypeName => "MemoEdit";
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        protected override void OnPropertiesChanged() { base.OnPropertiesChanged(); MaskBox.ScrollBars = Properties.ScrollBars; }
        protected override void OnMaskBoxKeyDown(KeyEventArgs e) { }
        public override BaseEditViewInfo GetViewInfo() => new MemoEditViewInfo(Properties) { Bounds = Bounds, ClientRect = ClientRectangle, MaskBoxRect = MaskBox.ClientRectangle, Font = MaskBox.Font };
    }
}
