/*
 * Supplies fixed or random pricing settings in place of a live source. Interest rates, crux,
 * strike increment, minimum spread and days to expire are constants. The at-the-money value is
 * looked up from the stored tenor string. The slope and curve values are new random draws on each
 * call. Both constructors store a symbol and a tenor string; the DateTime overload uses the
 * expiry's ToString text as the tenor.
 */
using System;

namespace EvtaTro.Tools.Common.Services.FxPricesSettings
{
  class PricesSettingsMockService : IPricesSettingsService
  {
    private string m_Symbol;
    private readonly string m_Tenor;
    private readonly Random m_Random = new Random();

    public PricesSettingsMockService(string symbol, string Tenor)
    {
      m_Symbol = symbol;
      m_Tenor = Tenor;
    }

    public PricesSettingsMockService(string symbol, DateTime expiry)
    {
      m_Symbol = symbol;
      m_Tenor = expiry.ToString();
    }

    /// <summary>
    /// Returns the current UTC time on every call, not a date derived from the tenor.
    /// </summary>
    public DateTime GetExpirationDate()
    {
      return DateTime.UtcNow;
    }

    public double GetDomesticInterest()
    {
      return 0.0125;
    }

    public double GetForeignInterest()
    {
      return 0.02205;
    }

    public double GetCrux()
    {
      return 6;
    }

    /// <summary>
    /// Only the strings "1" to "12" are keys; any other tenor text returns 0. Example: a service
    /// built with tenor "10" returns 0.195.
    /// </summary>
    public double GetAtTheMoney()
    {
      switch (m_Tenor)
      {
        case "1":
          return 0.165;
        case "2":
          return 0.155;
        case "3":
          return 0.145;
        case "4":
          return 0.125;
        case "5":
          return 0.115;
        case "6":
          return 0.175;
        case "7":
          return 0.175;
        case "8":
          return 0.175;
        case "9":
          return 0.175;
        case "10":
          return 0.195;
        case "11":
          return 0.185;
        case "12":
          return 0.175;
        default:
          return 0;
      }
    }

    /// <summary>
    /// NextDouble lies in [0, 1), so this lies in [0, 0.05) and differs between calls; the upper
    /// slope lies in [0, 0.1) and both curves in [0, 0.4).
    /// </summary>
    public double GetSlopeLower()
    {
      return 0.05*m_Random.NextDouble();
    }

    public double GetSlopeUpper()
    {
      return 0.1*m_Random.NextDouble();
    }

    public double GetCurveLower()
    {
      return 0.4*m_Random.NextDouble();
    }

    public double GetCurveUpper()
    {
      return 0.4*m_Random.NextDouble();
    }

    public double GetStrikeIncrement()
    {
      return 0.005;
    }

    public double GetMinimumSpread()
    {
      return 0;
    }

    /// <summary>
    /// serverTime is ignored and the same value comes back every time.
    /// </summary>
    public double GetDaysToExpire(DateTime serverTime)
    {
      return 54.9993;
    }
  }
}
