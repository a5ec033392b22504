/*
 * Holds a numeric value and a title token, each read through a property and changed only through
 * its Set method; the parameterless and title constructors both start the value at 0.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public class ConstantLine
    {
        #region Fields

        private double m_Value;
        /// <summary>
        /// Stays null unless the title constructor or SetTitleToken supplies it.
        /// </summary>
        private string m_TitleToken;

        #endregion

        #region Constructors

        public ConstantLine()
            :this(0)
        {}

        public ConstantLine(double value)
        {
            m_Value = value;
        }

        public ConstantLine(string title)
        :this(0)
        {
            m_TitleToken = title;
        }

        #endregion

        #region Value

        public double Value
        {
            get { return m_Value; }
        }

        public void SetValue(double value)
        {
            m_Value = value;
        }

        #endregion

		#region TitleToken

        public string TitleToken
        {
            get { return m_TitleToken; }
        }

        public void SetTitleToken(string value)
        {
            m_TitleToken = value;
        }
        #endregion
    }
}
