/*
 * Converts binding values both ways using the target type's TypeConverter, and falls back to text
 * when that converter does not accept the value's own type.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Data;

namespace YamlIO
{
    // Binding converter that turns a value into the binding's target type through the types' own TypeConverters.
    public class UniversalValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Null values and values already of the target type pass through unchanged.
            if (value == null || targetType.IsInstanceOfType(value))
                return value;
            var converter = TypeDescriptor.GetConverter(targetType);
            if (converter.CanConvertFrom(value.GetType()))
                return converter.ConvertFrom(null, culture, value);
            // The value is formatted as a string in the binding culture and then parsed. For
            // example, the int 5 becomes "5" for a converter that only reads text.
            return converter.ConvertFrom(null, culture, System.Convert.ToString(value, culture));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The same rules apply in reverse, with targetType here being the source type.
            return Convert(value, targetType, parameter, culture);
        }
    }
}
