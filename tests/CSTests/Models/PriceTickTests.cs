/*
 * Checks that a tick's direction comes from the tick before it: up or down on a change, and on an
 * equal price the previous direction, unless the third argument is false, which gives unchanged.
 */
using Models;
using Xunit;

namespace CSTests.ModelTests
{
    public class PriceTickTests
    {
        [Fact]
        public void TickDirectionFollowsThePreviousPrice()
        {
            var first = new PriceTick(1.2345);
            var up = new PriceTick(1.2350, first);
            var flat = new PriceTick(1.2350, up);
            var down = new PriceTick(1.2340, flat);

            Assert.Equal(PriceDirection.UP, up.Direction);
            Assert.Equal(PriceDirection.UP, flat.Direction);
            Assert.Equal(PriceDirection.UNCH, new PriceTick(1.2350, up, false).Direction);
            Assert.Equal(PriceDirection.DOWN, down.Direction);
        }
    }
}
