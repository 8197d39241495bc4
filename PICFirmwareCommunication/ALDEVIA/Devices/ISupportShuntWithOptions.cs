/*
 * Device-wide shunt value chosen from a list of strings, with no channel argument.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    interface ISupportShuntWithOptions
    {
        string GetShuntValue();
        void SetShuntValue(string shuntValue);
        List<string> GetAvailableShuntValues();
    }
}
