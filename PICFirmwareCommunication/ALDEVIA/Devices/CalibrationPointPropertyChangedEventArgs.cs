/*
 * Event data for a calibration point change: besides the standard property name, it says which
 * calibration point changed and which loading point was involved.
 */
using System.ComponentModel;

namespace ALDEVIA.Devices
{
    internal class CalibrationPointPropertyChangedEventArgs : PropertyChangedEventArgs
    {
        internal CalibrationPointPropertyChangedEventArgs(string propertyName, int calibrationPointIndex, LoadingPoint lp) : base(propertyName)
        {
            CalibrationPoint = calibrationPointIndex;
            LoadingPointChanged = lp;
        }

        public int CalibrationPoint { get; set; }
        public LoadingPoint LoadingPointChanged { get; set; }
    }
}
