/*
 * Profile-model TEDS scaling flag, settable here but read-only in
 * ISupportDigitalProfileCalibrationModel.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportTedsProfileCalibrationModel : IProfileCharacteristicModel
    {
        bool TEDSScalingIsEnabled { get; set; }
    }
}
