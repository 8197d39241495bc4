/*
 * Filter mode per channel or profile as strings, with a bandwidth lookup table and a list of
 * available bandwidths.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices {
    internal interface ISupportBandwidth {
        CommonLookUpTable BandwidthLUT { get; }

        string GetChannelXFilterMode(int channel);
        void SetChannelXFilterMode(int channel, string filterMode);
        string GetProfileXFilterMode(int profile);
        void SetProfileXFilterMode(int profile, string filterMode);
        List<string> GetAvailableBandwidths();
    }
}
