/*
 * Per-profile analog span and offset, read and written as uint for one calibration direction,
 * without channel forms.
 */
namespace ALDEVIA.Devices {
    internal interface IAnalogCharacteristicImplementer {
        uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction);
        uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction);
        void SetProfileXDirectionXSpan(int profileNumber,CalibrationDirections direction, uint spanValue);
        void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offsetValue);
    }
}
