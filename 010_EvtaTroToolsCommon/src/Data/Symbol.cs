/*
 * Pairs a long symbol name with an optional short one; the one-argument constructor leaves
 * ShortSymbol null.
 */
namespace EvtaTro.Tools.Common.Data
{
    public class Symbol
    {
        public Symbol(string longSymbol)
        {
            LongSymbol = longSymbol;
        }
        public Symbol(string shortSymbol, string longSymbol) : this(longSymbol)
        {
            ShortSymbol = shortSymbol;
        }
        public string ShortSymbol { get; set; }
        public string LongSymbol { get; set; }
    }
}
