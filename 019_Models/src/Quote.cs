/*
 * BaseQuote pairs a quote request with the bid and offer returned for it, and reads the instrument
 * and amount through that request. Quote<I> adds typed views of Request and Instrument for a
 * concrete instrument type.
 */
namespace Models
{
	public abstract class BaseQuote : IPricePair, IQuote
	{
		#region Member Variables

		public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

		#endregion


		#region Constructor

		public BaseQuote( IQuoteRequest request, PriceTick bid, PriceTick offer )
		{
			this.request = request;
			// The stored pair is marked as not volatility, so IsVol is false for every quote built
			// through this constructor.
			prices = new PricePair( bid, offer,false );
		}

		#endregion


		#region Methods
		
		public PriceTick Tick( Side side )
		{
			// Same side rule as PricePair.Tick: Buy or Offer reads the offer, anything else the
			// bid.
			if ( side == Side.Buy || side == Side.Offer )
				return this.Offer;
			else
				return this.Bid;
		}

		protected void OnPropertyChanged( string name )
		{
			if ( this.PropertyChanged != null )
				this.PropertyChanged( this, new System.ComponentModel.PropertyChangedEventArgs( name ) );
		}

		#endregion


		#region Methods (static)

		/// <summary>
		/// Check if the bid or ask is valid. They are not valid if they are "Inf" or "NaN"
		/// </summary>
		/// <param name="bidAsk"></param>
		/// <returns></returns>
		public static bool IsBidAskValid( double bidAsk )
		{
			// Rejects NaN and both infinities; any finite value, including zero or a negative
			// number, counts as valid.
			return !double.IsNaN( bidAsk ) && !double.IsNegativeInfinity( bidAsk ) && !double.IsPositiveInfinity( bidAsk );
		}

		#endregion


		#region IQuote implementation

		private readonly IQuoteRequest request;
		private readonly PricePair prices;

		public IQuoteRequest Request { get {return request; } }
		public Instrument Instrument { get { return request.Instrument; } }
		public ulong Amount { get { return request.Amount; } }
		public PriceTick Offer { get{ return prices.Offer; } }
		public PriceTick Bid { get { return prices.Bid; } }
		public bool IsVol { get { return prices.IsVol; } }

		#endregion
	}

	public class Quote<I> : BaseQuote where I : Instrument
	{
		#region Constructor

		public Quote( QuoteRequest<I> request, PriceTick bid, PriceTick offer ) : base( request, bid, offer )
		{
		}
		#endregion

		#region Properties

		/// <summary>
		/// This cast succeeds because the constructor only accepts a QuoteRequest&lt;I&gt;, and
		/// Instrument below relies on that request holding an I.
		/// </summary>
		public new QuoteRequest<I> Request { get { return (QuoteRequest<I>)base.Request; } }
		public new I Instrument { get { return (I)base.Instrument; } }

		#endregion
	}
}
