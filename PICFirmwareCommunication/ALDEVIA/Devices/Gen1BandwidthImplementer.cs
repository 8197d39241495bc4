using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Bandwidth is the firmware filter mode of a profile, converted between display strings and
    /// firmware keys through the lookup table.
    /// </summary>
    internal class Gen1BandwidthImplementer : CharacteristicImplementer, ISupportBandwidthCharacteristicImplementer
    {
        internal Gen1BandwidthImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public List<string> GetAvailableBandwidths(CommonLookUpTable lut)
        {
            return lut.GetEntryValues();
        }

        /// <summary>
        /// The device passes the channel's profile as the channel argument, so it is used as the
        /// profile index.
        /// </summary>
        public string GetChannelXFilterMode(int channel, CommonLookUpTable lut)
        {
            return GetProfileXFilterMode(channel, lut);
        }

        public void SetChannelXFilterMode(int channel, string filterMode, CommonLookUpTable lut)
        {
            SetProfileXFilterMode(channel, filterMode, lut);
        }

        public string GetProfileXFilterMode(int profile, CommonLookUpTable lut)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            return lut.DetermineValueFromKey(gen1Dci.GetProfileXFilterMode(profile));
        }

        public void SetProfileXFilterMode(int profile, string filterMode, CommonLookUpTable lut)
        {
            int key = lut.DetermineKeyFromValue(filterMode);
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXFilterMode(profile, key);
        }
    }
}
