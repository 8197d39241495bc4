/*
 * Declares DAC calibration access. Points are set per channel or profile and read back by
 * loading-point index and calibration direction, plus a max-voltage query and an enable flag.
 */
namespace ALDEVIA.Devices
{
    interface ISupportDACCalibration
    {
        bool DACMaxVoltageIsEnabled { get; set; }
        void SetChannelXDACCalibrationPoint(int channel, DACCalibrationPoint point);
        void SetProfileXDACCalibrationPoint(int profileNumber, DACCalibrationPoint point);
        int GetDACMaxVoltage(int channelNumber);
        DACCalibrationPoint GetChannelXDACCalibrationPoint(int channel, int loadingPoint, CalibrationDirections direction);
        DACCalibrationPoint GetProfileXDACCalibrationPoint(int profileNumber, int loadingPoint, CalibrationDirections direction);
    }
}
