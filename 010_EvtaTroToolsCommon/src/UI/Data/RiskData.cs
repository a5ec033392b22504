/*
 * Immutable risk value whose display format string is resolved once from a DoubleFormat at
 * construction. Every formatting call ends in the private ToString(string, IFormatProvider). Calls
 * that give no format use RiskFormat, and calls that give no culture use the current thread's UI
 * culture. Equality and the hash code look only at Value, so entries with a different Index,
 * format or custom flag still compare equal.
 */
using System;
using System.Globalization;
using System.Threading;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class RiskData
    {
        public readonly int Index;
        public readonly double Value;
        public readonly string RiskFormat;
        public readonly bool IsCustomInput;

        /// <summary>
        /// Defaults IsCustomInput to false.
        /// </summary>
        public RiskData(int index, double value, DoubleFormat format) : this(index, value, format, false)
        {
        }

        public RiskData(int index, double value, DoubleFormat format, bool isCustom)
        {
            Index = index;
            Value = value;
            RiskFormat = Helpers.FormatHelper.GetFormatString(format);
            IsCustomInput = isCustom;
        }

        /// <summary>
        /// Read on every call, so output follows the calling thread's UI culture at that moment.
        /// </summary>
        private CultureInfo m_Culture
        {
            get { return Thread.CurrentThread.CurrentUICulture; }
        }

        public override string ToString()
        {
            return ToString(m_Culture);
        }
        
        public override bool Equals(object obj)
        {
            return Equals(obj as RiskData);
        }
        
        /// <summary>
        /// Depends on Value alone, which keeps it consistent with Equals.
        /// </summary>
        public override int GetHashCode()
        {
            return ((17 * 023) + Value.GetHashCode());
        }

        public string ToString(string format)
        {
            return ToString(format, m_Culture);
        }

        public string ToString(CultureInfo culture)
        {
            return ToString(culture.NumberFormat);
        }

        public string ToString(string format, CultureInfo culture)
        {
            return ToString(format, culture.NumberFormat);
        }
        
        public bool Equals(RiskData obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Uses exact == with no tolerance and without RiskFormat, so two values that print the
            // same can still compare unequal.
            return obj.Value == Value;
        }

        private string ToString(IFormatProvider provider)
        {
            return ToString(RiskFormat, provider);
        }

        private string ToString(string format, IFormatProvider provider)
        {
            return Value.ToString(format, provider);
        }
    }
}
