/*
 * Wider bounds than TS1200. The Fahrenheit values convert the Celsius ones: 100 × 9/5 + 32 = 212
 * and 480 × 9/5 + 32 = 896.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TS2X00_TemperatureRange
    {
        //In celsius units, the range is: 100℃ to 480℃
        //In fahrenheit units, the range is: 212℉ to 896℉
        MinCentigrade = 100, MaxCentigrade = 480, MinFahrenheit = 212, MaxFahrenheit = 896,
    }
}
