/*
 * Lookup item for a symbol. The caption is the display text, the integer Value identifies the
 * item, and Symbol holds a separate string fixed at construction.
 */
using System.Linq;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class SymbolData : LookUpEditItem<int>
    {
        private readonly string m_Symbol;

        /// <summary>
        /// The shorter constructors default Value to 0 and Symbol to an empty string.
        /// </summary>
        public SymbolData(string caption) : this(caption, 0, "")
        {
        }

        public SymbolData(string caption, int value) : this(caption, value, "")
        {
        }

        public SymbolData(string caption, int value, string symbol) : base(value, caption)
        {
            m_Symbol = symbol;
        }

        public string Caption
        {
            get { return DisplayText; }
        }

        public string Symbol
        {
            get { return m_Symbol; }
        }

        /// <summary>
        /// Changes Value through the protected setter, which raises no PropertyChanged.
        /// </summary>
        public void ResetValue(int value)
        {
            Value = value;
        }

        /// <summary>
        /// Does not use the current instance at all. Single throws InvalidOperationException when
        /// no symbol, or more than one symbol, has that value.
        /// </summary>
        public SymbolData GetSymbolByIndex(int symbolIndex, SymbolData[] Symbols)
        {
            return Symbols.Where(s => s.Value == symbolIndex).Single();
        }
    }
}
