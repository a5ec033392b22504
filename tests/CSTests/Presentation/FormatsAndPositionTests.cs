/*
 * Checks the number formats the application model hands out and how a position code maps to an
 * order type and time in force. The cases show that codes are read in any case with surrounding
 * spaces ignored, and that an unknown code throws a plain Exception.
 */
using System;
using BridgeTraderInterfaces;
using Models;
using Models.Application;
using Xunit;

namespace CSTests.Presentation
{
    public class FormatsAndPositionTests
    {
        [Fact]
        public void DecimalAndStrikeFormats()
        {
            var formats = ApplicationModel.FinancialDataFormatsInstance;

            // Three decimals give "#.000", with no leading zero, while zero decimals give "0".
            Assert.Equal("#.000", formats.GetDecimalFormatString(3));
            Assert.Equal("0", formats.GetDecimalFormatString(0));
            Assert.Equal("N4", formats.GetStrikeFormatString(4));
        }

        [Theory]
        [InlineData("LMTGTC", BridgeTraderOrderType.Limit, BridgeTraderTimeInForce.GTC)]
        [InlineData(" stpeod ", BridgeTraderOrderType.Stop, BridgeTraderTimeInForce.tifGoodDay)]
        [InlineData("MGNCALL", BridgeTraderOrderType.Market, BridgeTraderTimeInForce.Day)]
        [InlineData("EXRGTW", BridgeTraderOrderType.Exercise, BridgeTraderTimeInForce.tifGoodWeek)]
        public void PositionCodeGivesOrderTypeAndTimeInForce(string code, BridgeTraderOrderType type, BridgeTraderTimeInForce timeInForce)
        {
            PTPosition.GetOrderTypeAndTimeInForceFromString(code, out var orderType, out var tif);

            Assert.Equal(type, orderType);
            Assert.Equal(timeInForce, tif);
        }

        [Fact]
        public void UnknownPositionCodeIsRefused()
        {
            // Assert.Throws needs the exact type Exception here; a subclass would not pass.
            Assert.Throws<Exception>(() => PTPosition.GetOrderTypeAndTimeInForceFromString("MARGIN", out _, out _));
        }
    }
}
