/*
 * Turns an InstrumentType into either its localised, formatted name or a relative image path,
 * chosen by the converter parameter; any other value converts to null.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using Models;

namespace PTPresentation.Util
{
    public class InstrumentTypeConverter : IValueConverter
    {
        /// <summary>
        /// Formatter's chain lists a GlobalizationConverter and then a StringFormatter, and name
        /// mode hands it the enum member's name along with the binding's original parameter.
        /// </summary>
        public static readonly CompositeConverter Formatter = new CompositeConverter() { Chain = new IValueConverter[] { new GlobalizationConverter(), new StringFormatter() }.ToList() };
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if(value is InstrumentType)
            {
                var b = (InstrumentType) value;
                // Name mode is the default. A string parameter naming a mode overrides it, and
                // unrecognised strings keep name mode.
                var p = (InstrumentTypeConverterParam)(parameter is InstrumentTypeConverterParam ? (InstrumentTypeConverterParam) parameter : InstrumentTypeConverterParam.name);
                if(parameter is string)
                    try{
                        // Enum.IsDefined matches names case-sensitively, so the string "image"
                        // selects image mode while "Image" stays in name mode.
                        if(Enum.IsDefined(typeof(InstrumentTypeConverterParam), (string)parameter))
                            p = (InstrumentTypeConverterParam)Enum.Parse(typeof(InstrumentTypeConverterParam), (string)parameter);
                    }catch(Exception){}
                switch(p)
                {
                    case InstrumentTypeConverterParam.name: return Formatter.Convert(b.ToString(), targetType, parameter, culture);
                    // For a member named X the path is "../Resources/X.png".
                    case InstrumentTypeConverterParam.image: return "../Resources/" + b + ".png";
                }
            }
            return null;
        }


        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
