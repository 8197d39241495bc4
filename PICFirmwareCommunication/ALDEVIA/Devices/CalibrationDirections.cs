/*
 * Calibration direction used across interfaces; Positive is 0, Negative is 1.
 */
namespace ALDEVIA.Devices {
    public enum CalibrationDirections {
        Positive = 0,
        Negative = 1
    }
}
