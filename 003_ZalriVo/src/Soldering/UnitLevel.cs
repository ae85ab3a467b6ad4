/*
 * Centigrade is 0 and Fahrenheit is 1, so an unset value means Centigrade.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum UnitLevel
    {
        Centigrade, Fahrenheit,
    }
}
