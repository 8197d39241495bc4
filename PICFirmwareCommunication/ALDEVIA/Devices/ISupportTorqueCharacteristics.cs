/*
 * Read-only torque outputs as strings (Angle, RPM, Power), a pulse flag, and a settable switch for
 * rotation values.
 */
namespace ALDEVIA.Devices
{
    internal interface ISupportTorqueCharacteristics
    {
        string Angle { get; }
        string RPM { get; }
        string Power { get; }

        bool PulseIsEnabled { get; }

        bool RotationValuesEnabled { get; set; }
        bool RotationValuesAreAvailable { get; }

    }

}
