/*
 * Checks the application model's order builder and two presentation view models that turn a
 * request into orders. Before each test the constructor installs a prices remote proxy whose
 * symbol collection is itself a proxy answering nothing, so orders keep the symbol they were
 * given. Spot and option requests are checked field by field, an option request without a strike
 * gives null, and the quote tile and the order ticket are checked with no live quote.
 */
using System;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using BridgeTraderInterfaces;
using FxBPricesInterfaces;
using Models.Application;
using Xunit;

namespace CSTests.Presentation
{
    public class OrderBuilderTests
    {
        /// <summary>A prices remote that knows no symbols, so orders keep the symbol they are given.</summary>
        class NoSymbolsRemote : RealProxy
        {
            public NoSymbolsRemote(Type type) : base(type) { }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                // Only an ISymbolCollection return gets another proxy; value types get their
                // default and everything else gets null, so every symbol lookup comes back empty.
                object result = type == typeof(ISymbolCollection) ? new NoSymbolsRemote(type).GetTransparentProxy()
                    : type.IsValueType && type != typeof(void) ? Activator.CreateInstance(type) : null;
                return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// xUnit creates a new instance for each test, so the remote is installed again before each
        /// one.
        /// </summary>
        public OrderBuilderTests()
        {
            var remote = (IFxBPricesRemote2)new NoSymbolsRemote(typeof(IFxBPricesRemote2)).GetTransparentProxy();
            ApplicationModel.SetPricesRemote(ref remote);
        }

        [Fact]
        public void SpotRequestBuildsAnOpenSpotOrder()
        {
            var order = ApplicationModel.OrderBuilderInstance.GetOpenSpotOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Limit,
                BridgeTraderTimeInForce.GTC, "EUR/USD", 1.1, 100000, 42);

            Assert.False(order is IOrderOpenOption);
            // The account number 42 is passed as an integer and comes back as the string "42".
            Assert.Equal("42", order.PersonNumber);
            Assert.Equal(100000, order.Quantity);
            Assert.Equal(BridgeTraderBuyIndicator.Buy, order.BuyIndicator);
            Assert.Equal("EUR/USD", order.Symbol);
            Assert.Equal(1.1, order.RequestedPrice);
            Assert.Equal(BridgeTraderOrderType.Limit, order.OrderType);
            Assert.Equal(BridgeTraderTimeInForce.GTC, order.TimeInForce);
            // A client order id is generated even though none is passed in.
            Assert.False(string.IsNullOrEmpty(order.ClientOrderID));
        }

        [Fact]
        public void OptionRequestBuildsAnOpenOptionOrderWithItsTerms()
        {
            var expiry = new DateTime(2027, 3, 19);
            var order = ApplicationModel.OrderBuilderInstance.GetOpenOptionOrder(BridgeTraderBuyIndicator.Sell, BridgeTraderOrderType.Market,
                BridgeTraderTimeInForce.Day, "EUR/USD", null, 1000000, 7, 1.125, BridgeTraderOptionType.Put, expiry, 2.5, HedgeType.SIMPLE);

            Assert.Equal(1.125, order.Strike);
            Assert.Equal(expiry, order.ExpireDate);
            Assert.Equal(BridgeTraderOptionType.Put, order.OptionType);
            Assert.Equal(HedgeType.SIMPLE, order.HedgeType);
            Assert.Equal(2.5, order.CommissionOverride);
            Assert.Equal(BridgeTraderBuyIndicator.Sell, order.BuyIndicator);
            // A market option order given a null price keeps the price null.
            Assert.Null(order.RequestedPrice);
        }

        [Fact]
        public void OptionRequestWithoutStrikeGivesNoOptionOrder()
        {
            // A strike of 0 counts as no strike.
            Assert.Null(ApplicationModel.OrderBuilderInstance.GetOpenOptionOrder(BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market,
                BridgeTraderTimeInForce.Day, "EUR/USD", null, 1000000, 7, 0, BridgeTraderOptionType.Call, DateTime.Today, HedgeType.None));
        }

        [Fact]
        public void PriceTileWithoutQuoteSendsOnlyItsPeggedStopOrders()
        {
            var tile = new PTPresentation.ViewModels.QuoteViewModel
            {
                QuoteRequest = Models.QuoteRequestFactory.ToBuilder(100000).Build(new Models.FX("EU", "EUR/USD", "Euro/US Dollar", 4, 0.0001))
            };
            var sent = new System.Collections.Generic.List<Models.IPTOrder>();
            tile.Action_Performed += (sender, e) => sent.Add(e.Order);

            // With no quote on the tile, the plain buy sends nothing, and only the buy stop gives
            // an order, pegged to the mid rate.
            tile.Order(Models.Side.Buy);
            tile.Order(Models.Side.BuyStop);

            Assert.Equal(BridgeTraderOrderType.PeggedToMidrate, Assert.Single(sent).OrderType);
        }

        [Fact]
        public void OrderTicketWithoutQuoteBuildsAnOrderAtNoPrice()
        {
            var ticket = new PTPresentation.ViewModels.OrderViewModel { Instrument = new Models.FX("EU", "EUR/USD", "Euro/US Dollar", 4, 0.0001) };

            // With no quote, the ticket's price is 0.
            Assert.Equal(0.0, ticket.ToOrder().Price);
        }
    }
}
