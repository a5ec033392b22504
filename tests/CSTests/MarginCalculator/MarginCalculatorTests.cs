/*
 * Checks the margin calculator over the priced service of the option calculator tests, with the
 * order builder and accounts manager replaced by fakes that record their calls. The builder fake
 * keeps each call's arguments in order. The accounts fake answers the default account id and a
 * fixed margin adjustment, and it keeps the list passed to EstimatedBalanceInfo. The test reads
 * leg premiums for both sides, then a margin for a header spot sale plus option legs, and asserts
 * what reached each fake.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using BridgeTraderInterfaces;
using CSTests.OptionCalculator;
using EvtaTro.ProTrader.Model.Interfaces;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.MarginCalculator.Model.Data;
using EvtaTro.Tools.MarginCalculator.Model.Calculations;
using FxBPricesInterfaces;
using Xunit;

namespace CSTests.MarginCalculator
{
    public class MarginCalculatorTests
    {
        [Fact]
        public void LegPremiumsAndTheMarginOfTheAccountEstimate()
        {
            // The order builder and the default account 1001 are recorded; the account's estimate gives the margin.
            var built = new List<object[]>();
            ArrayList estimated = null;
            // Returning null lets the fake fall back to a default value or a nested fake for the
            // return type.
            var builder = Fake.Of<ICreateOrder>((name, a) => { built.Add(a); return null; });
            var accounts = Fake.Of<IAccountsManager>((name, a) =>
            {
                if (name == "EstimatedBalanceInfo") estimated = (ArrayList)a[1];
                // Property getters arrive as get_ method names; the margin asserted below is
                // exactly this 1234.5, so it has to come back from the account.
                return name == "get_GetDefaultAccountId" ? "1001" : name == "get_MarginAdjustment" ? (object)1234.5 : null;
            });
            var calculator = new EvtaTro.Tools.MarginCalculator.Model.Calculations.MarginCalculator(PricedService.Create(builder, accounts));

            // Premiums as MarginCalculatorViewModel.UpdatePremium asks for a leg: a buy pays the ask, a sell gets the bid.
            var leg = new MarginCalculatorInput { Symbol = "EURUSD", Tenor = "1M", Type = Types.Call, Strike = 1.085, Quantity = 2, BuySell = BuySell.Buy };
            var ask = calculator.CalculatePremium(leg).Premium;
            leg.BuySell = BuySell.Sell;
            var bid = calculator.CalculatePremium(leg).Premium;
            // The sell premium must be at least 0.008 and at least 0.0003 below the buy premium.
            Assert.InRange(bid, 0.008, ask - 0.0003);

            // The margin of a header spot sale and two legs (a call by tenor, a put by expiry date); empty legs are left out.
            var margin = calculator.CalculateMargin(new MarginCalculatorInput
            {
                Symbol = "EURUSD", HeaderBuySell = BuySell.Sell, HeaderQuantity = 1, HeaderLast = 1.0851,
                PositionData = new[]
                {
                    new PositionData { Type = Types.Call, BuySell = BuySell.Buy, Quantity = 2, Strike = 1.085, Tenor = "1M", Last = ask },
                    new PositionData { Type = Types.Call },
                    new PositionData { Type = Types.Put, BuySell = BuySell.Sell, Quantity = 1, Strike = 1.08, Tenor = "", Expiry = PricedService.Expiry, Last = bid },
                    new PositionData { Type = Types.Put }
                }
            }).Margin;

            Assert.Equal(1234.5, margin);
            // Three orders reach the estimate: the header spot sale and the two filled legs; the
            // two legs that carry only a type are not counted.
            Assert.Equal(3, estimated.Count);
            // Spot orders carry side, order type, time in force, symbol, price, quantity and the
            // account as a long (1001L); the option order also carries strike, option type, expiry
            // and hedge type, with the 1M tenor resolved to the shared expiry.
            Assert.Equal(new object[] { BridgeTraderBuyIndicator.Sell, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GoodTillCancel, "EURUSD", 1.0851, 1, 1001L }, built[0]);
            Assert.Equal(new object[] { BridgeTraderBuyIndicator.Buy, BridgeTraderOrderType.Market, BridgeTraderTimeInForce.GoodTillCancel, "EURUSD", ask, 2, 1001L,
                1.085, BridgeTraderOptionType.Call, PricedService.Expiry, HedgeType.Hedged }, built[1]);
            // The put leg, given by date with an empty tenor, keeps that expiry.
            Assert.Equal(BridgeTraderOptionType.Put, built[2][8]);
            Assert.Equal(PricedService.Expiry, built[2][9]);
        }
    }
}
