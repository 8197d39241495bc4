/*
 * Gets and sets pulses per rotation per channel as int.
 */
namespace ALDEVIA.Devices {
    internal interface IPulseRotationCharacteristicImplementer {
        int GetChannelXPulsesPerRotation(int channel);
        void SetChannelXPulsesPerRotation(int channel, int value);
    }
}
