/*
 * Builds an output range implementer from profile calibration models.
 */
namespace ALDEVIA.Devices {
    internal interface ICreateAnalogOutputCharacteristicImplementer {
        IAnalogOutputRangeImplementer CreateAnalogOutputRangeImplementer(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
