/*
 * Single query for the device temperature as a double.
 */
namespace ALDEVIA.Devices
{
    public interface ISupportTemperature
    {
        double GetDeviceTemperature();
    }
}
