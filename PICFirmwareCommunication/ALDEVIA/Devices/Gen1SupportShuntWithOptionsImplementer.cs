/*
 * The shunt switch is read and written without any profile or channel argument. The caller passes
 * the lookup table on every call, and no state is kept between calls.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;
   using System.Collections.Generic;

   /// <summary>
   /// Reads and sets the shunt switch, translating between display values and firmware keys through
   /// the lookup table.
   /// </summary>
   internal class Gen1SupportShuntWithOptionsImplementer : CharacteristicImplementer, ISupportShuntWithOptionsCharacteristicImplementer
   {
      internal Gen1SupportShuntWithOptionsImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }

      /// <summary>
      /// The choices offered are the table's entry values, which are the same strings SetShuntValue
      /// turns back into keys.
      /// </summary>
      public List<string> GetAvailableShuntValues(CommonLookUpTable lut)
      {
         return lut.GetEntryValues();
      }

      public string GetShuntValue(CommonLookUpTable lut)
      {
         int key = (DCI as IFirmwareVersion2CommunicationInterface).GetDeviceChannelShuntSwitch();
         return lut.DetermineValueFromKey(key);
      }

      public void SetShuntValue(string shuntValue, CommonLookUpTable lut)
      {
         int key = lut.DetermineKeyFromValue(shuntValue);
         (DCI as IFirmwareVersion2CommunicationInterface).SetDeviceChannelShuntSwitch(key);
      }
   }
}
