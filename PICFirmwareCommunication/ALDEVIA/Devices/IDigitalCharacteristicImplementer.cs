/*
 * Per-profile digital calibration: loading points by index and direction, the point count, unit of
 * measure, and sampling rate and direction type as strings. Readings come either raw or converted
 * to a chosen unit. Setters that change calibration data return SetCommandResult, while the ADC
 * offset and scale updates and the sampling-rate setter return nothing.
 */
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices {
    internal interface IDigitalCharacteristicImplementer {
        LoadingPoint GetLoadingPoint(int calibrationPoint, CalibrationDirections direction, int profileNumber);

        int GetNumberOfLoadingPoints(int profileNumber);
        SetCommandResult SetNumberOfLoadingPoints(int numberOfLoadingPoints, int profileNumber);
        IEnumerable<LoadingPoint> GetAllLoadingPointsForDirection(CalibrationDirections direction, int profileNumber);
        SetCommandResult SetLoadingPoint(LoadingPoint loadingPoint, int profileNumber);
        SetCommandResult SetProfileXUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber);
        void UpdateProfileNumber(int profileNumber);
        UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber);
        /// <summary>
        /// The unit is passed in, so the result need not use the profile's stored unit.
        /// </summary>
        double GetReadingConvertedToUnitOfMeasure(UnitsOfMeasure unitOfMeasure, int profileNumber);
        double GetReading(int profileNumber);
        void UpdateProfileXADCConversionOffset(int profileNumber, double adcConversionOffsetValue);
        void UpdateProfileXADCConversionScaleFactor(int profileNumber, double scaleFactor);
        void SetProfileXSamplingRate(int profileNumber, string samplingRate);
        string GetProfileXSamplingRate(int profileNumber);
        Conversion GetProfileXADCConverter(int profileNumber);
        string GetProfileXDirectionType(int profileNumber, CalibrationDirections direction);
        List<string> GetAllDirectionTypeValues();
        void UpdateConversionService(bool toLinear);
    }
}
