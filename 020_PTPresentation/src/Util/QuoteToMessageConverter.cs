/*
 * Builds quote text from bound values: side, lot count and quote, plus an optional instrument and
 * LotSizer. The parameter chooses the output: "Amount" returns the traded amount as an int, "Cost"
 * returns that amount times the side's tick price, and "Price" returns the formatted tick price;
 * anything else, or a null quote, gives an empty string.
 */
using System;
using System.Windows;
using System.Windows.Data;
using Models;

namespace PTPresentation.Util
{
    public class QuoteToMessageConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter,
                              System.Globalization.CultureInfo culture)
        {
            // Yields empty text while the side, lot count or quote binding is still unset.
            if (DependencyProperty.UnsetValue.Equals(values[0]) || DependencyProperty.UnsetValue.Equals(values[1]) || DependencyProperty.UnsetValue.Equals(values[2]))
                return "";

            var s = (Side) values[0];
            var u = (ulong) values[1];
            var q = values[2] as IQuote;

            var ins = values.Length > 3 ? values[3] as Instrument : null;
            var ls = values.Length > 4 ? values[4] as LotSizer : null;

            if (ins == null && q != null) ins = q.Request.Instrument;

            // The lot size is what the instrument's accept returns for the LotSizer, or 1 when
            // either is missing; 3 lots of size 1000 give an amount of 3000.
            int lot = ins != null && ls != null ? System.Convert.ToInt32(ins.accept<uint>(ls)) : 1;
            int a = System.Convert.ToInt32(u)*lot;

            if (q != null)
            {
                if ("Amount".Equals(parameter))
                    return a;
                if ("Cost".Equals(parameter))
                {
                    if (q != null) return a*q.Tick(s).Price;
                }
                else if ("Price".Equals(parameter) && q != null)
                    return q.Tick(s).Price.ToString("N" + ins.TotalPrecision);
            }
            return "";
        }

        public object[] ConvertBack(object value, Type[] targetType, object parameter,
                                    System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
