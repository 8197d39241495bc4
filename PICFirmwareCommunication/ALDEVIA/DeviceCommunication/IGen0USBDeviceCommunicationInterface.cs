/*
 * Adds USB board reads of excitation, shunt resistor, direction and profile analog output, plus a
 * switch write of two bytes that returns SetCommandResult.
 */
using ALDEVIA.Devices;

namespace ALDEVIA.DeviceCommunication {
    internal interface IGen0USBDeviceCommunicationInterface : IGen0DeviceCommunicationInterface {
        SetCommandResult SetDigitalComponents(int sensorOutputNumber, byte switchNumber, byte highByte,
            byte lowByte);
        int GetExcitation(int sensorOutputNumber);
        int GetShuntResistor(int sensorOutputNumber);
        int GetProfileXAnalogVoltageOutput(int profile);
        int GetDirection(int sensorOutputNumber);
    }
}
