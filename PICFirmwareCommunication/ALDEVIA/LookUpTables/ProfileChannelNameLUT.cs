/*
 * Maps channel codes 0 to 6 to the names Fx, Fy, Fz, Mx, My and Mz, with 0 as "None". No 255 entry
 * is defined.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class ProfileChannelNameLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0,"None"},
                { 1,"Fx"},
                { 2,"Fy"},
                { 3,"Fz"},
                { 4,"Mx"},
                { 5,"My"},
                { 6,"Mz"}
            };
        }
    }
}
