namespace EvtaTro.Tools.RiskManager.Model.Data
{
  /// <summary>
  /// Enum representing the actual data type for the risk manager view.
  /// </summary>
  public enum RiskDataType
  {
    /// <summary>
    /// The combined data type.
    /// </summary>
    Combined,
    /// <summary>
    /// The actual data type.
    /// </summary>
    Actual,
    /// <summary>
    /// The simulated data type.
    /// </summary>
    Simulated,
    Both = Combined
  }
}
