/*
 * Worker side of profile gain, with both gain lookup tables settable; ISupportGain exposes them
 * read-only.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal interface ISupportGainCharacterisitcImplementer
    {
        CommonLookUpTable SetGainLUT { get; set; }
        CommonLookUpTable GetGainLUT { get; set; }
        string GetProfileXGain(int profileNumber);
        void SetProfileXGain(int profileNumber, string value);
    }
}
