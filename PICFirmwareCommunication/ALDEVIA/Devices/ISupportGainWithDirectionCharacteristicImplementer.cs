/*
 * Worker counterpart of ISupportGainWithDirection. It has the same operations, each taking the
 * lookup table as its last argument, so the caller supplies the table rather than the GainLUT
 * property.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    internal interface ISupportGainWithDirectionCharacteristicImplementer
    {
        string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, CommonLookUpTable lut);
        string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, CommonLookUpTable lut);
        void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, string value, CommonLookUpTable lut);
        void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value, CommonLookUpTable lut);
        List<string> GetAllGainPossibleValues(CommonLookUpTable lut);
    }
}
