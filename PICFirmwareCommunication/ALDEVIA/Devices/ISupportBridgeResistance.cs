/*
 * Bridge resistance as an int, settable and readable by profile number or channel number.
 */
namespace ALDEVIA.Devices {
    internal interface ISupportBridgeResistance {
        void SetProfileXBridgeResistance(int profileNumber, int bridgeResistance);
        void SetChannelXBridgeResistance(int channelNumber, int bridgeResistance);
        int GetProfileXBridgeResistance(int profileNumber);
        int GetChannelXBridgeResistance(int channelNumber);
    }
}
