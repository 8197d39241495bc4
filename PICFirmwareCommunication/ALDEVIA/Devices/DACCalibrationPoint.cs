/*
 * Pairs a calibration point index with its bit count and direction.
 */
namespace ALDEVIA.Devices
{
    public class DACCalibrationPoint
    {
        public int PointIndex { get; set; }
        public uint BitCount { get; set; }
        public CalibrationDirections Direction { get; set; }
    }
}
