/*
 * Classifies a channel's sensor as open circuit, short circuit or in range from its excitation
 * current reading.
 */
using ALDEVIA.DeviceCommunication;
using System;

namespace ALDEVIA.Devices
{
   internal class Gen1SupportSensorHealthImplementer : CharacteristicImplementer, ISupportSensorHealthCharacteristicImplementer
   {
      internal Gen1SupportSensorHealthImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }
      public string GetChannelXSensorHealth(int channelNumber)
      {
         // Use the excitation current to determine the errors...
         uint excitationTemp = (DCI as FirmwareVersion2CommunicationInterface).GetDeviceChannelExcitationCurrent(channelNumber);
         // Readings below 1130 mean open circuit and readings above 1690 mean short circuit. Both
         // bounds count as in range, so 1130 and 1690 return "In Range".
         if (excitationTemp < 1130)
            return "Open Circuit";
         else if (excitationTemp > 1690)
            return "Short Circuit";
         return "In Range";
      }
   }
}
