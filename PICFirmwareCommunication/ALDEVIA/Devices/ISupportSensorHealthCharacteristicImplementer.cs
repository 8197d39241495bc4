/*
 * Worker side of sensor health, with the same signature as ISupportSensorHealth.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportSensorHealthCharacteristicImplementer
    {
        string GetChannelXSensorHealth(int channelNumber);
    }
}
