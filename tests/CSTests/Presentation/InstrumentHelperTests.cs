/*
 * Checks InstrumentHelper's filtering over two FX instruments and one CFD. Plain text is trimmed
 * and matched against name or description in any case, a type prefix before a colon narrows the
 * result, and selection by group separates cash instruments from options.
 */
using System.Collections.Generic;
using System.Linq;
using Models;
using Xunit;

namespace CSTests.Presentation
{
    public class InstrumentHelperTests
    {
        static readonly List<Instrument> Instruments = new List<Instrument>
        {
            new FX("EU", "EUR/USD", "Euro/US Dollar", 4, 0.0001),
            new FX("UJ", "USD/JPY", "US Dollar/Japanese Yen", 2, 0.01),
            new CFD("GD", "GOLD", "Gold spot in USD", 2, 0.01),
        };

        static string[] Names(IEnumerable<Instrument> instruments) => instruments.Select(i => i.Name).ToArray();

        [Fact]
        public void TextFilterMatchesNameOrDescriptionInAnyCase()
        {
            // " usd " is trimmed first, and GOLD matches through its description.
            Assert.Equal(new[] { "EUR/USD", "USD/JPY", "GOLD" }, Names(InstrumentHelper.Filter(Instruments, " usd ")));
            Assert.Equal(new[] { "USD/JPY" }, Names(InstrumentHelper.Filter(Instruments, "yen")));
        }

        [Fact]
        public void GroupFilterKeepsOnlyThatInstrumentType()
        {
            Assert.Equal(new[] { "GOLD" }, Names(InstrumentHelper.Filter(Instruments, "cfd:usd")));
            Assert.Equal(new[] { "EUR/USD", "USD/JPY" }, Names(InstrumentHelper.Filter(Instruments, "FX:")));
            // The list holds no option instruments, so an option prefix leaves nothing.
            Assert.Empty(InstrumentHelper.Filter(Instruments, "FX_OPTION:EUR"));
        }

        [Fact]
        public void GroupSelectionSplitsCashFromOptions()
        {
            Assert.Equal(3, InstrumentHelper.FilterByGroup(Instruments, InstrumentGroup.CASH).Count);
            Assert.Empty(InstrumentHelper.FilterByGroup(Instruments, InstrumentGroup.OPTIONS));
            // A null list gives an empty result instead of an exception.
            Assert.Empty(InstrumentHelper.FilterByGroup(null, InstrumentGroup.ALL));
        }
    }
}
