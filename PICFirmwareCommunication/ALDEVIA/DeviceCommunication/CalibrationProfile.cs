using System;
using System.Collections.Generic;
using ALDEVIA.Devices;

namespace ALDEVIA.DeviceCommunication
{
    /// <summary>
    /// The CalibrationProfile class represents a calibration profile
    /// or collection of user-defined settings for a DSP or AMP device.
    /// </summary>
    internal class CalibrationProfile
    {

        /// <summary>
        /// Creates a CalibrationProfile with the given profile number.
        /// </summary>
        public CalibrationProfile(Int32 profileNumber)
        {
            // Only the profile number is set here; every other setting starts at its initializer,
            // for example two directions, sampling rate 4, serial number "0", and entries 0 and 1
            // of Offset and Span at zero.
            ProfileNumber = profileNumber;
        }

        /// <summary>
        /// Number of this profile
        /// </summary>
        public Int32 ProfileNumber { get; set; }

        #region Calibration Settings

        /// <summary>
        /// Digital offset value
        /// </summary>
        public Dictionary<int, UInt32> Offset { get; set; } = new Dictionary<int, UInt32>()
        {
            {0, 0},
            {1, 0}
        };

        /// <summary>
        /// Digital span value
        /// </summary>
        public Dictionary<int, UInt32> Span { get; set; } = new Dictionary<int, UInt32>()
        {
            {0, 0},
            {1, 0}
        };

        /// <summary>
        /// The index of calibration resistor
        /// </summary>
        public Int32? ChannelNumber { get; set; }

        /// <summary>
        /// Displayed unit of measurement
        /// </summary>
        public Int32 UnitOfMeasure { get; set; }

        /// <summary>
        /// Displayed unit of sensor serial number
        /// </summary>
        public string SensorSerialNumber { get; set; } = 0.ToString();

        /// <summary>
        /// Number of directions (1 or 2)
        ///    
        ///     1 - for tension only
        ///     2 - for tension & compression
        ///     
        /// </summary>
        public Int32 NumberOfDirections { get; set; } = 2;

        /// <summary>
        /// Sampling rate
        /// </summary>
        public Int32 SamplingRate { get; set; } = 4;

        /// <summary>
        /// Number of loading points
        /// </summary>
        public Int32 NumberOfLoadingPoints { get; set; }

        /// <summary>
        /// Array of load values measured by a cert. machine
        /// </summary>
        private List<LoadingPoint> _digitalCalibrationPoints = new List<LoadingPoint>();

        /// <summary>
        /// The list is held by reference in both directions: the getter hands out the live list and
        /// the setter stores the caller's list as is, so later changes on either side show up in
        /// this profile. Assigning null is accepted and leaves the property null.
        /// </summary>
        public List<LoadingPoint> DigitalCalibrationPoints
        {
            // Starts as an empty list, so a new profile never returns null until null is assigned.
            get { return _digitalCalibrationPoints; }
            // No check is made against NumberOfLoadingPoints, so the count and the list length can
            // disagree.
            set { _digitalCalibrationPoints = value; }
        }

        /// <summary>
        /// Analog offset output range
        /// </summary>
        public Int32 AnalogOffsetOutputRange { get; set; }

        /// <summary>
        /// Analog span output range
        /// </summary>
        public Int32 AnalogSpanOutputRange { get; set; }

        /// <summary>
        /// Scaling for zero offset value
        ///
        ///     0.00 - for voltage output (0 - 10V)
        ///     0.25 - for current output (4 - 20mA)
        ///
        /// </summary>
        public double nullVoltageValue { get; set; }

        /// <summary>
        /// Type of direction (tension or compression)
        /// </summary>
        public Int32[] DirectionType { get; set; } = new Int32[2];

        /// <summary>
        /// If linearization is enabled, each measured sample will be an average
        /// of two others samples.
        /// </summary>
        public Boolean LinearizationIsEnabled { get; set; }

        /// <summary>
        /// Digital to analog shift offset value
        ///
        ///     0 - no shift
        ///     1 - 25 % shift
        ///     2 - 50 % shift
        ///     3 - 75 % shift
        ///
        /// </summary>
        public Int32 DigitalToAnalogOffsetValue { get; set; }

        /// <summary>
        /// Averaging state
        /// </summary>
        public Int32 AveragingState { get; set; }

        /// <summary> 
        /// Weight of averaging (1 to 3000)  
        /// </summary>
        public Int32 AveragingWeight { get; set; }

        /// <summary>
        /// Current input range of sensor
        /// </summary>
        public Int32 CurrentInput { get; set; }

        /// <summary>
        /// Mode of DAC output range (0-10 or 4-20)
        /// </summary>
        public Int32 DACOutputRange { get; set; }

        /// <summary> 
        /// Mode of digital output filter (2300 sps or 4350 sps)  
        /// </summary>
        public Int32 FilterMode { get; set; }

        #endregion Calibration Settings
    }
}
