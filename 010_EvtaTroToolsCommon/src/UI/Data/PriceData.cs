/*
 * Immutable price entry pairing an integer position with a price. Lookup editors see the index,
 * not the price, through ILookUpEditData.Value, so items are identified by position.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public class PriceData : ILookUpEditData
    {
        public const string IndexProperty = "Index";
        public const string ValueProperty = "Value";

        private readonly int m_Index;
        private readonly double m_Value;
    
        object ILookUpEditData.Value
        {
            get { return Index; }
        }

        public int Index
        {
            get { return m_Index; }
        }

        public double Value
        {
            get { return m_Value; }
        }

        public PriceData(int index, double value)
        {
            m_Index = index;
            m_Value = value;
        }
    }
}
