/*
 * Implemented by device factories, such as DeviceIHH505Factory, to build analog implementers.
 */
namespace ALDEVIA.Devices {
    internal interface ICreateAnalogCharacteristicImplementer {
        IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
