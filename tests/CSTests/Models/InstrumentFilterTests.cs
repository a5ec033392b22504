/*
 * Checks that a prefix before the colon keeps only instruments of that type, matched in any case,
 * while text without a colon, such as "eur/", matches by name across types.
 */
using System;
using System.Collections.Generic;
using Models;
using Xunit;

namespace CSTests.ModelTests
{
    public class InstrumentFilterTests
    {
        [Fact]
        public void GroupPrefixSelectsTheInstrumentTypeByItsName()
        {
            var eur = new FX("EU", "EUR/USD", "Euro/US Dollar", 4, 0.0001);
            var eurOption = (Instrument)OptionBuilder.ToBuilder("", "1M", DateTime.Today).Build(eur);
            var gbp = new FX("GU", "GBP/USD", "British Pound/US Dollar", 4, 0.0001);
            var all = new List<Instrument> { eur, eurOption, gbp };

            Assert.Equal(new[] { eurOption }, InstrumentHelper.Filter(all, "fx_option:eur"));
            Assert.Equal(new Instrument[] { eur, gbp }, InstrumentHelper.Filter(all, "FX:"));
            Assert.Equal(new Instrument[] { eur, eurOption }, InstrumentHelper.Filter(all, "eur/"));
        }
    }
}
