/*
 * Settable temperature bounds by unit. Each Fahrenheit bound converts its Celsius one: 200 × 9/5 +
 * 32 = 392 and 420 × 9/5 + 32 = 788.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TS1200_TemperatureRange
    {
        //In centigrade units, the range is: 200℃ to 420℃:
        //In fahrenheit units, the range is: 392℉ to 788℉
        MinCentigrade = 200, MaxCentigrade = 420, MinFahrenheit = 392, MaxFahrenheit = 788,
    }
}
