using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using ALDEVIA.Models.Encoder;
using PICFirmwareCommunication.PayLoadConversion;
using System.Collections.Generic;
using System.Linq;

namespace ALDEVIA.Devices
{
   /// <summary>
   /// Handles encoder settings and readings for profile 0 through the version 2 firmware interface,
   /// and turns a raw reading into an angle and an RPM. The device stores the sampling rate as a
   /// key, and the lookup table turns that key into text. GetRPMandAngle parses that text as an
   /// integer, so the table values it uses must be plain whole numbers.
   /// </summary>
   internal class Gen1SupportEncoderReadingImplementer : CharacteristicImplementer, ISupportEncoderReadingCharacteristicImplementer
   {
      internal Gen1SupportEncoderReadingImplementer(DeviceCommunicationInterface DCI, ProfileCalibrationModel[] profileCalibrationModels)
          : base(DCI, profileCalibrationModels)
      {
      }
      public string GetChannelXEncoderSamplingRate(int channelNumber, CommonLookUpTable lut)
      {
         // The channel number is used as the profile index when the key is read.
         int key = (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXEncoderSamplingRate(channelNumber);
         return lut.DetermineValueFromKey(key);
      }

      public List<string> GetPossibleEncoderSamplingRateValues(CommonLookUpTable lut)
      {
         return lut.GetEntryValues();
      }

      public EncoderReadingModel GetRPMandAngle(CommonLookUpTable lut)
      {
         int profileXSamplingRate = (DCI as IFirmwareVersion2CommunicationInterface).GetProfileXEncoderSamplingRate(0);
         // int.Parse throws if the looked-up value is not a plain integer.
         int samplingRate = int.Parse(lut.DetermineValueFromKey(profileXSamplingRate));

         int encoderPPR = (int)(DCI as IFirmwareVersion2CommunicationInterface).GetProfileXEncoderPPR(0);

         // The first two bytes hold the previous count, and everything after them is treated as
         // the newly acquired count. A reading shorter than four bytes throws when those bytes are
         // indexed.
         byte[] encoderReading = (DCI as IFirmwareVersion2CommunicationInterface).GetChannelXEncoderReading(0);

         byte[] encoderAcquire = encoderReading.Skip(2).ToArray();
         byte[] encoderPrevious = encoderReading.Take(2).ToArray();

         double angle = 0;
         double rpm = 0;
         #region Angle With Direction Information
         // A pair of zero bytes means no count and leaves that result at 0.
         if (encoderAcquire[0] != 0x00 || encoderAcquire[1] != 0x00)
         {
            // The maths runs in integers before the result is stored as a double. A count of 100
            // with a PPR of 1024 gives 360*100/1024 = 35, losing the fraction, and a PPR of 0
            // throws DivideByZeroException.
            int encoderAcquireValue = (int)new HexToIntegerConverter().ConvertValueResponseIsPayload(encoderAcquire);
            // Angle = (360 * Encoder_Reading / Encoder_PPR)
            angle = (360 * encoderAcquireValue / encoderPPR);
            // RPM = (60 * (Sampling_Rate) * Encoder_Reading / Encoder_PPR)
            rpm = 60 * samplingRate * encoderAcquireValue / encoderPPR;
         }
         // This pair is checked second, so a non-zero previous count overwrites whatever the
         // acquired count produced. The acquired value survives only when the previous pair is
         // zero.
         if (encoderPrevious[0] != 0x00 || encoderPrevious[1] != 0x00)
         {
            int encoderPreviousValue = (int)new HexToIntegerConverter().ConvertValueResponseIsPayload(encoderPrevious);
            // Angle = (360 * Encoder_Reading / Encoder_PPR)
            angle = (360 * encoderPreviousValue / encoderPPR);
            // RPM = (60 * (Sampling_Rate) * Encoder_Reading / Encoder_PPR)
            rpm = 60 * samplingRate * encoderPreviousValue / encoderPPR;
         }
         #endregion

         // The second and fourth constructor arguments are always 0 here.
         return new EncoderReadingModel(angle, 0, rpm, 0);
      }

      public void SetChannelXEncoderSamplingRate(int channelNumber, string samplingRate, CommonLookUpTable lut)
      {
         // The rate string is turned back into the device's key before it is written to the
         // profile that has the same number as the channel.
         int value = lut.DetermineKeyFromValue(samplingRate);
         (DCI as IFirmwareVersion2CommunicationInterface).SetProfileXEncoderSamplingRate(channelNumber, value);
      }
   }
}
