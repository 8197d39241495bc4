/*
 * Profile-model view of current input: the chosen string value plus its lookup table.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    public interface ISupportCurrentInputProfileCalibrationModel : IProfileCharacteristicModel
    {
        string CurrentInput { get; set; }

        CommonLookUpTable CurrentInputLUT { get; set; }
    }
}
