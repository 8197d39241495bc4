/*
 * Same operations as ISupportBandwidth, but every call takes the lookup table as an argument
 * instead of exposing one as a property.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices {
    internal interface ISupportBandwidthCharacteristicImplementer {
        string GetChannelXFilterMode(int channel, CommonLookUpTable lut);
        void SetChannelXFilterMode(int channel, string filterMode, CommonLookUpTable lut);
        string GetProfileXFilterMode(int profile, CommonLookUpTable lut);
        void SetProfileXFilterMode(int profile, string filterMode, CommonLookUpTable lut);
        List<string> GetAvailableBandwidths(CommonLookUpTable lut);
    }
}
