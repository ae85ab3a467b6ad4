/*
 * A subtype of Soldering whose only override is an empty Update_ForDataGrid.
 */
using System;

namespace ZalriVo.Soldering
{
    [Serializable]
    public class Soldering378C : Soldering
    {
        public Soldering378C() : base()
        { }

        public override void Update_ForDataGrid(byte[] data)
        {
        }
    }
}
