/*
 * Tracks with three independent flags whether risks, positions and positions for pricing are
 * current. Every flag starts false. Invalidate clears all three, while each On...Recalculated call
 * sets only its own flag.
 */
using EvtaTro.Tools.RiskManager.Model.Data.Scenario;

namespace EvtaTro.Tools.RiskManager.View.Utils
{
    public class CalculationStatus
	{
	    private bool m_RisksValid;
	    private bool m_PositionsValid;
	    private bool m_PositionsForPricingValid;

        /// <summary>
        /// Call this whenever inputs change, so that each result must be recalculated and reported
        /// again before it counts as valid.
        /// </summary>
        public void Invalidate()
		{
            m_PositionsValid = false;
            m_RisksValid = false;
		    m_PositionsForPricingValid = false;
		}

		public void OnRiskRecalculated()
		{
			m_RisksValid = true;
		}

		public void OnPositionsRecalculated()
		{
			m_PositionsValid = true;
		}
		
		public void OnPositionsForPricingRecalculated()
		{
		    m_PositionsForPricingValid = true;
		}

        #region Public

        public bool PositionsValid
		{
			get
			{
				return m_PositionsValid;
			}
		}

		public bool RisksValid
		{
			get
			{
				return m_RisksValid;
			}
		}

		public bool PositionsForPricingValid
		{
		    get
		    {
		        return m_PositionsForPricingValid;
		    }
		}

        #endregion
    }
}
