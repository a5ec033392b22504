/*
 * Event data carrying the index of the double-clicked symbol, fixed once at construction.
 */
using System;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    public class SymbolDoubleClickEventArgs : EventArgs
    {
        public int SymbolIndex { get; private set; }
        public SymbolDoubleClickEventArgs(int symbolIndex)
        {
            SymbolIndex = symbolIndex;
        }
    }
}
