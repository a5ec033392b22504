/*
 * Creates quote requests whose generic type matches the instrument's runtime type. Build calls
 * instrument.accept, and the visit overload for FX, CFD or Option wraps the instrument together
 * with the builder's amount.
 */
namespace Models
{
    public class QuoteRequestFactory
    {
		public static Builder ToBuilder( ulong amount )
		{
			return new QuoteBuilder( amount );
		}

		private class QuoteBuilder : Builder, InstrumentVisitor<IQuoteRequest>
		{
			private readonly ulong amount;

			public QuoteBuilder( ulong amount )
			{
				this.amount = amount;
			}

			public IQuoteRequest Build(Instrument instrument)
			{
				return instrument.accept( this );
			}

			public QuoteRequest<I> Build<I>(I instrument) where I : Instrument
			{
				return (QuoteRequest<I>)instrument.accept( this );
			}

			public IQuoteRequest visit(FX visitee)
			{
				return new QuoteRequest<FX>( visitee, amount );
			}

			public IQuoteRequest visit(CFD visitee)
			{
				return new QuoteRequest<CFD>( visitee, amount );
			}

			public IQuoteRequest visit<U>(Option<U> visitee) where U : Underlying
			{
				return new QuoteRequest<Option<U>>( visitee, amount );
			}			
		}

		public interface Builder
		{
			IQuoteRequest Build( Instrument instrument );
			QuoteRequest<I> Build<I>( I instrument ) where I : Instrument;
		}
	}
}
