/*
 * Holds one row of the positions grid as nullable cells that stay empty until set, together with
 * the source position, the decimal precision and a fake-row flag. GetOffsetString and
 * GetFilledString format Offset and Filled with SymbolPriceDecimalPlaces, and each returns an
 * empty string when its value is null. Clear empties the displayed cells so the row object can be
 * reused.
 */
using System;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Helpers;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Data
{
  public class PositionsTableRow
  {
    /// <summary>
    /// Set only through the constructor, so a row cannot switch between fake and real after it is
    /// created.
    /// </summary>
    readonly bool m_IsFakeRow;

    public PositionsTableRow() : this(false)
    {
    }

    public PositionsTableRow(bool isFakeRow)
    {
      m_IsFakeRow = isFakeRow;
      HasErrors = false;
    }

    public Position SourcePosition { get; set; }

    public int? Symbol { get; set; }
    public string Tenor { get; set; }
    public DateTime Expiry { get; set; }
    public BuySell? BS { get; set; }
    public Types? Type { get; set; }
    public double? Strike { get; set; }
    public int? Quantity { get; set; }
    public double? Filled { get; set; }
    public double? Offset { get; set; }
    public string OffsetType { get; set; }
    public double? Delta { get; set; }
    public double? Gamma { get; set; }
    public double? Theta { get; set; }
    public double? Vega { get; set; }
    public double? Premium { get; set; }
    public double? Intrinsic { get; set; }
    public double? PL { get; set; }
    public LimitStop LimitStop { get; set; }
    public bool HasErrors { get; set; }
    public int SymbolPriceDecimalPlaces { get; set; }
    public int SymbolStrikeDecimalPlaces { get; set; }
    public bool IsFakeRow
    {
      get { return m_IsFakeRow; }
    }

    public string GetOffsetString()
    {
      if (!Offset.HasValue)
        return string.Empty;

      // The value comes first, then a space and the type; a null OffsetType gives the formatted
      // number followed by a trailing space.
      return string.Format("{0} {1}", FormatHelper.FormatDouble(Offset.Value, SymbolPriceDecimalPlaces), OffsetType);
    }

    public string GetFilledString()
    {
      if (!Filled.HasValue)
        return string.Empty;

      var filledString = FormatHelper.FormatDouble(Filled.Value, SymbolPriceDecimalPlaces);

      // With no limit or stop marker, the formatted price is returned without a prefix.
      if (LimitStop == LimitStop.Undefined)
        return filledString;

      var textPrefix = string.Empty;

      // For a formatted price of 1.25, Limit gives "L 1.25" and Stop gives "S 1.25".
      if (LimitStop == LimitStop.Limit)
        textPrefix = "L";

      if (LimitStop == LimitStop.Stop)
        textPrefix = "S";

      return string.Format("{0} {1}", textPrefix, filledString);
    }

    /// <summary>
    /// Leaves Expiry, SourcePosition, HasErrors, both decimal-place settings and the fake flag
    /// untouched, and resets LimitStop to Undefined along with the nullable cells.
    /// </summary>
    public void Clear()
    {
      Symbol = null;
      Tenor = null;
      BS = null;
      Type = null;
      Strike = null;
      Quantity = null;
      Filled = null;
      Offset = null;
      OffsetType = null;
      Delta = null;
      Gamma = null;
      Theta = null;
      Vega = null;
      Premium = null;
      Intrinsic = null;
      PL = null;
      LimitStop = LimitStop.Undefined;
    }
  }
}
