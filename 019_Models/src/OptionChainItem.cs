/*
 * Holds one strike row of an option chain: the strike, the call and put quote sources, the decimal
 * places, and the bid/offer pairs and tradeable flags read from those quotes. Prices are read
 * either eagerly in the constructor or lazily by initialize on the first read of Call, Put or a
 * tradeable flag. After that the cached values are reused. When quoteInVol is set, the pairs hold
 * trader volatilities taken from the first entry of each quote's option depth; otherwise they hold
 * plain bid and ask prices. Any exception while reading a quote leaves a zero pair that is not
 * tradeable.
 */
using System.Collections.Generic;
using System.ComponentModel;
using BridgeTraderInterfaces;
using FxBPrices;
using FxBPricesInterfaces;

namespace Models
{
	/// <summary>
	/// A value of an option chain item object. Contains strike, put model, and call model, and precision.
	/// </summary>
	public struct OptionChainItem : IOptionChainItem , INotifyPropertyChanged
	{
		#region Member Variables

		public event PropertyChangedEventHandler PropertyChanged;
		
		// strike
		private readonly double strike;
		// quote
		FxBPricesInterfaces.IOptionQuote callQuote;
		FxBPricesInterfaces.IOptionQuote putQuote;
		// decimal places
		private readonly int decimalPlaces;
		private PricePair callpair;
		private PricePair putpair;
		private bool callTradeable;
		private bool putTradeable;
		/// <summary>
		/// Because this is a struct, the flag set by a getter lasts only in the variable it was
		/// read through. Reading through a copy, such as a list indexer result, runs initialize
		/// again on that copy.
		/// </summary>
		private bool initialized;
		private bool quoteInVol;

		#endregion


		#region Constructor

		public OptionChainItem( double strike , FxBPricesInterfaces.IOptionQuote call , FxBPricesInterfaces.IOptionQuote put , int DecimalPlaces , bool initializeData, bool quoteInVol)
		{
			initialized = false;
			this.strike = strike;
			this.callQuote = call;
			this.putQuote = put;
			this.decimalPlaces = DecimalPlaces;
			// A struct constructor must assign every field, including this event field, before it
			// calls an instance method such as initialize.
			this.PropertyChanged = null;
			this.callTradeable = false;
			this.putTradeable = false;
			this.callpair = new PricePair( 0, 0, false );
			this.putpair = new PricePair( 0, 0, false );
			this.quoteInVol = quoteInVol;
			// With initializeData false, no quote is touched until a getter needs the prices.
			if ( initializeData )
				this.initialize();
		}

		#endregion


		#region Private methods

