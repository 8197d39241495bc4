/*
 * Per-channel shunt resistor value, read and written as a string.
 */
namespace ALDEVIA.Devices
{
    interface ISupportShuntResistorValue
    {
        string GetChannelXShuntResistorValue(int channelNumber);

        void SetChannelXShuntResistorValue(int channelNumber, string value);
    }
}
