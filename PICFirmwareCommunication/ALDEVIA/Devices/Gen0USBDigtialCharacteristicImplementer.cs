using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Digital calibration of a Gen0 board. The loading points live on the board; each profile
    /// model keeps a copy of them, and the model's conversion service is built from that copy when
    /// the implementer is created and again after every change made through it.
    /// </summary>
    internal class Gen0USBDigtialCharacteristicImplementer : CharacteristicImplementer, IDigitalCharacteristicImplementer
    {
        private readonly Gen0DirectionTypeLUT directionTypeLUT = new Gen0DirectionTypeLUT();
        private readonly Gen0ChannelNameLUT channelNameLUT = new Gen0ChannelNameLUT();

        internal Gen0USBDigtialCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels)
        {
            // The models must hold the board's calibration before any reading or stream converter
            // uses their conversion service.
            foreach (var profileCalibrationModel in profileCalibrationModels)
            {
                UpdateProfileNumber(profileCalibrationModel.ProfileNumber);
            }
        }

        private IGen0DeviceCommunicationInterface Gen0DCI
        {
            get { return DCI as IGen0DeviceCommunicationInterface; }
        }

        private ISupportDigitalProfileCalibrationModel GetModel(int profileNumber)
        {
            return GetProfileCalibrationModel<ISupportDigitalProfileCalibrationModel>(profileNumber);
        }

        public LoadingPoint GetLoadingPoint(int calibrationPoint, CalibrationDirections direction, int profileNumber)
        {
            return Gen0DCI.GetProfileXDirectionXLoadingPointX(profileNumber, (int)direction, calibrationPoint);
        }

        public int GetNumberOfLoadingPoints(int profileNumber)
        {
            return Gen0DCI.GetProfileXNumberOfLoadingPoints(profileNumber);
        }

        /// <summary>
        /// The board places the last point of each direction in its own slot, so the points are
        /// read back after the count changes.
        /// </summary>
        public SetCommandResult SetNumberOfLoadingPoints(int numberOfLoadingPoints, int profileNumber)
        {
            Gen0DCI.SetProfileXNumberOfLoadingPoints(profileNumber, numberOfLoadingPoints);
            UpdateProfileNumber(profileNumber);
            return SetCommandResult.OK;
        }

        public IEnumerable<LoadingPoint> GetAllLoadingPointsForDirection(CalibrationDirections direction, int profileNumber)
        {
            int numberOfLoadingPoints = GetNumberOfLoadingPoints(profileNumber);
            return Enumerable.Range(0, numberOfLoadingPoints).Select(pointIndex => GetLoadingPoint(pointIndex, direction, profileNumber)).ToList();
        }

        /// <summary>
        /// Writes the point's ADC value and load into the board slot that GetLoadingPoint reads it
        /// from, then updates the model's copy and conversion.
        /// </summary>
        public SetCommandResult SetLoadingPoint(LoadingPoint loadingPoint, int profileNumber)
        {
            int boardLoadingPoint = GetBoardLoadingPoint(loadingPoint, profileNumber);
            Gen0DCI.SetProfileXLoadingPointValue(profileNumber, boardLoadingPoint, loadingPoint.ADCValue);
            Gen0DCI.SetLoadOfLoadingPoint(profileNumber, boardLoadingPoint, loadingPoint.Load);

            var profileCalibrationModel = GetModel(profileNumber);
            profileCalibrationModel.LoadingPointSet.UpdateLoadingPointLoadAndADCValue(loadingPoint);
            UpdateConversionVariables(profileCalibrationModel);
            return SetCommandResult.OK;
        }

        /// <summary>
        /// The USB boards keep the first direction's points from slot 0 and the second direction's
        /// from slot 7; the last point of each sits apart, in slot 15 and slot 14.
        /// </summary>
        protected virtual int GetBoardLoadingPoint(LoadingPoint loadingPoint, int profileNumber)
        {
            bool isLastPoint = loadingPoint.PointIndex == GetNumberOfLoadingPoints(profileNumber) - 1;
            if (loadingPoint.Direction == CalibrationDirections.Positive)
            {
                return isLastPoint ? 15 : loadingPoint.PointIndex;
            }
            return isLastPoint ? 14 : loadingPoint.PointIndex + 7;
        }

        public SetCommandResult SetProfileXUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber)
        {
            Gen0DCI.SetProfileXUnitOfMeasure(profileNumber, unitOfMeasure);
            GetModel(profileNumber).UnitOfMeasure = unitOfMeasure;
            return SetCommandResult.OK;
        }

        /// <summary>
        /// Reads the profile's calibration from the board into its model and rebuilds the model's
        /// conversion from it.
        /// </summary>
        public void UpdateProfileNumber(int profileNumber)
        {
            var profileCalibrationModel = GetModel(profileNumber);
            profileCalibrationModel.IsMultipleDirections = DCI.GetProfileXNumberOfDirections(profileNumber) == 2;
            profileCalibrationModel.NumberOfLoadingPoints = GetNumberOfLoadingPoints(profileNumber);

            var loadingPoints = GetAllLoadingPointsForDirection(CalibrationDirections.Positive, profileNumber).ToList();
            if (profileCalibrationModel.IsMultipleDirections)
            {
                loadingPoints.AddRange(GetAllLoadingPointsForDirection(CalibrationDirections.Negative, profileNumber));
            }
            profileCalibrationModel.LoadingPointSet = new DigitalCalibrationLoadingPointSet(loadingPoints);
            profileCalibrationModel.UnitOfMeasure = Gen0DCI.GetProfileXUnitOfMeasure(profileNumber);
            GetProfileXSamplingRate(profileNumber);

            UpdateConversionVariables(profileCalibrationModel);
        }

        /// <summary>
        /// Fills the conversion from the model's points. The conversion keeps the full-scale point
        /// of each direction apart from the others, and the midpoint between the two offsets
        /// decides which direction a reading belongs to.
        /// </summary>
        private void UpdateConversionVariables(ISupportDigitalProfileCalibrationModel profileCalibrationModel)
        {
            var conversion = profileCalibrationModel.ADCConversionService;
            var positivePoints = profileCalibrationModel.LoadingPointSet.GetPointsByDirection(CalibrationDirections.Positive);
            var negativePoints = profileCalibrationModel.LoadingPointSet.GetPointsByDirection(CalibrationDirections.Negative);

            conversion.LoadingPointValuesDirection1 = positivePoints.Take(positivePoints.Count - 1).Select(x => x.ADCValue).ToArray();
            conversion.LoadOfLoadingPointsDirection1 = positivePoints.Take(positivePoints.Count - 1).Select(x => x.Load).ToArray();
            conversion.OffsetLoadDirection1 = positivePoints.First().Load;
            conversion.FullScaleValueDirection1 = positivePoints.Last().ADCValue;
            conversion.FullScaleLoadDirection1 = positivePoints.Last().Load;

            conversion.LoadingPointValuesDirection2 = negativePoints.Take(negativePoints.Count - 1).Select(x => (double)x.ADCValue).ToArray();
            conversion.LoadOfLoadingPointsDirection2 = negativePoints.Take(negativePoints.Count - 1).Select(x => x.Load).ToArray();
            if (negativePoints.Count > 0)
            {
                conversion.OffsetLoadDirection2 = negativePoints.First().Load;
                conversion.FullScaleValueDirection2 = negativePoints.Last().ADCValue;
                conversion.FullScaleLoadDirection2 = negativePoints.Last().Load;
            }

            conversion.MultipleDirections = profileCalibrationModel.IsMultipleDirections;
            conversion.MidPointoffset = (conversion.OffsetValueDirection1 + conversion.OffsetValueDirection2) / 2;
            conversion.ScaleFactor = profileCalibrationModel.ScaleFactor ?? 1;
            conversion.Offset = profileCalibrationModel.ADCConversionOffset ?? 0;
        }

        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            var unitOfMeasure = Gen0DCI.GetProfileXUnitOfMeasure(profileNumber);
            GetModel(profileNumber).UnitOfMeasure = unitOfMeasure;
            return unitOfMeasure;
        }

        /// <summary>
        /// No conversion between units exists here, so only the profile's own unit is served.
        /// </summary>
        public double GetReadingConvertedToUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber)
        {
            if (GetModel(profileNumber).UnitOfMeasure != unitOfMeasure)
            {
                throw new NotSupportedException("Readings are given only in the profile's unit of measure.");
            }
            return GetReading(profileNumber);
        }

        public double GetReading(int profileNumber)
        {
            uint adcValue = DCI.NormalDataRequest(profileNumber);
            return GetProfileXADCConverter(profileNumber).ConvertADC(adcValue);
        }

        public void UpdateProfileXADCConversionOffset(int profileNumber, double adcConversionOffsetValue)
        {
            var profileCalibrationModel = GetModel(profileNumber);
            profileCalibrationModel.ADCConversionOffset = adcConversionOffsetValue;
            profileCalibrationModel.ADCConversionService.Offset = adcConversionOffsetValue;
        }

        public void UpdateProfileXADCConversionScaleFactor(int profileNumber, double scaleFactor)
        {
            var profileCalibrationModel = GetModel(profileNumber);
            profileCalibrationModel.ScaleFactor = scaleFactor;
            profileCalibrationModel.ADCConversionService.ScaleFactor = scaleFactor;
        }

        /// <summary>
        /// The rate is sent as its key in the profile's sampling-rate table.
        /// </summary>
        public void SetProfileXSamplingRate(int profileNumber, string samplingRate)
        {
            var profileCalibrationModel = GetModel(profileNumber);
            DCI.SetProfileXSamplingRate(profileNumber, profileCalibrationModel.SamplingRateLUT.DetermineKeyFromValue(samplingRate));
            profileCalibrationModel.SamplingRate = samplingRate;
        }

        public string GetProfileXSamplingRate(int profileNumber)
        {
            var profileCalibrationModel = GetModel(profileNumber);
            profileCalibrationModel.SamplingRate = profileCalibrationModel.SamplingRateLUT.DetermineValueFromKey(DCI.GetProfileXSamplingRate(profileNumber));
            return profileCalibrationModel.SamplingRate;
        }

        public Conversion GetProfileXADCConverter(int profileNumber)
        {
            return GetModel(profileNumber).ADCConversionService;
        }

        /// <summary>
        /// The board's direction byte holds the type of each direction (see
        /// UtilityFunctions.LoadDirectionType). A byte that names no pair reads as key 0xFF.
        /// </summary>
        public virtual string GetProfileXDirectionType(int profileNumber, CalibrationDirections direction)
        {
            int direction1 = 0xFF;
            int direction2 = 0xFF;
            UtilityFunctions.LoadDirectionType(ref direction1, ref direction2, (DCI as IGen0USBDeviceCommunicationInterface).GetDirection(profileNumber));
            return directionTypeLUT.DetermineValueFromKey(direction == CalibrationDirections.Positive ? direction1 : direction2);
        }

        public List<string> GetAllDirectionTypeValues()
        {
            return directionTypeLUT.GetEntryValues();
        }

        /// <summary>
        /// Writes the board's direction byte: channel name in bits 5 to 7, two directions in bit 4
        /// and the first direction's type in bits 0 to 3. With two directions, codes 16 to 21 pair
        /// each type with its opposite, so 16 plus the type key names the pair. For example "Fz",
        /// "Tension" and two directions give 3 * 32 + 16 + 1 = 113.
        /// </summary>
        public void SetProfileXDirectionType(int profileNumber, string directionType, string channelName, bool isMultipleDirection)
        {
            int direction = channelNameLUT.DetermineKeyFromValue(channelName) * 32
                + (isMultipleDirection ? 16 : 0)
                + directionTypeLUT.DetermineKeyFromValue(directionType);
            (DCI as Gen0USBDeviceCommunicationInterface).SetDirection(profileNumber, direction);
            // The number of directions decides which points the conversion uses.
            UpdateProfileNumber(profileNumber);
        }

        /// <summary>
        /// Swaps the conversion service of every profile and fills the new one from the model, so
        /// the model's points, scale factor and offset carry over.
        /// </summary>
        public void UpdateConversionService(bool toLinear)
        {
            foreach (var profileCalibrationModel in ProfileCalibrationModels.OfType<ISupportDigitalProfileCalibrationModel>())
            {
                profileCalibrationModel.ADCConversionService = toLinear
                    ? (Conversion)new LinearizationConversion()
                    : new NonLinearizationConversion();
                UpdateConversionVariables(profileCalibrationModel);
            }
        }
    }
}
