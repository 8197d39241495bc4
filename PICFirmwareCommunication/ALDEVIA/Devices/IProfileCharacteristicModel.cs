using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// What every profile model has: its sampling rate and the table of the rates it can take.
    /// </summary>
    public interface IProfileCharacteristicModel
    {
        CommonLookUpTable SamplingRateLUT { get; }

        string SamplingRate { get; set; }
    }
}
