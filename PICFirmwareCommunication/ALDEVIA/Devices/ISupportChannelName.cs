/*
 * Channel names as strings per channel, with a read-only channel name lookup table.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices {
    internal interface ISupportChannelName {
        CommonLookUpTable ChannelNameLUT { get; }
        string GetChannelXChannelName(int channel);
        void SetChannelXChannelName(int channel, string name);
    }
}
