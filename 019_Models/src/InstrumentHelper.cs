/*
 * Static helpers that narrow instrument lists for display: free-text and TYPE:text filtering, a
 * test for option instrument types, and selection by cash or option group. Text matching ignores
 * case and looks for substrings in Name or Description.
 */
using System;
using System.Collections.Generic;
using System.Linq;


namespace Models
{
    public class InstrumentHelper
    {
        /// <summary>
        /// A null search matches everything, and so does an empty one, since every string contains
        /// the empty string; for example, "eur" matches an instrument named EUR/USD.
        /// </summary>
        public static bool matches(Instrument instrument, string s)
        {
            if (s != null)
            {
                s = s.ToUpper();
            }
            return s == null || instrument.Name.ToUpper().Contains(s) || instrument.Description.ToUpper().Contains(s);
        }

        public static IEnumerable<Instrument> Filter(IEnumerable<Instrument> instruments, string filter)
        {
            // the filter string could be in one of two forms
            // ASSETCLASS:FILTERTEXT
            // -or-
            // FILTERTEXT
            if (filter == null)
            {
                filter = "";
            }
            else
            {
                // Trimming and upper-casing here lets the type part compare exactly with the
                // upper-cased enum name below.
                filter = filter.Trim().ToUpper();
            }

            // if the filter is empty, return all instruments
            if (filter.Length == 0)
            {
                return instruments;
            }

            // Only the first ':' splits, so "fx_option:eur" becomes type "FX_OPTION" and text
            // "EUR"; "FX:" leaves empty text, which keeps every FX instrument.
            int splitIndex = filter.IndexOf(':');

            if (splitIndex < 0)
            {
                // If ':' is not found, all the filter applies to instrument name.
                return instruments.Where(x => matches(x, filter));
            }

            // if we got here, the filter has both asset and instrument pieces of the filter
            string gfilter = filter.Substring(0, splitIndex);
            string ifilter = filter.Substring(splitIndex + 1);

            // The type part must equal the whole enum name, so "FX:EUR" does not match FX_OPTION
            // instruments.
            return instruments.Where(x => (x.InstrumentType.ToString().ToUpper().Equals(gfilter) && matches(x, ifilter)));

        }

        /// <summary>
        /// FX and CFD are not options, while FX_OPTION and CFD_OPTION are; any other type counts as
        /// an option only if its enum name starts with OPTION_.
        /// </summary>
        public static bool IsOption(InstrumentType it)
        {
            switch (it)
            {
                case InstrumentType.CFD:
                    return false;
                case InstrumentType.CFD_OPTION:
                    return true;
                case InstrumentType.FX:
                    return false;
                case InstrumentType.FX_OPTION:
                    return true;
                default:
                    return it.ToString().StartsWith("OPTION_");
            }
        }

        /// <summary>
        /// Returns a new list, which is empty when instrumentList is null. CASH keeps FX and CFD,
        /// and OPTIONS keeps FX_OPTION and CFD_OPTION. Because items are added group by group, they
        /// come out ordered by type, in the order each type first appears, rather than in input
        /// order. ALL and unknown groups copy the whole list.
        /// </summary>
        public static List<Instrument> FilterByGroup(IList<Instrument> instrumentList, InstrumentGroup selectedGroup)
        {
            List<Instrument> filteredList = new List<Instrument>();
            if (instrumentList != null)
            {
                switch (selectedGroup)
                {
                    case InstrumentGroup.CASH:
                        var grouped = from instrument in instrumentList
                                      group instrument by instrument.InstrumentType into g
                                      select new Grouping<InstrumentType, Instrument>(g);

                        foreach (Grouping<InstrumentType, Instrument> grouping in grouped)
                        {
                            var instrumentType = grouping.Key;
                            if (instrumentType == InstrumentType.FX || instrumentType == InstrumentType.CFD)
                            {
                                filteredList.AddRange(grouping.ToList());
                            }
                        }
                        break;
                    case InstrumentGroup.OPTIONS:
                        var grouped2 = from instrument in instrumentList
                                       group instrument by instrument.InstrumentType into g
                                       select new Grouping<InstrumentType, Instrument>(g);

                        foreach (Grouping<InstrumentType, Instrument> grouping in grouped2)
                        {
                            var instrumentType = grouping.Key;
                            if (instrumentType == InstrumentType.FX_OPTION || instrumentType == InstrumentType.CFD_OPTION)
                            {
                                filteredList.AddRange(grouping.ToList());
                            }
                        }
                        break;
                    case InstrumentGroup.ALL:
                    default:
                        filteredList = instrumentList.ToList();
                        break;
                }
            }
            return filteredList;
        }
    }
}
