/*
 * Minute is 0 and therefore the default; seeded stations use Minute and the settings row uses
 * Second.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TimeUnitLevel
    {
        Minute, Second,
    }
}
