/*
 * Profile-model view of the shunt on/off flag.
 */
namespace ALDEVIA.Devices
{
    public interface ISupportShuntProfileCalibrationModel : IProfileCharacteristicModel
    {
        bool ShuntIsEnabled { get; set; }
    }
}
