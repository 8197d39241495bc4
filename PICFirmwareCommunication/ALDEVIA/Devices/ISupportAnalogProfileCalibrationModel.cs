/*
 * Span and offset are nullable uint, so either may be unset.
 */
using System;

namespace ALDEVIA.Devices {
    internal interface ISupportAnalogProfileCalibrationModel : IProfileCharacteristicModel{
        uint? Span { get; set; }
        uint? Offset { get; set; }
    }
}
