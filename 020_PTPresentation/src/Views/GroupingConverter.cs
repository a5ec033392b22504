/*
 * Turns a flat instrument collection into the top-level nodes of the instrument tree by grouping
 * instruments by type. CASH and FX_BARRIER_OPTION each become one string-keyed group. FXO and FXD
 * get a second level grouped by instrument name. Types without a case are left out, and a value
 * that is not an IEnumerable<Instrument> gives null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using Models;

namespace PTPresentation.Views
{
	public class GroupingConverter : IValueConverter
	{
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The null-conditional leaves groupings null for a non-instrument value; otherwise the
            // query is deferred and runs in the loop below.
            var groupings = (value as IEnumerable<Instrument>)?.GroupBy(x => x.InstrumentType)
                .Select(x => new Grouping<InstrumentType, Instrument>(x));

            if (groupings != null)
            {
                var list = new List<Object>();
                
                foreach (var grouping in groupings)
                {
                    switch (grouping.Key)
                    {
                        case InstrumentType.CASH:
                            list.Add(new Grouping<string, Instrument>(grouping.Key.ToString(),grouping.ToList()));
                            break;
                        case InstrumentType.FX_BARRIER_OPTION:
                            list.Add(new Grouping<string, Instrument>(grouping.Key.ToString(), grouping.ToList()));
                            break;
                        case InstrumentType.FXO:
                            // Example: FXO instruments named A, A and B give an FXO node with two
                            // children, A holding two instruments and B holding one.
                            var currencies1 = grouping.Children
                                .GroupBy(x => x.Name).Select(x => new Grouping<string, Instrument>(x));
                            var g = new Grouping<string, Grouping<string, Instrument>>(InstrumentType.FXO.ToString(), currencies1.ToList<Grouping<string, Instrument>>());
                            list.Add(g);
                            break;
                        case InstrumentType.FXD:
                            var currencies2 = grouping.Children
                                .GroupBy(x => x.Name).Select(x => new Grouping<string, Instrument>(x));
                            var g2 = new Grouping<string, Grouping<string, Instrument>>(InstrumentType.FXD.ToString(), currencies2.ToList<Grouping<string, Instrument>>());
                            list.Add(g2);
                            break;
                    }
                }
                
                return list;
            }

            return null;

        }

        /// <summary>
        /// ConvertBack always throws, so bindings using this converter have to be one-way.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
