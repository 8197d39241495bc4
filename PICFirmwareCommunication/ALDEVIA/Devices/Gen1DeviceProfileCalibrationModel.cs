/*
 * Defines the per-model profile calibration models for Gen 1 devices, each built from a profile
 * number and a channel number that go straight to the base constructor. The models that implement
 * IProfileCharacteristicModel pick their sampling-rate lookup table in the constructor, and IPM505
 * and USB225 choose it by channel number. Those with the digital interface hold their calibration
 * settings in plain auto properties and each owns a NonLinearizationConversion. USB225 alone
 * copies its loading-point data into that converter, when LoadingPointSet is assigned, so
 * NumberOfLoadingPoints, ADCConversionOffset and ScaleFactor must be set before it.
 */
using System;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// This model adds nothing beyond the Gen 1 base.
    /// </summary>
    internal class DeviceIAA105ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel
	{
		/// <summary>
		/// Only forwards both numbers to the Gen 1 base; this model has no sampling-rate table or
		/// conversion service.
		/// </summary>
		internal DeviceIAA105ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
		}
	}

    /// <summary>
    /// The sampling-rate table depends on the channel: channels 1 to 4 use the ADC2 table and all
    /// others use the standard IHH505 table.
    /// </summary>
    internal class DeviceIPM505ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel,
        ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel,
        ISupportCurrentInputProfileCalibrationModel,
        ISupportTedsProfileCalibrationModel
    {
        /// <summary>
        /// SamplingRateLUT has no setter, so this constructor is the only place it can be assigned,
        /// and the table chosen here stays fixed for the life of the object.
        /// </summary>
        internal DeviceIPM505ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
        {
            // The range is inclusive, so channel 0 and channels above 4 fall through to the
            // standard table.
            if (channelNumber >= 1 && channelNumber <= 4)
            {
                SamplingRateLUT = new IHH505ADC2SamplingRateLUT();
            }
            else
            {
                SamplingRateLUT = new IHH505SamplingRateLUT();
            }
        }

        #region ISupportDigitalProfileCalibrationModel interface

        public int? NumberOfLoadingPoints
        {
            get;
            set;
        }

        /// <summary>
        /// Setting this only stores the set; unlike the USB225 model, nothing here copies its
        /// values into ADCConversionService.
        /// </summary>
        public DigitalCalibrationLoadingPointSet LoadingPointSet
        {
            get;
            set;
        }

        public UnitsOfMeasure? UnitOfMeasure
        {
            get;
            set;
        }

        /// <summary>
        /// Stored only; in this class it is not applied to ADCConversionService.
        /// </summary>
        public double? ADCConversionOffset
        {
            get;
            set;
        }

        public double? ScaleFactor
        {
            get;
            set;
        }

        #endregion

        #region IProfileCharacteristicModel interface

        /// <summary>
        /// Assigned once in the constructor from the channel number, e.g. channel 2 gets the ADC2
        /// table and channel 5 the standard one.
        /// </summary>
        public CommonLookUpTable SamplingRateLUT
        {
            get;
        }

        /// <summary>
        /// Held as text, with no check against SamplingRateLUT in this class.
        /// </summary>
        public string SamplingRate
        {
            get;
            set;
        }

        #endregion
        #region ISupportCurrentInputProfileCalibrationModel interface

        public string CurrentInput
        {
            get;
            set;
        }

        /// <summary>
        /// No constructor here assigns this table, so it stays null until a caller sets it.
        /// </summary>
        public CommonLookUpTable CurrentInputLUT
        {
            get;
            set;
        }
        #endregion
        #region ISupportTedsProfileCalibrationModel interface
        /// <summary>
        /// Settable here, unlike the QIA and QTA models in this file, where it is get-only.
        /// </summary>
        public bool TEDSScalingIsEnabled
        {
            get;
            set;
        }
        #endregion

        public bool IsMultipleDirections
        {
            get;
            set;
        }
        /// <summary>
        /// The initializer gives every instance its own converter, so it is non-null unless a
        /// caller replaces it through the public setter.
        /// </summary>
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        /// <summary>
        /// The internal setter limits changes of the TEDS unit to code in this assembly.
        /// </summary>
        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure { get; internal set; }

    }

    /// <summary>
    /// Declares the TEDS members as get-only with no setter, so they keep their default values of
    /// false and the enum's zero value.
    /// </summary>
    internal class DeviceQIA123ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel,
        ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel,
        ISupportCurrentInputProfileCalibrationModel
	{
		/// <summary>
		/// Uses the general Gen 1 table for every channel, with no channel-based choice.
		/// </summary>
		internal DeviceQIA123ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
            SamplingRateLUT = new Gen1DeviceGeneralSamplingRateLUT();
        }
        public bool IsMultipleDirections
		{
			get;
			set;
		}

		#region ISupportDigitalProfileCalibrationModel interface

		public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}

		#endregion

		#region IProfileCharacteristicModel interface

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
		#region ISupportCurrentInputProfileCalibrationModel interface

		public string CurrentInput
		{
			get;
			set;
		}

		public CommonLookUpTable CurrentInputLUT
		{
			get;
			set;
		}
		#endregion
		#region ISupportTedsProfileCalibrationModel interface
		/// <summary>
		/// With no setter this is always false for this model.
		/// </summary>
		public bool TEDSScalingIsEnabled
		{
            get;
		}
		#endregion
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure
        {
            get;
        }
    }

    /// <summary>
    /// Adds nothing to the Gen 1 base, so it implements neither the digital nor the characteristic
    /// interface and has no sampling-rate table.
    /// </summary>
    internal class DeviceQIA124ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel
	{
		internal DeviceQIA124ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
		}
	}

    /// <summary>
    /// Same shape as QIA123, but it uses the QIA125 sampling-rate table.
    /// </summary>
    internal class DeviceQIA125ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel,
        ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel,
        ISupportCurrentInputProfileCalibrationModel
	{
		/// <summary>
		/// The QIA125 table is used for every channel number.
		/// </summary>
		internal DeviceQIA125ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
            SamplingRateLUT = new QIA125SamplingRateLUT();
        }
        public bool IsMultipleDirections
		{
			get;
			set;
		}
		#region ISupportDigitalProfileCalibrationModel interface

		public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}

		#endregion

		#region IProfileCharacteristicModel interface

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
		#region ISupportCurrentInputProfileCalibrationModel interface

		public string CurrentInput
		{
			get;
			set;
		}

		public CommonLookUpTable CurrentInputLUT
		{
			get;
			set;
		}
		#endregion
		#region ISupportTedsProfileCalibrationModel interface
		/// <summary>
		/// The class does not list ISupportTedsProfileCalibrationModel, so this is a plain get-only
		/// member that stays false.
		/// </summary>
		public bool TEDSScalingIsEnabled
		{
            get;
		}
		#endregion
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure
        {
            get;
        }
    }

    /// <summary>
    /// Has no current-input support, unlike QIA123 and QIA125.
    /// </summary>
    internal class DeviceQIA128ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel, ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel
	{
		/// <summary>
		/// The QIA128 table is used for every channel number.
		/// </summary>
		internal DeviceQIA128ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
            SamplingRateLUT = new QIA128SamplingRateLUT();
        }
        public bool IsMultipleDirections
		{
			get;
			set;
		}

		#region ISupportDigitalProfileCalibrationModel interface

		public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}

		#endregion

		#region IProfileCharacteristicModel interface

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
		#region ISupportTedsProfileCalibrationModel interface
		public bool TEDSScalingIsEnabled
		{
            get;
		}
		#endregion
        /// <summary>
        /// Each instance starts with its own NonLinearizationConversion; nothing in this class
        /// writes loading-point data into it.
        /// </summary>
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure
        {
            get;
        }
    }

    /// <summary>
    /// Derives from ProfileCalibrationModel directly rather than the Gen 1 model, so it is not a
    /// Gen1DeviceProfileCalibrationModel.
    /// </summary>
    internal class DeviceQIA131ProfileCalibrationModel : ProfileCalibrationModel, ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel
    {
        /// <summary>
        /// Declared here, but nothing in this class raises it.
        /// </summary>
        public event EventHandler SamplingRateChanged;

        /// <summary>
        /// Calls ProfileCalibrationModel's constructor directly with the same two numbers.
        /// </summary>
        internal DeviceQIA131ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
            // One fixed table for all channels, independent of channelNumber.
            SamplingRateLUT = new QIA131Rev001LUT();
        }

        public bool IsMultipleDirections
		{
			get;
			set;
		}

		#region ISupportDigitalProfileCalibrationModel interface

		public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}

		#endregion

		#region IProfileCharacteristicModel interface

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
		#region ISupportTedsProfileCalibrationModel interface
		public bool TEDSScalingIsEnabled
		{
            get;
		}
		#endregion
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure
        {
            get;
        }
    }

    /// <summary>
    /// Adds nothing to the Gen 1 base and implements no extra interfaces.
    /// </summary>
    internal class DeviceQIA132ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel
	{
		internal DeviceQIA132ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
		}
	}

    internal class DeviceQTA144ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel,
        ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel,
        ISupportCurrentInputProfileCalibrationModel
	{
		/// <summary>
		/// Same general Gen 1 table as QIA123, used for every channel.
		/// </summary>
		internal DeviceQTA144ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
            SamplingRateLUT = new Gen1DeviceGeneralSamplingRateLUT();
        }

        #region ISupportDigitalProfileCalibrationModel interface

        public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get;
			set;
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		public double? ADCConversionOffset
		{
            get;
            set;
		}

		public double? ScaleFactor
		{
			get;
			set;
		}
		/// <summary>
		/// Declared inside the digital region, but it is a plain settable flag with no link to the
		/// loading points.
		/// </summary>
		public bool IsMultipleDirections
		{
			get;
			set;
		}
		#endregion

		#region IProfileCharacteristicModel interface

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
		#region ISupportCurrentInputProfileCalibrationModel interface

		public string CurrentInput
		{
			get;
			set;
		}

		public CommonLookUpTable CurrentInputLUT
		{
			get;
			set;
		}
		#endregion
		#region ISupportTedsProfileCalibrationModel interface
		public bool TEDSScalingIsEnabled
		{
            get;
		}
		#endregion
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure
        {
            get;
        }
    }

    /// <summary>
    /// The sampling-rate table depends on the channel: channels 1 to 4 use the ADC2 table and the
    /// rest use the ProElite table.
    /// </summary>
    public class DeviceUSB225ProfileCalibrationModel : Gen1DeviceProfileCalibrationModel,
        ISupportDigitalProfileCalibrationModel, IProfileCharacteristicModel,
        ISupportCurrentInputProfileCalibrationModel,
        ISupportTedsProfileCalibrationModel
	{
		/// <summary>
		/// Channels 1 to 4 inclusive take the ADC2 table; channel 0, negative numbers and channels
		/// above 4 take the ProElite table.
		/// </summary>
		internal DeviceUSB225ProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
			if(channelNumber >= 1 && channelNumber <= 4)
			{
				SamplingRateLUT = new DeviceUSB225ADC2SamplingRateLUT();
			}
			else 
			{
				SamplingRateLUT = new DeviceUSB225ProEliteSamplingRateLUT();
			}
		}

		#region ISupportDigitalProfileCalibrationModel interface

		/// <summary>
		/// Read only inside the LoadingPointSet setter, so changing it later does not reload or
		/// clear the converter until LoadingPointSet is assigned again.
		/// </summary>
		public int? NumberOfLoadingPoints
		{
			get;
			set;
		}

		/// <summary>
		/// Backing field, because setting the loading-point set also pushes its values into
		/// ADCConversionService.
		/// </summary>
		DigitalCalibrationLoadingPointSet _loadingPointSet = null;
		public DigitalCalibrationLoadingPointSet LoadingPointSet
		{
			get
			{
				// Returns the stored set as given, without reading anything back from
				// ADCConversionService.
				return _loadingPointSet;
			}
			set
			{
				// Stored before the converter is touched, so the getter returns the new set even
				// if a later step in this setter throws.
				_loadingPointSet = value;
				// NumberOfLoadingPoints must be set before LoadingPointSet; if it is null or 0 the
				// comparison is false and the conversion arrays are cleared instead.
				if (NumberOfLoadingPoints > 0)
				{
					// The positive-direction values and offsets are read without null checks, so
					// the set must hold a positive full scale and a positive offset.
					ADCConversionService.LoadingPointValuesDirection1 = _loadingPointSet.GetPostiveDirectionADCValues();
					// Negative-direction ADC values are converted from uint to double to match the
					// property type for direction 2.
					ADCConversionService.LoadingPointValuesDirection2 = Array.ConvertAll<uint, double>(_loadingPointSet.GetNegativeDirectionADCValues(), new Converter<uint, double>(x => x));
					// The load arrays are passed through as returned, while only the negative ADC
					// values need converting.
					ADCConversionService.LoadOfLoadingPointsDirection1 = _loadingPointSet.GetPositiveDirectionLoads();
					ADCConversionService.LoadOfLoadingPointsDirection2 = _loadingPointSet.GetNegativeDirectionLoads();
					// Full scale and offset for direction 1 are read straight from the set, so a
					// null positive full scale or offset throws here.
					ADCConversionService.FullScaleLoadDirection1 = _loadingPointSet.PositiveDirectionFullScale.Load;
					// A missing negative full scale or offset is written as 0, which lets a set
					// with a single direction pass through.
					ADCConversionService.FullScaleLoadDirection2 = _loadingPointSet.NegativeDirectionFullScale == null ? 0 : _loadingPointSet.NegativeDirectionFullScale.Load;
					ADCConversionService.FullScaleValueDirection1 = _loadingPointSet.PositiveDirectionFullScale.ADCValue;
					// The cast keeps both branches of the conditional typed as uint, matching
					// ADCValue.
					ADCConversionService.FullScaleValueDirection2 = _loadingPointSet.NegativeDirectionFullScale == null ? (uint)0 : _loadingPointSet.NegativeDirectionFullScale.ADCValue;
					// Offset load and ADC value come from the same set as the loading points, so
					// both directions stay consistent with one calibration.
					ADCConversionService.OffsetLoadDirection1 = _loadingPointSet.PositiveDirectionOffset.Load;
					ADCConversionService.OffsetLoadDirection2 = _loadingPointSet.NegativeDirectionOffset == null ? 0 : _loadingPointSet.NegativeDirectionOffset.Load;
					ADCConversionService.OffsetValueDirection1 = _loadingPointSet.PositiveDirectionOffset.ADCValue;
					ADCConversionService.OffsetValueDirection2 = _loadingPointSet.NegativeDirectionOffset == null ? (uint)0 : _loadingPointSet.NegativeDirectionOffset.ADCValue;
					// A null ADCConversionOffset keeps the converter's current Offset, e.g. null
					// leaves an earlier 2.5 in place, while 1.0 replaces it.
					ADCConversionService.Offset = ADCConversionOffset ?? ADCConversionService.Offset;
					// A scale factor of 0 is replaced with 1, while any other value is kept.
					ADCConversionService.ScaleFactor = (ScaleFactor ?? ADCConversionService.ScaleFactor) == 0 ? 1 : (ScaleFactor ?? ADCConversionService.ScaleFactor);
				}
				else
				{
					// Empty arrays rather than null, so the converter always sees arrays it can
					// read.
					ADCConversionService.LoadingPointValuesDirection1 = new uint[0];
					// Only the four arrays are reset; full scale, offset, Offset and ScaleFactor
					// values from an earlier set stay in the converter.
					ADCConversionService.LoadingPointValuesDirection2 = new double[0];
					ADCConversionService.LoadOfLoadingPointsDirection1 = new float[0];
					ADCConversionService.LoadOfLoadingPointsDirection2 = new float[0];
				}
			}
		}

		public UnitsOfMeasure? UnitOfMeasure
		{
			get;
			set;
		}

		/// <summary>
		/// Applied only when LoadingPointSet is assigned, so a new value set afterwards has no
		/// effect on the converter until the set is assigned again.
		/// </summary>
		public double? ADCConversionOffset
		{
            get;
            set;
		}

		/// <summary>
		/// Like ADCConversionOffset, this reaches the converter only through the LoadingPointSet
		/// setter, where 0 or a null with a converter value of 0 becomes 1.
		/// </summary>
		public double? ScaleFactor
		{
			get;
			set;
		}

		#endregion

		#region IProfileCharacteristicModel interface

		/// <summary>
		/// First assigned in the constructor from the channel number.
		/// </summary>
		public CommonLookUpTable SamplingRateLUT
		{
			get;
            // Internal setter, so code in the assembly can swap the table after construction.
            internal set;
		}

		public string SamplingRate
		{
			get;
			set;
		}

		#endregion	
        #region ISupportCurrentInputProfileCalibrationModel interface

		public string CurrentInput
		{
			get;
			set;
		}

		/// <summary>
		/// Stays null until a caller sets it; the constructor assigns only the sampling-rate table.
		/// </summary>
		public CommonLookUpTable CurrentInputLUT
		{
			get;
			set;
		}
		#endregion	
        #region ISupportTedsProfileCalibrationModel interface
		/// <summary>
		/// Has a public setter here, unlike the QIA and QTA models.
		/// </summary>
		public bool TEDSScalingIsEnabled
		{
			get;
			set;
		}
		#endregion
		
		public bool IsMultipleDirections
		{
			get;
			set;
		}

        /// <summary>
        /// Replacing the converter after LoadingPointSet has been assigned leaves the new one
        /// without loading-point data until LoadingPointSet is assigned again.
        /// </summary>
        public Conversion ADCConversionService { get; set; } = new NonLinearizationConversion();

        public TEDSUnitOfMeasureEnum TEDSUnitOfMeasure { get; internal set; }
	}

	/// <summary>
	/// Adds nothing over ProfileCalibrationModel; all models in this file derive from it except
	/// QIA131, so a type check against this class leaves QIA131 out.
	/// </summary>
	public class Gen1DeviceProfileCalibrationModel : ProfileCalibrationModel
	{
		/// <summary>
		/// Internal constructor, so instances can be created only from code in this assembly,
		/// through this class or its subclasses.
		/// </summary>
		internal Gen1DeviceProfileCalibrationModel(int profileNumber, int channelNumber) : base(profileNumber, channelNumber)
		{
		}
	}
}
