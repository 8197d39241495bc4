/*
 * Single query that returns a channel's sensor health as a string.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportSensorHealth
    {
        string GetChannelXSensorHealth(int channelNumber);
    }
}
