/*
 * Order button that exposes bindable display values: four texts, a height held as a string and a
 * numeric pip total. Each CLR property only wraps GetValue and SetValue on its registered
 * dependency property.
 */
using System.Windows;

namespace PTPresentation.Controls
{
  public partial class MultilegOptionOrderButton
  {
    #region dependency properties
    /// <summary>
    /// Each string property defaults to null, and SetValue rejects any value that is not a string
    /// because the property is registered with typeof(string).
    /// </summary>
    public static DependencyProperty MainTextProperty =
      DependencyProperty.Register("MainText", typeof(string),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(null));

    public static DependencyProperty L1TextProperty =
      DependencyProperty.Register("L1Text", typeof(string),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(null));

    public static DependencyProperty L2TextProperty =
      DependencyProperty.Register("L2Text", typeof(string),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(null));

    public static DependencyProperty LeftOffsetTextProperty =
      DependencyProperty.Register("LeftOffsetText", typeof(string),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(null));

    /// <summary>
    /// Registered as a string rather than a number, so callers pass the height as text.
    /// </summary>
    public static DependencyProperty MainTextHeightProperty =
      DependencyProperty.Register("MainTextHeight", typeof(string),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(null));

    /// <summary>
    /// The default has to be the double literal 0.0, because an int 0 would not match the
    /// registered type.
    /// </summary>
    public static DependencyProperty TotalPipsProperty =
      DependencyProperty.Register("TotalPips", typeof(double),
      typeof(MultilegOptionOrderButton), new PropertyMetadata(0.0));
    #endregion

    public string MainText
    {
      get { return GetValue(MainTextProperty) as string; }
      set { SetValue(MainTextProperty, value); }
    }
    public string MainTextHeight
    {
      get { return GetValue(MainTextHeightProperty) as string; }
      set { SetValue(MainTextHeightProperty, value); }
    }

    public string L1Text
    {
      get { return GetValue(L1TextProperty) as string; }
      set { SetValue(L1TextProperty, value); }
    }

    public string LeftOffsetText
    {
      get { return GetValue(LeftOffsetTextProperty) as string; }
      set { SetValue(LeftOffsetTextProperty, value); }
    }

    public string L2Text
    {
      get { return GetValue(L2TextProperty) as string; }
      set { SetValue(L2TextProperty, value); }
    }

    public double TotalPips
    {
      // The direct cast works because the value is never null; when unset it is 0.0.
      get { return (double)GetValue(TotalPipsProperty); }
      set { SetValue(TotalPipsProperty, value); }
    }

    public MultilegOptionOrderButton()
    {
      InitializeComponent();
    }
  }
}
