/*
 * A mutable x/y pair for chart data. XProperty and YProperty hold the property names as strings,
 * and X and Y are virtual so a subclass can override them.
 */
namespace EvtaTro.Tools.Common.UI.Data
{
    public class ChartSeriesPoint
    {
        public const string XProperty = "X";
        public const string YProperty = "Y";

        private double m_X;
        private double m_Y;
    
        public ChartSeriesPoint(double x, double y)
        {
            m_X = x;
            m_Y = y;
        }  
       
        public virtual double X
        {
            get { return m_X; }
            set { m_X = value; }
        }

        public virtual double Y
        {
            get { return m_Y; }
            set { m_Y = value; }
        }
    }
}
