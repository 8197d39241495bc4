using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Pulses per rotation are the encoder PPR the firmware keeps per profile. The device passes
    /// the channel's profile as the channel argument.
    /// </summary>
    internal class Gen1PulseRotationImplementer : CharacteristicImplementer, IPulseRotationCharacteristicImplementer
    {
        internal Gen1PulseRotationImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public int GetChannelXPulsesPerRotation(int channel)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            return (int)gen1Dci.GetProfileXEncoderPPR(channel);
        }

        /// <summary>
        /// The firmware holds the PPR in 16 bits, so the value is narrowed to ushort.
        /// </summary>
        public void SetChannelXPulsesPerRotation(int channel, int value)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXEncoderPPR(channel, (ushort)value);
        }
    }
}
