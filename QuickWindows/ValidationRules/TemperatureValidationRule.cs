using System.Globalization;
using System.Windows.Controls;
using ZalriVo.Soldering;

namespace QuickWindows.ValidationRules
{
    /// <summary>
    /// A temperature typed into a TextBox must be a whole number inside the range of the current
    /// unit; the defaults are the range of the types other than TS1200, 100-480 C and 212-896 F.
    /// </summary>
    public class TemperatureValidationRule : ValidationRule
    {
        public TemperatureValidationRule()
        {
            MinCentigrade = 100; MaxCentigrade = 480; MinFahrenheit = 212; MaxFahrenheit = 896;
        }

        public int MinCentigrade { get; set; }
        public int MaxCentigrade { get; set; }
        public int MinFahrenheit { get; set; }
        public int MaxFahrenheit { get; set; }
        public UnitLevel CurrTemperatureUnit { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            return CurrTemperatureUnit == UnitLevel.Centigrade
                ? RangeRule.Check(value, MinCentigrade, MaxCentigrade)
                : RangeRule.Check(value, MinFahrenheit, MaxFahrenheit);
        }
    }

    /// <summary>
    /// An alarm offset: 2-99 C or 4-198 F, as the stations' alarm ranges.
    /// </summary>
    public class AlarmTemperatureValidationRule : ValidationRule
    {
        public UnitLevel CurrTemperatureUnit { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            return CurrTemperatureUnit == UnitLevel.Centigrade ? RangeRule.Check(value, 2, 99) : RangeRule.Check(value, 4, 198);
        }
    }

    /// <summary>
    /// A hibernate time: 0-59 seconds, or minutes that still fit in the station's byte once 59 is
    /// added to them (QuickSolderings.ModbusWrite_HibernateTime), 1-196.
    /// </summary>
    public class TimeValidationRule : ValidationRule
    {
        public TimeUnitLevel TimeUnit { get; set; }

        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            return TimeUnit == TimeUnitLevel.Second ? RangeRule.Check(value, 0, 59) : RangeRule.Check(value, 1, 196);
        }
    }

    internal static class RangeRule
    {
        public static ValidationResult Check(object value, int min, int max)
        {
            int number;
            if (!int.TryParse(value as string, out number) || number < min || number > max)
            {
                return new ValidationResult(false, string.Format("{0} - {1}", min, max));
            }
            return ValidationResult.ValidResult;
        }
    }
}
