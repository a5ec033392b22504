/*
 * Shared sentinel values for positions: a far-future date, a placeholder number and offset-type
 * codes. OFFSET_TYPE_EMPTY is three spaces, not an empty string.
 */
using System;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
    public static class PositionConstants
    {
        public static readonly DateTime MAX_DATE = new DateTime(9999, 1, 1);
        public const double DEFAULT_NUMBER = 999.99;
        public const string OFFSET_TYPE_EMPTY = "   ";
        public const string OFFSET_TYPE_A = "a";
        public const string OFFSET_TYPE_B = "b";
    }

}
