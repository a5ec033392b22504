/*
 * An immutable bid/offer pair of PriceTick values, with a flag marking whether the numbers are
 * volatilities rather than prices. Tick picks the side to read for a trade direction.
 */
using System.ComponentModel;


namespace Models
{
	public struct PricePair : IPricePair, INotifyPropertyChanged
    {
		#region Member Variables

		public event PropertyChangedEventHandler PropertyChanged;

		private readonly PriceTick bid;
		private readonly PriceTick offer;
		private readonly bool isVol;

		#endregion


		#region Constructors

		/// <summary>
		/// </summary>
		/// <param name="bid">Bid</param>
		/// <param name="offer">Offer</param>
		/// <param name="isVol">Is the value a percent or not.</param>
		public PricePair( double bid, double offer, bool isVol )
		{
			// Raw doubles become ticks with direction UNCH, because there is no earlier price to
			// compare with.
			this.bid = new PriceTick( bid );
			this.offer = new PriceTick( offer );
			// A struct constructor must assign every field, so the event field is cleared
			// explicitly.
			this.PropertyChanged = null;
			this.isVol = isVol;
		}
		public PricePair( PriceTick bid, PriceTick offer , bool isVol)
		{
			this.bid = bid;
			this.offer = offer;
			this.isVol = isVol;
			this.PropertyChanged = null;
		}

		#endregion


		#region IPricePair implementation

		public PriceTick Offer { get { return this.offer; } }
		public PriceTick Bid { get { return this.bid; } }
		public bool IsVol { get { return this.isVol; } }

		public PriceTick Tick( Side side )
		{
			// Buy and Offer read the offer; every other Side value reads the bid.
			if ( side == Side.Buy || side == Side.Offer )
				return this.Offer;
			else
				return this.Bid;
		}

		#endregion


		#region Private methods

		private void OnPropertyChanged( string name )
		{
			if ( this.PropertyChanged != null )
				this.PropertyChanged( this, new PropertyChangedEventArgs( name ) );
		}

		#endregion
	}
}
