/*
 * Worker side of DAC calibration. Unlike ISupportDACCalibration, callers pass the profile and the
 * number of loading points explicitly, and the max-voltage query also takes a key and a lookup
 * table, so all of these come from the caller.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    interface ISupportDACCalibrationCharacteristicImplementer
    {
        void SetChannelXDACCalibrationPoint(int channel, int profile, int numberOfLoadingPoints, DACCalibrationPoint point);
        void SetProfileXDACCalibrationPoint(int profile, int numberOfLoadingPoints, DACCalibrationPoint point);
        int GetDACMaxVoltage(int channelNumber, int key, CommonLookUpTable lut);
        DACCalibrationPoint GetChannelXDACCalibrationPoint(int channel, int profile, int numberOfLoadingPoints, int loadingPoint, CalibrationDirections direction);
        DACCalibrationPoint GetProfileXDACCalibrationPoint(int profile, int numberOfLoadingPoints, int loadingPoint, CalibrationDirections direction);
    }
}
