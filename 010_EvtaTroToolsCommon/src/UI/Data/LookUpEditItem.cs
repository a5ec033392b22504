/*
 * Generic lookup item pairing a typed value with display text. Only changes to DisplayText raise
 * PropertyChanged. The untyped ILookUpEditData.Value returns the same value as an object, so
 * editors can handle all items alike.
 */
using System.ComponentModel;

namespace EvtaTro.Tools.Common.UI.Data
{
    public class LookUpEditItem<TValue>: ILookUpEditData, INotifyPropertyChanged
    {
        public const string ValueProperty = "Value";
        public const string DisplayMemberProperty = "DisplayText";

        private TValue m_Value;
        /// <summary>
        /// Being protected, a subclass writing this field directly skips the PropertyChanged that
        /// the DisplayText setter raises.
        /// </summary>
        protected string m_DisplayText;

        public event PropertyChangedEventHandler PropertyChanged;

        public LookUpEditItem(TValue value, string displayText)
        {
            m_Value = value;
            m_DisplayText = displayText;
        }

        public TValue Value
        {
            get { return m_Value; }
            // This setter raises no PropertyChanged, so a Value change made by a subclass, as in
            // SymbolData.ResetValue, is not reported to listeners.
            protected set { m_Value = value; }
        }

        public string DisplayText
        {
            get { return m_DisplayText; }
            set
            {
                m_DisplayText = value;
                OnPropertyChanged(DisplayMemberProperty);
            }
        }

        object ILookUpEditData.Value
        {
            get { return m_Value; }
        }

        protected void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
