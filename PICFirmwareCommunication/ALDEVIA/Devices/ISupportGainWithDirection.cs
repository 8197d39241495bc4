/*
 * Public contract for gain that differs by calibration direction. It holds a string gain per
 * channel or profile and direction, a single read-only lookup table, and the list of possible gain
 * values.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    public interface ISupportGainWithDirection
    {
        CommonLookUpTable GainLUT { get; }
        string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction);
        string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction);
        void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction,  string value);
        void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value);
        List<string> GetAllGainPossibleValues();
    }
}
