/*
 * Quote requests that pair an instrument with an amount and never change after construction.
 * SetAmount returns a replacement instead of modifying the request, and QuoteRequest<I> exposes
 * the instrument with its concrete type.
 */
namespace Models
{
	public abstract class BaseQuoteRequest : IQuoteRequest
	{
		#region Constructors

		public BaseQuoteRequest( Instrument Instrument, ulong Amount )
		{
			this.Instrument = Instrument;
			this.Amount = Amount;
		}
		public abstract IQuoteRequest SetAmount( ulong newAmount );

		#endregion


		#region Properties

		/// <summary>
		/// Quote request's instrument.
		/// </summary>
		public Instrument Instrument { get; private set; }
		/// <summary>
		/// Quote request amount.
		/// </summary>
		public ulong Amount { get; private set; }

		#endregion
	}

	public class QuoteRequest<I> : BaseQuoteRequest where I : Instrument
	{
		#region Constructor

		public QuoteRequest( I instrument, ulong amount ) : base(instrument, amount)
		{
		}

		#endregion


		#region Methods

		public override IQuoteRequest SetAmount( ulong newAmount )
		{
			// Example: on a request for 1000, SetAmount(1000) returns this same object, while
			// SetAmount(2000) returns a new request for the same instrument.
			if ( newAmount != Amount )
				return new QuoteRequest<I>( this.Instrument, newAmount );
			return this;
		}

		#endregion


		#region Properties
		
		public new I Instrument { get { return (I)base.Instrument; } }
		
		#endregion
	}
	
}
