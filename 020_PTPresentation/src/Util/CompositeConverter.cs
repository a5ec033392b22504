/*
 * Chains value converters: Convert passes the value through Chain first to last, ConvertBack last
 * to first, each step getting the same targetType, parameter and culture.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace PTPresentation.Util
{
    public class CompositeConverter : IValueConverter
    {
        public IList<IValueConverter> Chain { get; set; }

        public IList UntypedChain
        {
            get
            {
                return (IList)Chain;
            }
            set
            {
                // Items that are not converters are dropped and the rest copied into an array, so
                // XAML can fill the chain as a plain list.
                Chain = value == null ? null : value.OfType<IValueConverter>().ToArray();
            }
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            IList<IValueConverter> chain = Chain;
            // A null Chain returns the value as given, and an empty one does the same through the
            // loop.
            if (chain == null)
                return value;
            object convert = value;
            for (int index = 0; index < chain.Count; ++index)
                convert = chain[index].Convert(convert, targetType, parameter, culture);
            return convert;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            IList<IValueConverter> chain = Chain;
            if (chain == null)
                return value;
            object convert = value;
            // With Chain [A, B], Convert gives B(A(v)) and ConvertBack gives
            // A.ConvertBack(B.ConvertBack(v)).
            for (int index = chain.Count - 1; index >= 0; index--)
                convert = chain[index].ConvertBack(convert, targetType, parameter, culture);
            return convert;
        }   
    }
}
