/*
 * Passes offset and span calibration values for each profile and direction straight between
 * callers and a second-firmware-version device interface. No lookup table or cache is involved:
 * each call goes to the device and returns or sends the raw unsigned value.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    internal class Gen1AnalogCharacteristicImplementer : CharacteristicImplementer, IAnalogCharacteristicImplementer
    {
        internal Gen1AnalogCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            // The direction enum is sent as its integer value, so the device's direction numbering
            // must match the enum's underlying values.
            return gen1Dci.GetProfileXDirectionXOffset(profileNumber, (int)direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            return gen1Dci.GetProfileXDirectionXSpan(profileNumber, (int)direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offsetValue)
        {
            var gen1DCI = DCI as IFirmwareVersion2CommunicationInterface;
            // The value is written as given; nothing here checks its range, so any uint reaches
            // the device.
            gen1DCI.SetProfileXDirectionXOffset(profileNumber, (int)direction, offsetValue);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint spanValue)
        {
            var gen1DCI = DCI as IFirmwareVersion2CommunicationInterface;
            gen1DCI.SetProfileXDirectionXSpan(profileNumber, (int)direction, spanValue);
        }

    }
}
