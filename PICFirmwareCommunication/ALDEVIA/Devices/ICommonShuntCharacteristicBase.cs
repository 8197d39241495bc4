/*
 * Reads shunt switch state as an int, by channel or profile.
 */
namespace ALDEVIA.Devices {
    internal interface ICommonShuntCharacteristicBase {
        int GetDeviceChannelShuntSwitchState(int channelNumber);
        int GetDeviceProfileShuntSwitchState(int profileNumber);
    }
}
