/*
 * Same values as TS1200_TemperatureRange; the seeding code writes these numbers as literals
 * instead of reading this enum.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TSUnknown_TemperatureRange
    {
        //In celsius units, the range is: 200℃ to 420℃
        //In fahrenheit units, the range is: 392℉ to 788℉
        MinCentigrade = 200, MaxCentigrade = 420, MinFahrenheit = 392, MaxFahrenheit = 788,
    }
}
