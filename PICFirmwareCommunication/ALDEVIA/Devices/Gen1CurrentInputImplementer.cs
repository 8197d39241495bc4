using System;
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Current input of a profile, read from and written to the device on every call and converted
    /// through the lookup table the caller passes. Unlike Gen1CurrentInputCharacteristicImplementer
    /// it keeps no copy in the profile models.
    /// </summary>
    internal class Gen1CurrentInputImplementer : CharacteristicImplementer, ISupportCurrentInputCharacteristicImplementer
    {
        public event EventHandler<CurrentInputChangedEventArgs> ChannelXCurrentInputChanged;

        internal Gen1CurrentInputImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        /// <summary>
        /// The device passes the channel's profile as the channel argument, so it is used as the
        /// profile index.
        /// </summary>
        public string GetChannelXCurrentInput(int channel, CommonLookUpTable lut)
        {
            return GetProfileXCurrentInput(channel, lut);
        }

        /// <summary>
        /// The input is written to the profile, then listeners learn which channel to refresh.
        /// </summary>
        public void SetChannelXCurrentInput(int channel, int profile, string currentInput, CommonLookUpTable lut)
        {
            SetProfileXCurrentInput(profile, currentInput, lut);
            ChannelXCurrentInputChanged?.Invoke(this, new CurrentInputChangedEventArgs() { ChannelNumber = channel });
        }

        public string GetProfileXCurrentInput(int profile, CommonLookUpTable lut)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            return lut.DetermineValueFromKey(gen1Dci.GetProfileXCurrentInput(profile));
        }

        /// <summary>
        /// The first argument is the profile. No event is raised, as no channel is known here.
        /// </summary>
        public void SetProfileXCurrentInput(int channel, string currentInput, CommonLookUpTable lut)
        {
            int key = lut.DetermineKeyFromValue(currentInput);
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXCurrentInput(channel, key);
        }
    }
}
