/*
 * Reads a channel's excitation current as an unsigned integer.
 */
namespace ALDEVIA.Devices {
    internal interface IExcitationCurrentCharacteristicImplementer {
        uint GetDeviceChannelExciationCurrent(int channelNumber);
    }
}
