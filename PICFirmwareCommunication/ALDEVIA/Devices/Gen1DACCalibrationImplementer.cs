using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// DAC calibration points are raw bit counts the firmware keeps per profile, loading point and
    /// direction. The caller gives the profile's number of loading points, which places the point
    /// in the firmware's DAC table.
    /// </summary>
    internal class Gen1DACCalibrationImplementer : CharacteristicImplementer, ISupportDACCalibrationCharacteristicImplementer
    {
        internal Gen1DACCalibrationImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        /// <summary>
        /// The channel is not used: the point is written to the given profile.
        /// </summary>
        public void SetChannelXDACCalibrationPoint(int channel, int profile, int numberOfLoadingPoints, DACCalibrationPoint point)
        {
            SetProfileXDACCalibrationPoint(profile, numberOfLoadingPoints, point);
        }

        public void SetProfileXDACCalibrationPoint(int profile, int numberOfLoadingPoints, DACCalibrationPoint point)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXDigitalToAnalogCalibrationValueAtPointX(point.BitCount, point.PointIndex, profile, point.Direction, numberOfLoadingPoints);
        }

        /// <summary>
        /// The key is a DAC output range code; the table gives that range's upper end.
        /// </summary>
        public int GetDACMaxVoltage(int channelNumber, int key, CommonLookUpTable lut)
        {
            return (lut as DACOutputRangeLUT).GetMaxVoltage(key);
        }

        public DACCalibrationPoint GetChannelXDACCalibrationPoint(int channel, int profile, int numberOfLoadingPoints, int loadingPoint, CalibrationDirections direction)
        {
            return GetProfileXDACCalibrationPoint(profile, numberOfLoadingPoints, loadingPoint, direction);
        }

        public DACCalibrationPoint GetProfileXDACCalibrationPoint(int profile, int numberOfLoadingPoints, int loadingPoint, CalibrationDirections direction)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            return gen1Dci.GetDACCalibrationPoint(loadingPoint, direction, profile, numberOfLoadingPoints);
        }
    }
}
