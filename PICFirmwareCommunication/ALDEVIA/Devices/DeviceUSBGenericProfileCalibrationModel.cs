/*
 * Holds one profile's calibration settings for a generic USB device. It adds digital calibration
 * values, a sampling rate and TEDS state to the profile and channel numbers from the base model.
 * The nullable calibration values stay null until something assigns them.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceUSBGenericProfileCalibrationModel : ProfileCalibrationModel, ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel
	{
		public bool IsMultipleDirections
		{
			get;
			set;
		}

		internal DeviceUSBGenericProfileCalibrationModel(int profileNumber, int channelNumber, CommonLookUpTable samplingRateLUT) : base(profileNumber, channelNumber)
		{
            SamplingRateLUT = samplingRateLUT;
		}

		#region ISupportDigitalProfileCalibrationModel interface

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
            get;
            set;
		}

		public int? NumberOfLoadingPoints
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}
		#endregion

		#region IProfileCharacteristicModel interface

		/// <summary>
		/// Get-only, so it always holds the table given to the constructor.
		/// </summary>
		public CommonLookUpTable SamplingRateLUT
		{
			get;
		}

		public string SamplingRate
		{
			get;
			set;
		}

		#endregion

        #region ISupportTedsCommon interface
        /// <summary>
        /// Only code inside this assembly can change it, and outside callers can only read it.
        /// </summary>
        public bool TEDSScalingIsEnabled
        {
            get;
            internal set;
        }
        #endregion

        /// <summary>
        /// Each instance starts with a NonLinearizationConversion until a caller replaces it.
        /// </summary>
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure { get; internal set; }
	}
}
