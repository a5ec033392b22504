/*
 * Builds quotes through a fluent builder that is also an instrument visitor. ToBuilder captures
 * bid and offer. OptionChain and ExpiryTimeBuilder store option data and return the same builder,
 * so calls can be chained. Build then records the request and calls instrument.accept, which
 * dispatches to the visit overload for FX, CFD or Option. Only the option overload uses the stored
 * chain, expiry and tenor, and it passes them to an OptionQuote.
 */
using System.Collections.Generic;

namespace Models
{
    public class QuoteFactory
    {
		public static Builder ToBuilder( PriceTick bid, PriceTick offer )
		{
            return new MyBuilder( bid, offer );
        }

		private class MyBuilder :InstrumentVisitor<IQuote>, Builder
		{
			private IQuoteRequest request;
			private readonly PriceTick bid;
			private readonly PriceTick offer;
			/// <summary>
			/// Stays null unless OptionChain is called, which gives an OptionQuote an
			/// AtTheMoneyIndex of 0. ExpiryTime and Tenor likewise keep their defaults unless set.
			/// </summary>
			private IList<OptionChainItem> chain;
            private System.DateTime ExpiryTime;
            private string Tenor;

			public MyBuilder( PriceTick bid, PriceTick offer)
			{
				this.bid = bid;
				this.offer = offer;
			}
			
			public Builder OptionChain(IList<OptionChainItem> value)
			{
				chain = value;
				return this;
			}

            public Builder ExpiryTimeBuilder(System.DateTime value, string tenor)
            {
                ExpiryTime = value;
                Tenor = tenor;
                return this;
            }



            public IQuote visit(FX visitee)
			{
				// Each visit casts the stored request to the matching generic QuoteRequest, as
				// QuoteRequestFactory produces. A request of any other generic type throws
				// InvalidCastException.
				return new Quote<FX>( (QuoteRequest<FX>)request, bid, offer );
			}

			public IQuote visit(CFD visitee)
			{
				return new Quote<CFD>( (QuoteRequest<CFD>)request, bid, offer );
			}

			public IQuote visit<U>(Option<U> visitee) where U : Underlying
			{
				return new OptionQuote<U>( (QuoteRequest<Option<U>>)request, bid, offer, chain, ExpiryTime, Tenor);
			}

			public IQuote Build( IQuoteRequest request )
			{
				// Stored before accept, because the visit methods read the request from this field
				// rather than from a parameter.
				this.request = request;
				return request.Instrument.accept( this );
			}

			public Quote<I> Build<I>( QuoteRequest<I> request ) where I : Instrument
			{
				this.request = request;
				// For options the cast works because OptionQuote<U> derives from Quote<Option<U>>.
				return (Quote<I>)request.Instrument.accept( this );
			}
		}

		public interface Builder
		{
			IQuote Build( IQuoteRequest request );

			Quote<I> Build<I>( QuoteRequest<I> request ) where I : Instrument;

			Builder OptionChain( IList<OptionChainItem> value );

            Builder ExpiryTimeBuilder( System.DateTime value, string tenor );
        }
	}
}
