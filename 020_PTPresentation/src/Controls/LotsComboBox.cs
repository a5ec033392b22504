/*
 * Editable combo box for a whole number of lots: the inner text box keeps only digits, is clamped
 * to LotSizeMax, and pushes its text to the Text binding source on edits, on Enter and on numeric
 * selections. OnApplyTemplate finds the template's text box, applies MaxLength and hooks the digit
 * filter, so none of this works before the template is applied. A bubbling TextChanged routed
 * event is raised after accepted edits and after each selection change.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace PTPresentation.Controls
{
  public class LotsComboBox : ComboBox
  {
    #region ComboBox extended implementation

    public static readonly RoutedEvent TextChangedEvent =
      EventManager.RegisterRoutedEvent("TextChanged", RoutingStrategy.Bubble,
      typeof(RoutedEventHandler), typeof(LotsComboBox));
    public event RoutedEventHandler TextChanged
    {
      add { AddHandler(TextChangedEvent, value); }
      remove { RemoveHandler(TextChangedEvent, value); }
    }
    private void RaiseTextChangedEvent()
    {
      RoutedEventArgs newEventArgs = new RoutedEventArgs(LotsComboBox.TextChangedEvent);
      RaiseEvent(newEventArgs);
    }

    public LotsComboBox()
      : base()
    {
      // Text search is off so typed digits do not jump to a matching item; the MaxLength set here
      // finds no text box yet, and OnApplyTemplate applies it later.
      this.IsTextSearchEnabled = false;
      IsEditable = true;
      MaxLength = 10;
      LotSizeMax = 100;
    }
    private void editTextBox_TextChanged(object sender, TextChangedEventArgs e)
    {
      // Strips every non-digit, so "1a5" becomes "15"; assigning Text here can raise TextChanged
      // again with the filtered text.
      EditableTextBox.Text = Regex.Replace(((TextBox)sender).Text, "[^0-9]", "");
      long lots;
      if (long.TryParse(EditableTextBox.Text, out lots))
      {
        // With LotSizeMax 100, typing 250 sets the text to 100, clears the selection and returns
        // before the binding update and the event; text that does not parse, such as an empty box,
        // is not clamped.
        if (lots > LotSizeMax)
        {
          EditableTextBox.Text = LotSizeMax.ToString();
          SelectedIndex = -1;
          return;
        }
      }
      UpdateDataSource();
      RaiseTextChangedEvent();
    }

    protected override void OnInitialized(EventArgs e)
    {
      base.OnInitialized(e);
    }

    #region MaxLength implementation

    /// <summary>
    /// Gets/sets the MaxLength property for the Text property. By default the value of this property is set to <see cref="int.MaxValue"/>
    /// </summary>
    [Description("Maximum length of the text in the LotsComboBox.")]
    [Category("LotsComboBox ComboBox")]
    [DefaultValue(int.MaxValue),]
    public int MaxLength
    {
      [DebuggerStepThrough]
      get { return (int)GetValue(MaxLengthProperty); }
      [DebuggerStepThrough]
      set
      {
        SetValue(MaxLengthProperty, value);
        ApplyMaxLength();
      }
    }

    #endregion

    #region LotSizeMax

    /// <summary>
    /// identifies the LotSizeMax dependency property
    /// </summary>
    public static readonly DependencyProperty LotSizeMaxProperty =
      DependencyProperty.Register("LotSizeMax", typeof(long), typeof(LotsComboBox), new UIPropertyMetadata(100L));

    /// <summary>
    ///  Value of the maximum possible amount of lots that can be entered into the ComboBox
    /// </summary>
    public long LotSizeMax
    {
      get { return (long)GetValue(LotSizeMaxProperty); }
      set { SetValue(LotSizeMaxProperty, value); }
    }

    #endregion

    /// <summary>
    /// Gets the inner TextBox within the ComboBox
    /// </summary>
    protected TextBox EditableTextBox => GetTemplateChild("PART_EditableTextBox") as TextBox;

    public override void OnApplyTemplate()
    {
      base.OnApplyTemplate();
      ApplyMaxLength();
      TextBox editableTextBox = EditableTextBox;

      if (editableTextBox != null)
      {
        editableTextBox.HorizontalContentAlignment = HorizontalAlignment.Right;
        editableTextBox.TextChanged += new TextChangedEventHandler(editTextBox_TextChanged);
      }
    }

    protected override void OnKeyUp(KeyEventArgs e)
    {
      base.OnKeyUp(e);
      if (e.Key == Key.Enter || e.Key == Key.Return)
      {
        UpdateDataSource();
      }
    }

    protected override void OnSelectionChanged(SelectionChangedEventArgs e)
    {
      int val;
      // Only items whose text parses as an int replace the edit text, but the event is raised for
      // every selection change, including the reset to -1 done by the clamp.
      if (SelectedItem != null && int.TryParse(SelectedItem.ToString(), out val))
      {
        EditableTextBox.Text = Regex.Replace(SelectedItem.ToString(), "[^0-9]", "");
        UpdateDataSource();
      }

      RaiseTextChangedEvent();
    }
    #endregion


    private void ApplyMaxLength()
    {
      if (EditableTextBox != null)
        EditableTextBox.MaxLength = MaxLength;
    }
    public static readonly DependencyProperty MaxLengthProperty =
      DependencyProperty.Register("MaxLength", typeof(int), typeof(LotsComboBox), new UIPropertyMetadata(int.MaxValue));

    /// <summary>
    /// Force the databinding expression on the Text property to be updated.
    /// </summary>
    private void UpdateDataSource()
    {
      // Pushes Text to the source at once, whatever the binding's update trigger is; with no
      // binding on Text it does nothing.
      BindingExpression be = GetBindingExpression(TextProperty);

      if (be != null)
      {
        be.UpdateSource();
      }
    }
  }
}
