/*
 * Picks a vertical gradient brush for a quote button from a bool. True gives the Rfs top and
 * bottom colours of QuoteButtonStyle.Instance, while false or null gives the normal ones, read
 * afresh on every call.
 */
using System;
using System.Windows.Data;
using PTPresentation.ViewModels;
using System.Windows.Media;
using System.Windows;

namespace PTPresentation.Util
{
    public class OptionOrderBackgroundConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A non-null value is unboxed as bool, so a value of any other type throws
            // InvalidCastException.
            if (!(value != null && (bool)value))
            {
                LinearGradientBrush lgb = new LinearGradientBrush();
                lgb.StartPoint = new Point(0, 0);
                // StartPoint (0,0) to EndPoint (0,1) runs the gradient from top to bottom; the
                // bottom stop at 0.9 makes the last tenth of the height a solid bottom colour.
                lgb.EndPoint = new Point(0, 1);
                GradientStop gs = new GradientStop(QuoteButtonStyle.Instance.QuoteButtonTopBackgroundColor, 0);
                lgb.GradientStops.Add(gs);
                gs = new GradientStop(QuoteButtonStyle.Instance.QuoteButtonBottomBackgroundColor, .9);
                lgb.GradientStops.Add(gs);
                return lgb;
            }
            LinearGradientBrush lgb2 = new LinearGradientBrush();
            lgb2.StartPoint = new Point(0, 0);
            lgb2.EndPoint = new Point(0, 1);
            GradientStop gs2 = new GradientStop(QuoteButtonStyle.Instance.QuoteButtonRfsTopBackgroundColor, 0);
            lgb2.GradientStops.Add(gs2);
            gs2 = new GradientStop(QuoteButtonStyle.Instance.QuoteButtonRfsBottomBackgroundColor, .9);
            lgb2.GradientStops.Add(gs2);
            return lgb2;


        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
