/*
 * Supply voltage output as a string per channel or profile, with its lookup table exposed
 * read-only as SupplyVoltageLUT.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal interface ISupportVoltageOutput
    {
        CommonLookUpTable SupplyVoltageLUT { get; }
        string GetChannelXVoltageOutput(int channel);
        string GetProfileXVoltageOutput(int profile);
        void SetChannelXVoltageOutput(int channel, string value);
        void SetProfileXVoltageOutput(int profile, string value);
    }
}
