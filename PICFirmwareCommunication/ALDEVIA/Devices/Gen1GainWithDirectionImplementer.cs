/*
 * Gain is kept per profile and calibration direction. Getters read the firmware key, cast it to
 * int and look up its display string. Setters turn the string back into a key and write it as
 * uint. The channel and profile variants send the same arguments, so a channel number is simply
 * used as a profile index. The direction enum is sent as its integer value. No state is kept
 * between calls, and the caller supplies the lookup table each time.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Gain per profile and calibration direction, converted between display strings and firmware
    /// keys through the lookup table.
    /// </summary>
    internal class Gen1GainWithDirectionImplementer : CharacteristicImplementer, ISupportGainWithDirectionCharacteristicImplementer
   {
      internal Gen1GainWithDirectionImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }
      public List<string> GetAllGainPossibleValues(CommonLookUpTable lut)
      {
         return lut.GetEntryValues();
      }

      /// <summary>
      /// The channel number goes to the firmware as the profile index. The key read back is cast to
      /// int before the table lookup, so this returns the same string as GetProfileXDirectionXGain
      /// for an equal index.
      /// </summary>
      public string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, CommonLookUpTable lut)
      {
         return lut.DetermineValueFromKey((int)(DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDirectionXGain(channelNumber, (int)direction));
      }

      public string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, CommonLookUpTable lut)
      {
         return lut.DetermineValueFromKey((int)(DCI as IFirmwareVersion2CommunicationInterface).GetProfileXDirectionXGain(profileNumber, (int)direction));
      }

      /// <summary>
      /// The channel number is passed as the profile index, as in the get counterpart.
      /// </summary>
      public void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, string value, CommonLookUpTable lut)
      {
         // The table turns the display string into its key, which the write then takes as a uint.
         int keyValue = lut.DetermineKeyFromValue(value);
         (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDirectionXGain(channelNumber, (int)direction, (uint)keyValue);
      }

      public void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value, CommonLookUpTable lut)
      {
         int keyValue = lut.DetermineKeyFromValue(value);
         (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXDirectionXGain(profileNumber, (int)direction, (uint)keyValue);
      }
   }
}
