/*
 * Torque sensor output type as a string per channel or profile, with a read-only lookup table
 * named SensorOutputType.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal interface ISupportTorqueSensorOutputType
    {
        CommonLookUpTable SensorOutputType { get; }
        string GetChannelXSensorOutputType(int channel);
        string GetProfileXSensorOutputType(int profileNumber);
        void SetChannelXSensorOutputType(int channel, string outputType);
        void SetProfileXSensorOutputType(int profileNumber, string outputType);
    }
}
