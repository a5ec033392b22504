/*
 * A Quote over an Option instrument that also carries the option chain, expiry time, tenor and the
 * index of the at-the-money strike. That index is found once in the constructor from the midpoint
 * of bid and offer.
 */
using System;


namespace Models
{
	public class OptionQuote<U> : Quote<Option<U>> , IPTOptionQuote where U : Underlying
	{
		#region Member Variables

		private string daysToExpiry = String.Empty;
		private DateTime expiryTime = DateTime.MinValue;

		#endregion

		#region Constructor
		public OptionQuote( QuoteRequest<Option<U>> request, PriceTick bid, PriceTick offer, System.Collections.Generic.IList<OptionChainItem> optionChain, DateTime stime, string tenor ) :base( request, bid, offer )
		{
			OptionChain = optionChain;
			ExpiryTime = stime;
            Tenor = tenor;
			double midPoint = 0;

			midPoint = (bid.Price + offer.Price) / 2;			

			int atTheMoneyIndex = 0;
			if ( optionChain != null )
			{
				// Walks down from the second-to-last strike and stops at the first one at or below
				// the midpoint. The last item is never picked, and 0 is kept when no strike
				// qualifies or the chain has fewer than two items. Example: strikes 1.0, 1.1, 1.2,
				// 1.3 with bid 1.14 and offer 1.16 give a midpoint of 1.15; index 2 (1.2) fails
				// and index 1 (1.1) passes, so AtTheMoneyIndex is 1.
				for ( int i = optionChain.Count - 2 ; i >= 0 ; i-- )
				{
					OptionChainItem item = optionChain[i];
					OptionChainItem nextItem = optionChain[i + 1];

					if ( item.Strike <= midPoint )
					{
						atTheMoneyIndex = i;
						break;
					}
				}
			}
			AtTheMoneyIndex = atTheMoneyIndex;
		}

        #endregion

        #region Props

		/// <summary>
		/// Returns the tenor.
		/// </summary>
		public string Tenor { get;private set; }
		/// <summary>
		/// Index of the current at the money strike.
		/// </summary>
		public int AtTheMoneyIndex { get; private set; }
		/// <summary>
		/// Option chain for this option.
		/// </summary>
		public System.Collections.Generic.IList<OptionChainItem> OptionChain { get;private set; }
		/// <summary>
		/// Expiry time.
		/// </summary>
		public DateTime ExpiryTime { get { return expiryTime; } set { expiryTime = value; this.OnPropertyChanged( "ExpiryTime" ); } }
		/// <summary>
		/// Days to expiry.
		/// </summary>
		public string DaysToExpiry { get { return daysToExpiry; } set { daysToExpiry = value; this.OnPropertyChanged( "DaysToExpiry" ); } }
		
		#endregion
	}
}
