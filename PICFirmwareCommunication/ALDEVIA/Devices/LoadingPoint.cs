namespace ALDEVIA.Devices
{
    /// <summary>
    /// One digital calibration point: the load applied, the ADC value read at that load, and the
    /// point's index and direction in the profile's calibration table.
    /// </summary>
    public class LoadingPoint
    {
        public int PointIndex { get; set; }
        public float Load { get; set; }
        public uint ADCValue { get; set; }
        public CalibrationDirections Direction { get; set; }
    }
}
