/*
 * Supplies spin-editor limits for each settings input: a minimum, a maximum and a step. The public
 * static fields hold the numbers, the constructor packs them into one SpinInfo per input, and the
 * indexer hands those entries out. SpinInfo keeps each limit nullable, so a caller can tell an
 * absent limit from zero through MinSet, MaxSet and IncrementSet. SettingsViewModel creates one
 * instance for each spin-edit panel.
 */
using System.Collections.Generic;

namespace EvtaTro.Tools.Common.UI.Controls.Settings
{
    public class SpinHelper
    {
        #region Static

        /// <summary>
        /// Crux runs from -100 to 100 in steps of 0.01, which is 20,000 steps across the full
        /// range.
        /// </summary>
        public static readonly double CruxMax = 100.0;
        public static readonly double CruxMin = -100.0;
        public static readonly double CruxIncrement = 0.01;
        /// <summary>
        /// At-the-money volatility gets a maximum and a step but no minimum in the table built
        /// below.
        /// </summary>
        public static readonly double AtMIncrement = 0.001;
        public static readonly double AtMMax = 100.0;
        /// <summary>
        /// StrikeIncMin (0.0001) is the only positive minimum in this list. The step of 0.005 is
        /// fifty times that minimum.
        /// </summary>
        public static readonly double StrikeIncIncrement = 0.005;
        public static readonly double StrikeIncMax = 100.0;
        public static readonly double StrikeIncMin = 0.0001;
        /// <summary>
        /// With a 1.0 maximum and a 0.0025 step, 400 steps fit below each interest maximum.
        /// </summary>
        public static readonly double DomesticMax = 1.0;
        public static readonly double DomesticIncrement = 0.0025;
        public static readonly double ForeignMax = 1.0;
        public static readonly double ForeignIncrement = 0.0025;
        public static readonly double LowerSlopeMax = 100.0;
        public static readonly double LowerSlopeMin = -100.0;
        public static readonly double LowerSlopeIncrement = 0.1;
        public static readonly double LowerCurveMax = 100.0;
        public static readonly double LowerCurveMin = -100.0;
        public static readonly double LowerCurveIncrement = 0.1;
        public static readonly double UpperSlopeMax = 100.0;
        public static readonly double UpperSlopeMin = -100.0;
        public static readonly double UpperSlopeIncrement = 0.1;
        public static readonly double UpperCurveMax = 100.0;
        public static readonly double UpperCurveMin = -100.0;
        public static readonly double UpperCurveIncrement = 0.1;
        /// <summary>
        /// Spread, like the interests and at-the-money volatility, has only a maximum and a step.
        /// </summary>
        public static readonly double SpreadIncrement = 1.0;
        public static readonly double SpreadMax = 100.0;

        /// <summary>
        /// Each getter reads Nullable.Value, so reading a Min, Max or Increment that was never set
        /// throws InvalidOperationException. Check the matching ...Set property first. Being a
        /// struct, the copy returned by the indexer is separate from the stored one.
        /// </summary>
        public struct SpinInfo
        {
            private double? m_Min;
            private double? m_Max;
            private double? m_Increment;

            public bool MinSet
            {
                get { return m_Min.HasValue; }
            }

            public double Min
            {
                get { return m_Min.Value; }
                set { m_Min = value; }
            }

            public bool MaxSet
            {
                get { return m_Max.HasValue; }
            }

            public double Max
            {
                get { return m_Max.Value; }
                set { m_Max = value; }
            }

            public bool IncrementSet
            {
                get { return m_Increment.HasValue; }
            }

            public double Increment
            {
                get { return m_Increment.Value; }
                set { m_Increment = value; }
            }
        }
        #endregion

        /// <summary>
        /// Filled once in the constructor with ten entries. SettingsInput.NotSpecified and any
        /// input not added there have no entry.
        /// </summary>
        private Dictionary<SettingsInput, SpinInfo> m_SpinInfos;

        public SpinHelper()
        {
            // Dictionary.Add throws on a duplicate key, so each input can appear only once below.
            m_SpinInfos = new Dictionary<SettingsInput, SpinInfo>();

            // Inputs added without a Min (the two interests, at-the-money volatility and Spread)
            // report MinSet as false.
            m_SpinInfos.Add(SettingsInput.DomesticInterest, new SpinInfo
            {
                Max = SpinHelper.DomesticMax,
                Increment = SpinHelper.DomesticIncrement
            });
            m_SpinInfos.Add(SettingsInput.ForeignInterest, new SpinInfo
            {
                Max = SpinHelper.ForeignMax,
                Increment = SpinHelper.ForeignIncrement
            });
            m_SpinInfos.Add(SettingsInput.Crux, new SpinInfo
            {
                Max = SpinHelper.CruxMax,
                Min = SpinHelper.CruxMin,
                Increment = SpinHelper.CruxIncrement
            });
            m_SpinInfos.Add(SettingsInput.AtTheMoneyVolatility, new SpinInfo
            {
                Max = SpinHelper.AtMMax,
                Increment = SpinHelper.AtMIncrement
            });

            m_SpinInfos.Add(SettingsInput.SlopeLower, new SpinInfo
            {
                Max = SpinHelper.LowerSlopeMax,
                Min = SpinHelper.LowerSlopeMin,
                Increment = SpinHelper.LowerSlopeIncrement
            });
            m_SpinInfos.Add(SettingsInput.CurveLower, new SpinInfo
            {
                Max = SpinHelper.LowerCurveMax,
                Min = SpinHelper.LowerCurveMin,
                Increment = SpinHelper.LowerCurveIncrement
            });

            m_SpinInfos.Add(SettingsInput.SlopeUpper, new SpinInfo
            {
                Max = SpinHelper.UpperSlopeMax,
                Min = SpinHelper.UpperSlopeMin,
                Increment = SpinHelper.UpperSlopeIncrement
            });
            m_SpinInfos.Add(SettingsInput.CurveUpper, new SpinInfo
            {
                Max = SpinHelper.UpperCurveMax,
                Min = SpinHelper.UpperCurveMin,
                Increment = SpinHelper.UpperCurveIncrement
            });

            m_SpinInfos.Add(SettingsInput.StrikeIncrement, new SpinInfo
            {
                Max = SpinHelper.StrikeIncMax,
                Min = SpinHelper.StrikeIncMin,
                Increment = SpinHelper.StrikeIncIncrement
            });

            m_SpinInfos.Add(SettingsInput.Spread, new SpinInfo
            {
                Max = SpreadMax,
                Increment = SpreadIncrement
            });
        }

        /// <summary>
        /// Returns a default SpinInfo with none of its three limits set for an input without an
        /// entry, instead of throwing.
        /// </summary>
        public SpinInfo this[SettingsInput input]
        {
            get
            {
                if (!m_SpinInfos.ContainsKey(input))
                {
                    return new SpinInfo();
                }
                return m_SpinInfos[input];
            }
        }
    }
}
