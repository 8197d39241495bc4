/*
 * Builds a current input implementer from the profile calibration models.
 */
namespace ALDEVIA.Devices {
    internal interface ICreateCurrentInputImplementer {
        ICurrentInputCharacteristicImplementer CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
