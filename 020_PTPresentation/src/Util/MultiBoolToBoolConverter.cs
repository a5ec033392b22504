/*
 * Combines up to three bound booleans into one. The first must be true and so must the second,
 * which counts as true when only one value is bound; a true third value inverts the second.
 * Non-bool values count as false, and any exception is logged and gives false.
 */
#region Using

using System;
using System.Globalization;
using System.Windows.Data;
using EvtaTro.ProTrader.Model.Interfaces;
using Models.Application;

#endregion

namespace PTPresentation.Util
{
    [ValueConversion(typeof(bool), typeof(bool))]
    public class MultiBoolToBoolConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            var ret = false;
            string sLogLine = "MultiBoolToBoolConverter :: {0} = {1}";
            try
            {
                bool ItemTextValid = false;
                bool OneHasFocus = false;
                // Example: [true, false, true] makes OneHasFocus false, then true after inversion,
                // so the result is true; null or empty input gives false.
                if (values != null && values.Length > 0)
                {
                    if (values[0] is bool)
                        ItemTextValid = (bool)values[0];
                    if (values.Length > 1)
                    {
                        if (values[1] is bool)
                            OneHasFocus = (bool)values[1];
                    }
                    else
                    {
                        // With a single value, the result depends on that value alone.
                        OneHasFocus = true;
                    }
                    if (values.Length > 2)
                    {
                        if (values[2] is bool)
                            if ((bool)values[2])
                                OneHasFocus = !OneHasFocus;
                    }

                    ret = ItemTextValid && OneHasFocus;
                }
            }
            catch (Exception ex)
            {
                // The error is logged and ret stays false.
                ApplicationModel.Logger.WriteToLog(String.Format(sLogLine, "ERROR", ex.Message), LoggerConstants.LogLevel.Error);
            }
            return ret;
        }

        /// <summary>
        /// One-way only: ConvertBack throws.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
