/*
 * Sets up the calibration technician write: command 4/5, with Profile as one argument and one
 * payload byte; 7 bytes are sent and 5 come back.
 */
namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > calibration technician
    /// </summary>
    internal class SetProfileXCalibrationTechnician : CommandBase,ISupportProfile
    {
        public byte Profile { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 5;
            SendSize = 7;
            ReceiveSize = 5;
            PayloadSize = 1;
            ArgumentSize = 1;
        }
    }
}
