/*
 * DeviceIHH505Factory implements this by returning a Gen1DigitalCharacteristicImplementer over its
 * communication interface.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices {
    internal interface ICreateDigitalCharacteristicImplementer {
        IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
