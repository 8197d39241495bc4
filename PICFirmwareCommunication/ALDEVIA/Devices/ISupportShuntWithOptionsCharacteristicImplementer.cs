/*
 * Worker side of the shunt options: the same three operations, each taking the lookup table as an
 * argument.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    interface ISupportShuntWithOptionsCharacteristicImplementer
    {
        string GetShuntValue(CommonLookUpTable lut);
        void SetShuntValue(string shuntValue, CommonLookUpTable lut);
        List<string> GetAvailableShuntValues(CommonLookUpTable lut);
    }
}
