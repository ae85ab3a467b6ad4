/*
 * Channel choices CH0 to CH3, numbered 0 to 3; seeded stations start on CH0.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum ChannelUnitLevel
    {
        CH0, CH1, CH2, CH3,
    }
}
