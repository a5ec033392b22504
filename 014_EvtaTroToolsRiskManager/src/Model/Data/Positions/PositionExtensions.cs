/*
 * Extension helpers for the string-typed PosType, BuySell and TenorName fields of Position. Each
 * type check compares the text, ignoring case, with the name of a member of the Types enum. The
 * Get...Converted methods turn the text into an enum value only after such a check, and throw
 * otherwise. The month helpers build a short date string for the first day of a month in the
 * current year.
 */
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.Helpers;
using System;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    public static class PositionExtensions
    {
        const string BUY = "BUY";
        const string SELL = "SELL";
        const string CASH = "CASH";
        const string CALL = "CALL";

        public static void SetCash(this Position position)
        {
            position.PosType = CASH;
        }

        public static void SetCall(this Position position)
        {
            position.PosType = CALL;
        }

        /// <summary>
        /// Local midnight is converted to UTC before the month is taken. East of UTC this can give
        /// the previous month: in UTC+2, local 1 March 00:00 becomes 28 February 22:00 UTC, which
        /// yields month 2.
        /// </summary>
        public static string ConstructMonthString(this Position position)
        {
            return position.ConstructTenorString(DateTime.Today.ToUniversalTime().Month);
        }

        /// <summary>
        /// month must be 1 to 12, or the DateTime constructor throws ArgumentOutOfRangeException.
        /// The text follows the current culture's short date pattern.
        /// </summary>
        public static string ConstructTenorString(this Position position, int month)
        {
            var year = DateTime.Today.ToUniversalTime().Year;
            var date = new DateTime(year, month, 1);
            return date.ToShortDateString();
        }

        public static bool IsCash(this Position position)
        {
            return IsPositionTypeConvertableTo(Common.Data.Types.Cash, position.PosType);
        }

        public static bool IsCall(this Position position)
        {
            return IsPositionTypeConvertableTo(Common.Data.Types.Call, position.PosType);
        }

        public static bool IsPut(this Position position)
        {
            return IsPositionTypeConvertableTo(Common.Data.Types.Put, position.PosType);
        }

        /// <summary>
        /// True when PosType reads as either Call or Put.
        /// </summary>
        public static bool IsOption(this Position position)
        {
            return IsCall(position) || IsPut(position);
        }

        public static bool IsForward(this Position position)
        {
            return IsPositionTypeConvertableTo(Common.Data.Types.Forward, position.PosType);
        }

        public static bool IsBuySellConvertable(this Position position)
        {
            // Only "BUY" or "SELL" in any letter case count; a null BuySell gives false.
            return BUY.Equals(position.BuySell, StringComparison.OrdinalIgnoreCase)
                   || SELL.Equals(position.BuySell, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Uses the same test as IsBuySellConvertable, so callers can check with that method first
        /// to avoid the exception.
        /// </summary>
        public static BuySell GetBuySellConverted(this Position position)
        {
            if (BUY.Equals(position.BuySell, StringComparison.OrdinalIgnoreCase))
            {
                return BuySell.Buy;
            }
            else if (SELL.Equals(position.BuySell, StringComparison.OrdinalIgnoreCase))
            {
                return BuySell.Sell;
            }
            throw new InvalidOperationException("BuySellConverted cannot be created from " + position.BuySell);
        }

        public static bool IsPosTypeConvertable(this Position position)
        {
            return IsPositionTypeConvertableTo(Common.Data.Types.Call, position.PosType)
                   || IsPositionTypeConvertableTo(Common.Data.Types.Put, position.PosType)
                   || IsPositionTypeConvertableTo(Common.Data.Types.Cash, position.PosType)
                   || IsPositionTypeConvertableTo(Common.Data.Types.Forward, position.PosType);
        }

        public static Common.Data.Types GetPosTypeConverted(this Position position)
        {
            // Enum.Parse alone would also accept other member names or numeric text such as "1".
            // The guard limits conversion to Call, Put, Cash and Forward.
            if (!IsPosTypeConvertable(position))
            {
                throw new ApplicationException("Can not convert to Types enum: " + position.PosType);
            }

            return (Common.Data.Types)Enum.Parse(typeof(Common.Data.Types), position.PosType, true);
        }

        /// <summary>
        /// A null TenorData stores null, while a TenorData whose name is null or empty stores "".
        /// </summary>
        public static void SetTenorName(this Position position, TenorData Tenor)
        {
            if (Tenor != null)
            {
                position.SetTenorName(Tenor.TenorName);
            }
            else
            {
                position.TenorName = null;
            }
        }
        /// <summary>
        /// Null or empty input stores "", never null.
        /// </summary>
        public static void SetTenorName(this Position position, string Tenor)
        {
            if (!string.IsNullOrEmpty(Tenor))
            {
                position.TenorName = Tenor;
            }
            else
            {
                position.TenorName = "";
            }
        }

        /// <summary>
        /// Compares the enum member's name; for example, Types.Call gives "Call", which matches the
        /// "CALL" that SetCall writes.
        /// </summary>
        static bool IsPositionTypeConvertableTo(Common.Data.Types type, string positionType)
        {
            return type.ToString().Equals(positionType, StringComparison.OrdinalIgnoreCase);
        }
    }
}
