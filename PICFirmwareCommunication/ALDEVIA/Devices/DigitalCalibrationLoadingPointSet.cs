/*
 * Keeps the calibration loading points for both directions in one private list and answers queries
 * on it: points of one direction sorted by PointIndex, the end points of each direction, and their
 * ADC values and loads as arrays. Points can be replaced all at once, or one point can have its
 * load and ADC value overwritten in place, matched by index and direction.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.Devices
{
    public class DigitalCalibrationLoadingPointSet
    {

        private List<LoadingPoint> DigitalCalibrationPoints { get; set; }

        /// <summary>
        /// The list is copied, so later adds or removes on the caller's list do not change this
        /// set; the LoadingPoint objects themselves are shared with the caller.
        /// </summary>
        internal DigitalCalibrationLoadingPointSet(List<LoadingPoint> withPoints)
        {
            DigitalCalibrationPoints = new List<LoadingPoint>(withPoints);
        }

        public int Count() => DigitalCalibrationPoints.Count();

        public void UpdateAllPoints(List<LoadingPoint> newPoints)
        {
            DigitalCalibrationPoints.Clear();
            DigitalCalibrationPoints = null;
            DigitalCalibrationPoints = new List<LoadingPoint>(newPoints);
        }

        /// <summary>
        /// Finds the first point with the same PointIndex and Direction and overwrites its Load and
        /// ADCValue in place; if none matches, nothing changes and no point is added.
        /// </summary>
        public void UpdateLoadingPointLoadAndADCValue(LoadingPoint loadingPoint)
        {
            LoadingPoint point = DigitalCalibrationPoints.Where(x => x.PointIndex == loadingPoint.PointIndex && x.Direction == loadingPoint.Direction).FirstOrDefault();
            if (point != null)
            {
                point.Load = loadingPoint.Load;
                point.ADCValue = loadingPoint.ADCValue;
            }
        }

        public List<LoadingPoint> GetPointsByDirection(CalibrationDirections direction)
        {
            return DigitalCalibrationPoints.Where(x => x.Direction == direction).OrderBy(x => x.PointIndex).ToList();
        }

        /// <summary>
        /// The positive offset is the positive point whose PointIndex is exactly 0, or null if
        /// there is none.
        /// </summary>
        public LoadingPoint PositiveDirectionOffset => DigitalCalibrationPoints.Where(x => x.PointIndex == 0 && x.Direction == CalibrationDirections.Positive).FirstOrDefault();

        /// <summary>
        /// The negative offset is instead the negative point with the lowest PointIndex, whatever
        /// that index is; full scale in each direction is the point with the highest PointIndex.
        /// </summary>
        public LoadingPoint NegativeDirectionOffset => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Negative).OrderBy(x => x.PointIndex).Skip(0).FirstOrDefault();
        public LoadingPoint PositiveDirectionFullScale => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Positive).OrderBy(x => x.PointIndex).LastOrDefault();
        public LoadingPoint NegativeDirectionFullScale => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Negative).OrderBy(x => x.PointIndex).LastOrDefault();

        /// <summary>
        /// Each array is ordered by PointIndex, so element k of the ADC array and element k of the
        /// load array for the same direction come from the same point.
        /// </summary>
        public uint[] GetPostiveDirectionADCValues() => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Positive).OrderBy(x => x.PointIndex).Select(x => x.ADCValue).ToArray();
        public uint[] GetNegativeDirectionADCValues() => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Negative).OrderBy(x => x.PointIndex).Select(x => x.ADCValue).ToArray();

        public float[] GetPositiveDirectionLoads() => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Positive).OrderBy(x => x.PointIndex).Select(x => x.Load).ToArray();
        internal LoadingPoint GetLoadingPoint(int calibrationPoint, CalibrationDirections direction) => DigitalCalibrationPoints.Where(x => x.PointIndex == calibrationPoint && x.Direction == direction).FirstOrDefault();

        internal float[] GetNegativeDirectionLoads() => DigitalCalibrationPoints.Where(x => x.Direction == CalibrationDirections.Negative).OrderBy(x => x.PointIndex).Select(x => x.Load).ToArray();
    }

}
