/*
 * Alarm bounds by unit, where each Fahrenheit value is exactly twice its Celsius value, 2 to 4 and
 * 99 to 198, with no +32.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TS_AlarmTemperatureRange
    {
        //In celsius units, the range is: 2℃ to 99℃
        //In fahrenheit units, the range is: 4℉ to 198℉
        MinCentigrade = 2, MaxCentigrade = 99, MinFahrenheit = 4, MaxFahrenheit = 198,
    }
}
