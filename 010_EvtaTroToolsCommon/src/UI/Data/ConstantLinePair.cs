/*
 * Groups a left and a right ConstantLine, each created once in the constructor from the given
 * values (zero by default); the getters return those same instances, so callers change values
 * through them.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public class ConstantLinePair
    {
        #region Fields

        private ConstantLine m_Left;
        private ConstantLine m_Right;

		#endregion
		#region Constructors

		public ConstantLinePair()
            : this(0, 0)
        {
            
        }

        public ConstantLinePair(double left, double right)
        {
            m_Left = new ConstantLine(left);
            m_Right = new ConstantLine(right);
        }

        #endregion
        #region Left

        public ConstantLine Left
        {
            get { return m_Left; }
        }

        #endregion
        #region Right

        public ConstantLine Right
        {
            get { return m_Right; }
        }

        #endregion
    }
}
