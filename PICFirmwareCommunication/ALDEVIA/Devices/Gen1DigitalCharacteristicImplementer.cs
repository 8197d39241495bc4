using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Digital calibration of the Gen 1 firmware instruments. Each channel's model is filled from
    /// the device when this is built: loading point count, directions, loading points, unit of
    /// measure and sampling rate, and the model's conversion service is fed from its loading
    /// points. The getters answer from the model of the channel that uses the profile, and the
    /// setters write the device first and then the model. A profile that no channel uses has no
    /// model, so it is read from and written to the device directly.
    /// </summary>
    internal class Gen1DigitalCharacteristicImplementer : CharacteristicImplementer, IDigitalCharacteristicImplementer
    {
        internal Gen1DigitalCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels)
        {
            InitializeAllProfileCalibrationModels();
        }

        private IFirmwareVersion2CommunicationInterface Gen1DCI => DCI as IFirmwareVersion2CommunicationInterface;

        /// <summary>
        /// Reads every digital model again from the device, e.g. after TEDS data was written. The
        /// conversion service of each model is kept, with its scale factor and offset, and fed
        /// from the new loading points.
        /// </summary>
        internal void InitializeAllProfileCalibrationModels()
        {
            foreach (var profileCalibrationModel in ProfileCalibrationModels.OfType<ISupportDigitalProfileCalibrationModel>())
            {
                InitializeProfileCalibrationModel(profileCalibrationModel);
            }
        }

        /// <summary>
        /// Feeds the conversion service of the profile's models from their LoadingPointSet and
        /// direction setting. Call it after either was replaced on a model.
        /// </summary>
        internal void UpdateConversionVariables(int profileNumber)
        {
            foreach (var profileCalibrationModel in GetDigitalModels(profileNumber))
            {
                LoadConversionService(profileCalibrationModel);
            }
        }

        public LoadingPoint GetLoadingPoint(int calibrationPoint, CalibrationDirections direction, int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
            if (profileCalibrationModel != null)
            {
                // Null when the profile holds no such point.
                return profileCalibrationModel.LoadingPointSet.GetLoadingPoint(calibrationPoint, direction);
            }
            return Gen1DCI.GetDigitalCalibrationPoint(profileNumber, calibrationPoint, (int)direction, Gen1DCI.GetProfileXNumberOfLoadingPoints(profileNumber));
        }

        /// <summary>
        /// The count is per direction.
        /// </summary>
        public int GetNumberOfLoadingPoints(int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
            if (profileCalibrationModel != null)
            {
                return profileCalibrationModel.NumberOfLoadingPoints.GetValueOrDefault();
            }
            return Gen1DCI.GetProfileXNumberOfLoadingPoints(profileNumber);
        }

        /// <summary>
        /// The count also decides the device slots of the negative direction, so the loading points
        /// of the profile's models are read again after the write. A write the device refuses
        /// throws in the communication layer.
        /// </summary>
        public SetCommandResult SetNumberOfLoadingPoints(int numberOfLoadingPoints, int profileNumber)
        {
            Gen1DCI.SetProfileXNumberOfLoadingPoints(profileNumber, numberOfLoadingPoints);
            foreach (var profileCalibrationModel in GetDigitalModels(profileNumber))
            {
                profileCalibrationModel.NumberOfLoadingPoints = numberOfLoadingPoints;
                profileCalibrationModel.LoadingPointSet = new DigitalCalibrationLoadingPointSet(ReadLoadingPoints(profileNumber, numberOfLoadingPoints, profileCalibrationModel.IsMultipleDirections));
                LoadConversionService(profileCalibrationModel);
            }
            return SetCommandResult.OK;
        }

        /// <summary>
        /// Sorted by point index. The negative direction is empty on a profile with one direction.
        /// </summary>
        public IEnumerable<LoadingPoint> GetAllLoadingPointsForDirection(CalibrationDirections direction, int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
            if (profileCalibrationModel != null)
            {
                return profileCalibrationModel.LoadingPointSet.GetPointsByDirection(direction);
            }
            bool isMultipleDirections = Gen1DCI.GetProfileXNumberOfDirections(profileNumber) == 2;
            return ReadLoadingPoints(profileNumber, Gen1DCI.GetProfileXNumberOfLoadingPoints(profileNumber), isMultipleDirections).Where(x => x.Direction == direction).ToList();
        }

        /// <summary>
        /// Writes the point's load and ADC value to the device, then puts the point in the
        /// profile's models (added when the model did not hold it yet) and feeds their conversion
        /// service again.
        /// </summary>
        public SetCommandResult SetLoadingPoint(LoadingPoint loadingPoint, int profileNumber)
        {
            var profileCalibrationModels = GetDigitalModels(profileNumber).ToList();
            int numberOfLoadingPoints = profileCalibrationModels.Count > 0 ? profileCalibrationModels[0].NumberOfLoadingPoints.GetValueOrDefault() : Gen1DCI.GetProfileXNumberOfLoadingPoints(profileNumber);
            Gen1DCI.SetDigitalCalibrationPoint(loadingPoint, numberOfLoadingPoints, profileNumber);
            foreach (var profileCalibrationModel in profileCalibrationModels)
            {
                var loadingPointSet = profileCalibrationModel.LoadingPointSet;
                if (loadingPointSet.GetLoadingPoint(loadingPoint.PointIndex, loadingPoint.Direction) != null)
                {
                    loadingPointSet.UpdateLoadingPointLoadAndADCValue(loadingPoint);
                }
                else
                {
                    var allPoints = loadingPointSet.GetPointsByDirection(CalibrationDirections.Positive).Concat(loadingPointSet.GetPointsByDirection(CalibrationDirections.Negative)).ToList();
                    allPoints.Add(new LoadingPoint() { PointIndex = loadingPoint.PointIndex, Direction = loadingPoint.Direction, Load = loadingPoint.Load, ADCValue = loadingPoint.ADCValue });
                    loadingPointSet.UpdateAllPoints(allPoints);
                }
                LoadConversionService(profileCalibrationModel);
            }
            return SetCommandResult.OK;
        }

        public SetCommandResult SetProfileXUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber)
        {
            Gen1DCI.SetProfileXUnitOfMeasure((int)unitOfMeasure, profileNumber);
            foreach (var profileCalibrationModel in GetDigitalModels(profileNumber))
            {
                profileCalibrationModel.UnitOfMeasure = unitOfMeasure;
            }
            return SetCommandResult.OK;
        }

        /// <summary>
        /// The device points a channel's model at its new profile (ProfileNumber); this then reads
        /// that profile into the model, so later calls answer for it.
        /// </summary>
        public void UpdateProfileNumber(int profileNumber)
        {
            foreach (var profileCalibrationModel in GetDigitalModels(profileNumber))
            {
                InitializeProfileCalibrationModel(profileCalibrationModel);
            }
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
            if (profileCalibrationModel != null)
            {
                return profileCalibrationModel.UnitOfMeasure.Value;
            }
            return (UnitsOfMeasure)Gen1DCI.GetProfileXUnitOfMeasure(profileNumber);
        }

        /// <summary>
        /// The library holds no conversion between units, so only the profile's own unit can be
        /// asked for.
        /// </summary>
        public double GetReadingConvertedToUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber)
        {
            if (unitOfMeasure != GetProfileXUnitOfMeasure(profileNumber))
            {
                throw new NotSupportedException("A reading in " + unitOfMeasure + " needs a unit conversion, which is not available.");
            }
            return GetReading(profileNumber);
        }

        /// <summary>
        /// The raw value is requested for the channel that uses the profile and converted by that
        /// model's conversion service. Without loading points there is no curve, so NaN is
        /// returned.
        /// </summary>
        public double GetReading(int profileNumber)
        {
            var profileCalibrationModel = GetRequiredDigitalModel(profileNumber);
            uint adcValue = DCI.NormalDataRequest(((ProfileCalibrationModel)profileCalibrationModel).ChannelNumber.Value);
            if (profileCalibrationModel.ADCConversionService.NumberOfLoadingPoints == 0)
            {
                return double.NaN;
            }
            return profileCalibrationModel.ADCConversionService.ConvertADC(adcValue);
        }

        public void UpdateProfileXADCConversionOffset(int profileNumber, double adcConversionOffsetValue)
        {
            foreach (var profileCalibrationModel in GetRequiredDigitalModels(profileNumber))
            {
                profileCalibrationModel.ADCConversionOffset = adcConversionOffsetValue;
                profileCalibrationModel.ADCConversionService.Offset = adcConversionOffsetValue;
            }
        }

        public void UpdateProfileXADCConversionScaleFactor(int profileNumber, double scaleFactor)
        {
            foreach (var profileCalibrationModel in GetRequiredDigitalModels(profileNumber))
            {
                profileCalibrationModel.ScaleFactor = scaleFactor;
                profileCalibrationModel.ADCConversionService.ScaleFactor = scaleFactor;
            }
        }

        /// <summary>
        /// The value must be one of the profile's sampling-rate table, or the table's lookup
        /// throws ArgumentException before anything is written.
        /// </summary>
        public void SetProfileXSamplingRate(int profileNumber, string samplingRate)
        {
            int key = GetSamplingRateLUT(profileNumber).DetermineKeyFromValue(samplingRate);
            DCI.SetProfileXSamplingRate(profileNumber, key);
            foreach (var profileCalibrationModel in GetDigitalModels(profileNumber))
            {
                profileCalibrationModel.SamplingRate = samplingRate;
            }
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
            if (profileCalibrationModel != null)
            {
                return profileCalibrationModel.SamplingRate;
            }
            return GetSamplingRateLUT(profileNumber).DetermineValueFromKey(DCI.GetProfileXSamplingRate(profileNumber));
        }

        public Conversion GetProfileXADCConverter(int profileNumber)
        {
            return GetRequiredDigitalModel(profileNumber).ADCConversionService;
        }

        /// <summary>
        /// Read from the device each time, because the device classes write the direction type
        /// straight to the device.
        /// </summary>
        public string GetProfileXDirectionType(int profileNumber, CalibrationDirections direction)
        {
            return new Gen0DirectionTypeLUT().DetermineValueFromKey(Gen1DCI.GetProfileXDirectionXType(profileNumber, direction));
        }

        public List<string> GetAllDirectionTypeValues()
        {
            return new Gen0DirectionTypeLUT().GetEntryValues();
        }

        /// <summary>
        /// Replaces the conversion service of every digital model with a linearizing one (toLinear)
        /// or a two-point one, keeping its scale factor, offset, tare and mid-point, and feeds it
        /// from the model's loading points. Only the readings change; nothing is sent to the
        /// device.
        /// </summary>
        public void UpdateConversionService(bool toLinear)
        {
            foreach (var profileCalibrationModel in ProfileCalibrationModels.OfType<ISupportDigitalProfileCalibrationModel>())
            {
                var oldConversion = profileCalibrationModel.ADCConversionService;
                Conversion newConversion = toLinear ? (Conversion)new LinearizationConversion() : new NonLinearizationConversion();
                newConversion.UseLinearizationMode = toLinear;
                newConversion.ScaleFactor = oldConversion.ScaleFactor;
                newConversion.Offset = oldConversion.Offset;
                newConversion.Tare = oldConversion.Tare;
                newConversion.MidPointoffset = oldConversion.MidPointoffset;
                profileCalibrationModel.ADCConversionService = newConversion;
                LoadConversionService(profileCalibrationModel);
            }
        }

        /// <summary>
        /// NumberOfLoadingPoints is set before LoadingPointSet, whose setter may already use it.
        /// The negative direction is read only for a profile with two directions.
        /// </summary>
        private void InitializeProfileCalibrationModel(ISupportDigitalProfileCalibrationModel profileCalibrationModel)
        {
            int profileNumber = ((ProfileCalibrationModel)profileCalibrationModel).ProfileNumber;
            int numberOfLoadingPoints = Gen1DCI.GetProfileXNumberOfLoadingPoints(profileNumber);
            profileCalibrationModel.NumberOfLoadingPoints = numberOfLoadingPoints;
            // The device answers 1 or 2.
            profileCalibrationModel.IsMultipleDirections = Gen1DCI.GetProfileXNumberOfDirections(profileNumber) == 2;
            profileCalibrationModel.LoadingPointSet = new DigitalCalibrationLoadingPointSet(ReadLoadingPoints(profileNumber, numberOfLoadingPoints, profileCalibrationModel.IsMultipleDirections));
            LoadConversionService(profileCalibrationModel);
            profileCalibrationModel.UnitOfMeasure = (UnitsOfMeasure)Gen1DCI.GetProfileXUnitOfMeasure(profileNumber);
            profileCalibrationModel.SamplingRate = profileCalibrationModel.SamplingRateLUT.DetermineValueFromKey(DCI.GetProfileXSamplingRate(profileNumber));
        }

        private List<LoadingPoint> ReadLoadingPoints(int profileNumber, int numberOfLoadingPoints, bool isMultipleDirections)
        {
            var loadingPoints = new List<LoadingPoint>();
            var directions = isMultipleDirections ? new[] { CalibrationDirections.Positive, CalibrationDirections.Negative } : new[] { CalibrationDirections.Positive };
            foreach (var direction in directions)
            {
                for (int pointIndex = 0; pointIndex < numberOfLoadingPoints; pointIndex++)
                {
                    loadingPoints.Add(Gen1DCI.GetDigitalCalibrationPoint(profileNumber, pointIndex, (int)direction, numberOfLoadingPoints));
                }
            }
            return loadingPoints;
        }

        /// <summary>
        /// Direction 1 is the positive line from its first to its last point, direction 2 the
        /// negative one, in the same way as the LoadingPointSet setter of the USB225 model. With
        /// two directions the mid-point between the two offsets decides which line a reading
        /// between them follows. A scale factor of 0 becomes 1. Without loading points the arrays
        /// are emptied, which the readings turn into NaN.
        /// </summary>
        private void LoadConversionService(ISupportDigitalProfileCalibrationModel profileCalibrationModel)
        {
            var conversion = profileCalibrationModel.ADCConversionService;
            var loadingPointSet = profileCalibrationModel.LoadingPointSet;
            conversion.MultipleDirections = profileCalibrationModel.IsMultipleDirections;
            if (profileCalibrationModel.NumberOfLoadingPoints > 0)
            {
                conversion.LoadingPointValuesDirection1 = loadingPointSet.GetPostiveDirectionADCValues();
                conversion.LoadingPointValuesDirection2 = Array.ConvertAll(loadingPointSet.GetNegativeDirectionADCValues(), x => (double)x);
                conversion.LoadOfLoadingPointsDirection1 = loadingPointSet.GetPositiveDirectionLoads();
                conversion.LoadOfLoadingPointsDirection2 = loadingPointSet.GetNegativeDirectionLoads();
                conversion.FullScaleLoadDirection1 = loadingPointSet.PositiveDirectionFullScale.Load;
                conversion.FullScaleLoadDirection2 = loadingPointSet.NegativeDirectionFullScale == null ? 0 : loadingPointSet.NegativeDirectionFullScale.Load;
                conversion.FullScaleValueDirection1 = loadingPointSet.PositiveDirectionFullScale.ADCValue;
                conversion.FullScaleValueDirection2 = loadingPointSet.NegativeDirectionFullScale == null ? 0 : loadingPointSet.NegativeDirectionFullScale.ADCValue;
                conversion.OffsetLoadDirection1 = loadingPointSet.PositiveDirectionOffset.Load;
                conversion.OffsetLoadDirection2 = loadingPointSet.NegativeDirectionOffset == null ? 0 : loadingPointSet.NegativeDirectionOffset.Load;
                if (profileCalibrationModel.IsMultipleDirections)
                {
                    conversion.MidPointoffset = (conversion.OffsetValueDirection1 + conversion.OffsetValueDirection2) / 2;
                }
                conversion.ScaleFactor = conversion.ScaleFactor == 0 ? 1 : conversion.ScaleFactor;
            }
            else
            {
                conversion.LoadingPointValuesDirection1 = new uint[0];
                conversion.LoadingPointValuesDirection2 = new double[0];
                conversion.LoadOfLoadingPointsDirection1 = new float[0];
                conversion.LoadOfLoadingPointsDirection2 = new float[0];
            }
        }

        /// <summary>
        /// Every digital model whose channel uses the profile; channels may share one.
        /// </summary>
        private IEnumerable<ISupportDigitalProfileCalibrationModel> GetDigitalModels(int profileNumber)
        {
            return ProfileCalibrationModels.Where(x => x.ProfileNumber == profileNumber).OfType<ISupportDigitalProfileCalibrationModel>();
        }

        private ISupportDigitalProfileCalibrationModel GetRequiredDigitalModel(int profileNumber)
        {
            return GetRequiredDigitalModels(profileNumber).First();
        }

        /// <summary>
        /// Readings and conversion settings belong to a channel, so a profile that no channel uses
        /// has none.
        /// </summary>
        private List<ISupportDigitalProfileCalibrationModel> GetRequiredDigitalModels(int profileNumber)
        {
            var profileCalibrationModels = GetDigitalModels(profileNumber).ToList();
            if (profileCalibrationModels.Count == 0)
            {
                throw new ArgumentException("No channel uses profile " + profileNumber + ".", nameof(profileNumber));
            }
            return profileCalibrationModels;
        }

        /// <summary>
        /// The table of the channel that uses the profile. A profile that no channel uses is one
        /// the devices offer on channel 0, so it takes channel 0's table.
        /// </summary>
        private CommonLookUpTable GetSamplingRateLUT(int profileNumber)
        {
            var profileCalibrationModel = GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber)
                ?? ProfileCalibrationModels.OfType<ISupportDigitalProfileCalibrationModel>().First();
            return profileCalibrationModel.SamplingRateLUT;
        }
    }
}
