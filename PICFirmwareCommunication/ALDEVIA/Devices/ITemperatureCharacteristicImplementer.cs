/*
 * Worker side of device temperature, with the same signature as ISupportTemperature.
 */
namespace ALDEVIA.Devices
{
    internal interface ITemperatureCharacteristicImplementer
    {
        double GetDeviceTemperature();
    }
}
