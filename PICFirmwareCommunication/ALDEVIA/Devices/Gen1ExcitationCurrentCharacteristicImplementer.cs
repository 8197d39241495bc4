/*
 * Reads the excitation current of one device channel from a second-firmware-version device.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    internal class Gen1ExcitationCurrentCharacteristicImplementer : CharacteristicImplementer, IExcitationCurrentCharacteristicImplementer
    {
        internal Gen1ExcitationCurrentCharacteristicImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels) : base(DCI, profileCalibrationModels) { }
        public uint GetDeviceChannelExciationCurrent(int channelNumber)
        {
            // A direct cast, so a DCI of any other type throws InvalidCastException here rather
            // than yielding null.
            return ((FirmwareVersion2CommunicationInterface)DCI).GetDeviceChannelExcitationCurrent(channelNumber);
        }
    }
}
