using System.Windows;
using System.Windows.Controls;

namespace PTPresentation.Controls
{
  using Models;

  /// <summary>
  /// user control to filter osi symbols, so only the selected filter symbols will be displayed
  /// </summary>
  public partial class InstrumentGroupFilterControl
  {
    /// <summary>
    /// identifies the FilterSettings dependency property
    /// </summary>
    public static DependencyProperty FilterSettingsProperty =
      DependencyProperty.Register("FilterSettings", typeof(InstrumentGroup),
      typeof(InstrumentGroupFilterControl), new PropertyMetadata(InstrumentGroup.All));

    /// <summary>
    /// set the selected filter symbol
    /// </summary>
    public InstrumentGroup FilterSettings
    {
      get
      {
        // The default is All, so the All radio button starts checked until a value is bound.
        return (InstrumentGroup)GetValue(FilterSettingsProperty);
      }
      set
      {
        // Setting this property is what checks the matching radio button through
        // EnumMatchToBooleanConverter.
        SetValue(FilterSettingsProperty, value);
      }
    }

    /// <summary>
    /// constructor to initialize control
    /// </summary>
    public InstrumentGroupFilterControl()
    {
      InitializeComponent();
    }
  }
}
