/*
 * Gives test code one instrument collection, created on the first read of Instruments and reused
 * after that.
 */
using System.Collections.Generic;

namespace Models.Test
{
    public class Globals
    {
        private static IEnumerable<Instrument> instruments;

        public static IEnumerable<Instrument> Instruments
        {
            get
            {
                if (instruments == null)
                {
                    instruments = new TestInstrumentCollection();
                }
                return instruments;
            }
        }
    }
}
