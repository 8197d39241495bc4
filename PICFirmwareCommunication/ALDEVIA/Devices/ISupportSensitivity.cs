/*
 * Integer sensitivity for each calibration direction, set and read per channel or profile. The
 * setters take the value before the direction.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportSensitivity
    {
        void SetProfileXDirectionXSensitivity(int profileNumber, int sensitivity, CalibrationDirections direction);
        void SetChannelXDirectionXSensitivity(int channelNumber, int sensitivity, CalibrationDirections direction);
        int GetProfileXDirectionXSensitivity(int profileNumber, CalibrationDirections direction);
        int GetChannelXDirectionXSensitivity(int channelNumber, CalibrationDirections direction);
    }
}
