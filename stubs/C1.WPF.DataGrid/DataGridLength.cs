// Stand-in for ComponentOne's C1.WPF.DataGrid column width (not to be had): a value and its unit,
// read from XAML text ("Auto", "*", "2*", "55"). Own code, written from the program's calls.
using System;
using System.ComponentModel;
using System.Globalization;

namespace C1.WPF.DataGrid
{
    public enum DataGridUnitType { Auto, Pixel, Star }

    [TypeConverter(typeof(DataGridLengthConverter))]
    public struct DataGridLength
    {
        public DataGridLength(double value)
            : this(value, DataGridUnitType.Pixel)
        {
        }

        public DataGridLength(double value, DataGridUnitType type)
        {
            Value = value;
            Type = type;
        }

        public static DataGridLength Auto => new DataGridLength(1, DataGridUnitType.Auto);

        public double Value { get; }

        public DataGridUnitType Type { get; }
    }

    public class DataGridLengthConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var text = (value as string)?.Trim();
            if (text == null)
                return base.ConvertFrom(context, culture, value);
            if (string.Equals(text, "Auto", StringComparison.OrdinalIgnoreCase))
                return DataGridLength.Auto;
            if (text.EndsWith("*"))
            {
                var factor = text.Substring(0, text.Length - 1);
                return new DataGridLength(factor.Length == 0 ? 1 : double.Parse(factor, CultureInfo.InvariantCulture), DataGridUnitType.Star);
            }
            return new DataGridLength(double.Parse(text, CultureInfo.InvariantCulture));
        }
    }
}
