/*
 * Builds a gain implementer from the given profile calibration models.
 */
namespace ALDEVIA.Devices {
    internal interface ICreateGainImplementer {
        ISupportGainCharacterisitcImplementer CreateGainCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels);
    }
}