		void initialize()
		{
			// Set first, so a failure below still counts as initialized and is not retried on the
			// next read.
			initialized = true;
			if ( this.callQuote != null )
			{
				try
				{					
					callQuote.PriceData( PriceValueTypes.pvtShortDateRateBid );					
					double bid, ask;
					if (quoteInVol)
					{
						// This path needs the quote to be a COptionQuote whose depth is a
						// non-empty List. Any other type, or an empty list, throws and lands in
						// the catch below.
						COptionQuote.accountOptionDataCache aodc = ((List<COptionQuote.accountOptionDataCache>)((COptionQuote)callQuote).OptionDepth( PriceValueTypes.pvtShortDateRateBid ))[0];
						bid = aodc.volatility.Trader;

						COptionQuote.accountOptionDataCache aodc2 = ((List<COptionQuote.accountOptionDataCache>)((COptionQuote)callQuote).OptionDepth( PriceValueTypes.pvtShortDateRateAsk ))[0];
						ask = aodc2.volatility.Trader;
					}
					else
					{
						bid = callQuote.PriceData( PriceValueTypes.pvtShortDateRateBid );
						ask = callQuote.PriceData( PriceValueTypes.pvtShortDateRateAsk );
					}



                    this.callpair = new PricePair( bid, ask, quoteInVol );
					// Tradeable only when the quote reports stValid status; the prices are kept
					// even when it does not.
					this.callTradeable = callQuote.Status() == PriceDataStatus.stValid;
				}
				catch
				{
					// This fallback pair is marked as not volatility, even when quoteInVol is set.
					this.callpair = new PricePair( 0, 0, false );
					this.callTradeable = false;
				}
			}
			else
			{
				// A missing call quote gives a zero pair, and callTradeable keeps the false set by
				// the constructor.
				this.callpair = new PricePair( 0, 0, false );
			}

			// The put side repeats the call logic on its own, so one side can fail while the other
			// succeeds.
			if ( putQuote != null )
			{
				try
				{
					putQuote.PriceData( PriceValueTypes.pvtShortDateRateBid );
					double bid, ask;
					if (quoteInVol)
					{
						COptionQuote.accountOptionDataCache aodc = ((List<COptionQuote.accountOptionDataCache>)((COptionQuote)putQuote).OptionDepth( PriceValueTypes.pvtShortDateRateBid ))[0];
						bid = aodc.volatility.Trader;

						COptionQuote.accountOptionDataCache aodc2 = ((List<COptionQuote.accountOptionDataCache>)((COptionQuote)putQuote).OptionDepth( PriceValueTypes.pvtShortDateRateAsk ))[0];
						ask = aodc2.volatility.Trader;
					}
					else
					{
						bid = putQuote.PriceData( PriceValueTypes.pvtShortDateRateBid );
						ask = putQuote.PriceData( PriceValueTypes.pvtShortDateRateAsk );
					}
					this.putpair = new PricePair( bid , ask, quoteInVol);
					this.putTradeable = putQuote.Status() == PriceDataStatus.stValid;
				}
				catch
				{
					this.putpair = new PricePair( 0, 0, false );
					this.putTradeable = false;
				}
			}
			else
			{
				this.putpair = new PricePair( 0, 0, false );
			}
		}

		private void OnPropertyChanged( string name )
		{
			if ( this.PropertyChanged != null )
				this.PropertyChanged( this, new PropertyChangedEventArgs( name ) );
		}

		#endregion


		#region Methods
		
		/// <summary>
		/// Get the bid and offer tick for a put or call type.
		/// </summary>
		/// <param name="side"></param>
		/// <returns></returns>
		public IPricePair PricePair( BridgeTraderOptionType side )
		{
			// Any side other than optCall, not only the put type, returns the put pair.
			if ( side == BridgeTraderOptionType.optCall )
				return this.Call;
			else
				return this.Put;
		}
				

		#endregion


		#region IOptionChainItem inplementation
		/// <summary>
		/// Strike.
		/// </summary>
		public double Strike { get { return this.strike; } }
		/// <summary>
		/// Decimal places.
		/// </summary>
		public int DecimalPlaces { get { return this.decimalPlaces; } }
		/// <summary>
		/// Call price data.
		/// </summary>
		public IPricePair Call
		{
			// Each of these four getters runs initialize on first use, so reading any one of them
			// fills all four values.
			get { if ( !initialized ) initialize() ; return this.callpair; }
		}
		/// <summary>
		/// Put price data.
		/// </summary>
		public IPricePair Put
		{
			get { if ( !initialized ) initialize() ; return this.putpair; }
		}
		/// <summary>
		/// Are calls tradeable?
		/// </summary>
		public bool IsCallsBidAskTradeable
		{
			get { if ( !initialized ) initialize() ; return this.callTradeable; }
		}
		/// <summary>
		/// Are puts tradeable?
		/// </summary>
		public bool IsPutsBidAskTradeable
		{
			get { if ( !initialized ) initialize() ; return this.putTradeable; }
		}
		/// <summary>
		/// Return the object pricing the put option.
		/// </summary>
		public FxBPricesInterfaces.IOptionQuote PutQuote { get { return this.putQuote; } }
		/// <summary>
		/// Return the object pricing the call option.
		/// </summary>
		public FxBPricesInterfaces.IOptionQuote CallQuote { get { return this.callQuote; } }
		#endregion
	}
}
