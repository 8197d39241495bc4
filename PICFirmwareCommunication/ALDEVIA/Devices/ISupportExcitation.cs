/*
 * Per-channel excitation value, read and written as a string.
 */
namespace ALDEVIA.Devices
{
    interface ISupportExcitation
    {
        string GetChannelXExcitation(int channelNumber);

        void SetChannelXExcitation(int channelNumber, string value);
    }
}
