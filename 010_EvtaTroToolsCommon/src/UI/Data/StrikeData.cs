/*
 * Strike entry pairing an index with a strike value, shown to lookup editors by index through
 * ILookUpEditData.Value. Both properties have private setters that raise PropertyChanged. Outside
 * code can therefore change an instance only through CopyTo, which pushes this instance's values
 * into another one and lets that one notify its listeners.
 */
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class StrikeData : ILookUpEditData, INotifyPropertyChanged
    {
        public const string ValueProperty = "Value";
        public const string IndexProperty = "Index";

        private int m_Index;
        private double m_Value;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Writes the fields directly, so construction raises no event.
        /// </summary>
        public StrikeData(int index, double value)
        {
            m_Index =index;
            m_Value = value;
        }

        public int Index
        {
            get { return m_Index; }
            private set
            {
                m_Index = value;
                if (PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs(IndexProperty));
                }
            }
        }

        public double Value
        {
            get { return m_Value; }
            private set
            {
                m_Value = value;
                if (PropertyChanged != null)
                {
                    PropertyChanged(this, new PropertyChangedEventArgs(ValueProperty));
                }
            }
        }

        object ILookUpEditData.Value
        {
            get { return Index; }
        }

        /// <summary>
        /// Writes Value before Index, so the target's listeners get the Value notification first,
        /// then the Index one. Both fire even if nothing changed.
        /// </summary>
        public void CopyTo(StrikeData strikeData)
        {
            strikeData.Value = m_Value;
            strikeData.Index = m_Index;
        }
    }
}
