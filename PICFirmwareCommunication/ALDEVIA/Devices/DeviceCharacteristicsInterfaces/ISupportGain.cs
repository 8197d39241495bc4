/*
 * Declares gain access by channel or by profile, with gain values as strings, separate lookup
 * tables for reading and writing, and a list of possible values.
 */
using System.Collections.Generic;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices.DeviceCharacteristicsInterfaces
{
    internal interface ISupportGain
    {
        CommonLookUpTable GetGainLUT { get; }
        CommonLookUpTable SetGainLUT { get; }

        string GetChannelXGain(int channelNumber);

        string GetProfileXGain(int profileNumber);

        void SetChannelXGain(int channelNumber, string value);
        void SetProfileXGain(int profileNumber, string value);
        List<string> GetAllGainPossibleValues();
    }
}
