/*
 * Builds a sample instrument list: an FX instrument and a one-month FX option for every ordered
 * pair of distinct currencies, plus one extra FX instrument, all added in name order.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Models.Test
{
    public class TestInstrumentCollection : List<Instrument>
    {
        public TestInstrumentCollection()
        {
            string[] currencies = new string[] { "EUR", "USD", "JPY", "GBP", "CAD", "AUD", "MXP", "NZD" };
            string[] currency_names = new string[] { "Euro", "US Dollar", "Japanese Yen", "British Pound", "Canadian Dollar", "Australian Dollar", "Mexican Peso", "New Zealand Dollar" };

            List<Instrument> fxinstrumentlist = new List<Instrument>();
            for (int b = 0; b < currencies.Length; b++)
            {
                string primary = currencies[b];
                string primary_name = currency_names[b];

                for (int s = 0; s < currencies.Length; s++)
                {
                    string secondary = currencies[s];
                    string secondary_name = currency_names[s];

                    if (primary != secondary)
                    {
                        // The ID joins the two first letters, so EUR and USD give ID EU, name
                        // EUR/USD and description Euro/US Dollar; 8 currencies make 56 ordered
                        // pairs.
                        var it = new Models.FX(primary.ToCharArray(0, 1)[0].ToString() + secondary.ToCharArray(0, 1)[0].ToString(), primary + "/" + secondary, primary_name + "/" + secondary_name, 4, 0.001);
                        fxinstrumentlist.Add(it);
                        // The option takes its ID and Name from the underlying, so each pair adds
                        // two entries with the same ID and name.
                        fxinstrumentlist.Add(Models.OptionBuilder.ToBuilder("1M", "1M", DateTime.UtcNow).Build(it));
                    }
                }
            }

            var it2 = new Models.FX("XU", "AUX/USD", "Hmm", 3, 0.01);
            fxinstrumentlist.Add(it2);

            // OrderBy is stable, so each FX instrument stays just before its option; the
            // collection ends up with 113 entries.
            foreach (var x in fxinstrumentlist.OrderBy(x => x.Name))
            {
                Add(x);
            }
        }
    }

}
