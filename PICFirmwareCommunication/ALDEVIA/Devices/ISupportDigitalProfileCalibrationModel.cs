/*
 * Profile-model view of digital calibration. Count, unit, offset and scale factor are nullable, so
 * a model can leave them unset. The sampling rate is a string backed by a read-only lookup table,
 * and the TEDS members are read-only here.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    public interface ISupportDigitalProfileCalibrationModel : IProfileCharacteristicModel
    {
        int? NumberOfLoadingPoints { get; set; }

        DigitalCalibrationLoadingPointSet LoadingPointSet { get; set; }

        UnitsOfMeasure? UnitOfMeasure { get; set; }

        Conversion ADCConversionService { get; set; }

        bool IsMultipleDirections { get; set; }

        double? ADCConversionOffset { get; set; }
        double? ScaleFactor { get; set; }

        CommonLookUpTable SamplingRateLUT { get; }

        string SamplingRate { get; set; }

        bool TEDSScalingIsEnabled { get; }
        TEDSUnitOfMeasureEnum TEDSUnitOfMeasure { get; }
    }
}
