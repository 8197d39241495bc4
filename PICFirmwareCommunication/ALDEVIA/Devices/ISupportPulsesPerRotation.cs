/*
 * Pulses per rotation as integers, read and written per channel or per profile.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportPulsesPerRotation
    {
        int GetChannelXPulsesPerRotation(int channel);
        int GetProfileXPulsesPerRotation(int profileNumber);
        void SetChannelXPulsesPerRotation(int channel, int value);
        void SetProfileXPulsesPerRotation(int profileNumber, int value);
    }
}
