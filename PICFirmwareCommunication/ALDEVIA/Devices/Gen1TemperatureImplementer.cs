/*
 * Converts the raw board temperature reading with a fixed linear formula.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
   internal class Gen1TemperatureImplementer : CharacteristicImplementer, ITemperatureCharacteristicImplementer
   {
      internal Gen1TemperatureImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }
      public double GetDeviceTemperature()
      {
         double result = (DCI as IFirmwareVersion2CommunicationInterface).GetBoardTemperatureReading();
         // Example: a reading of 2048 gives 3300*2048/4096 = 1650, and (760 - 1650) / 1.55 is
         // about -574.2; a reading of 0 gives about 490.3.
         return ((760 - (3300 * result / 4096)) / 1.55);
      }
   }
}
