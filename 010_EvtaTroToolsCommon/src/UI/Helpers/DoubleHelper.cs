/*
 * Compares doubles within a tolerance that is either given directly or derived from a
 * DoubleFormat, where each listed decimal count maps to one unit in its last digit.
 */
using System;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.Helpers
{
    public static class DoubleHelper
    {
        #region Constants

        public const double DEFAULT_EPSILON = 0.00000000001;

        #endregion

        #region AreValuesEqual

        public static bool AreValuesEqual(double value1, double value2, double epsilon)
        {
            // The test is strict: with epsilon 0.01, 1.00 and 1.005 are equal, while values a full
            // epsilon or more apart are not.
            return Math.Abs(value1 - value2) < epsilon;
        }

        public static bool AreValuesEqual(double value1, double value2, DoubleFormat doubleFormat)
        {
            return AreValuesEqual(value1, value2, GetEpsilon(doubleFormat));
        }

        #endregion
        #region GetEpsilon

        private static double GetEpsilon(DoubleFormat doubleFormat)
        {
            switch (doubleFormat)
            {
                case DoubleFormat.ZeroDecimalDigits:
                    return 1;
                case DoubleFormat.TwoDecimalDigits:
                    return 0.01;
                case DoubleFormat.ThreeDecimalDigits:
                    return 0.001;
                case DoubleFormat.FourDecimalDigits:
                    return 0.0001;
                case DoubleFormat.FiveDecimalDigits:
                    return 0.00001;

                // Formats with no listed epsilon, such as Percent or Currency, fall back to
                // DEFAULT_EPSILON.
                default:
                    return DEFAULT_EPSILON;
            }
        }

        #endregion
    }
}
