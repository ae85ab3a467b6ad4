/*
 * Station models whose numeric values equal their model numbers. TSUnknown is 0, the enum default,
 * and seeding uses both the value and its name text.
 */
namespace ZalriVo.Soldering
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;

    [Serializable]
    public enum TS_Type
    {
        //Unknown type
        TSUnknown = 0,

        //The model is the new generation of soldering station, the ungrounded potential and higher power.
        //Power supply: AC110V/60Hz or AC230V/50Hz, 180Watt~540Watt
        TS1200 = 1200,

        // TS2200
        TS2200 = 2200,

        // TS2300
        TS2300 = 2300,
    }
}
