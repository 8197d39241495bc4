/*
 * Like the other generic USB factories, it picks a sampling-rate table for each channel model. It
 * also takes the gain implementer that the base factory builds and replaces that implementer's
 * gain lookup.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal class DeviceUSB230Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB230Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB230SamplingRateLUT());
      }

      public override ISupportGainCharacterisitcImplementer CreateGainCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
      {
         // The direct cast assumes the base factory returns a
         // Gen0USBGainCharacteristicImplementer; any other type throws InvalidCastException.
         Gen0USBGainCharacteristicImplementer output = (Gen0USBGainCharacteristicImplementer)base.CreateGainCharacteristicImplementer(profileCalibrationModels);
         // The gain table is swapped in after the base has built the implementer, so the rest of
         // that setup is kept.
         output.GetGainLUT = new AldeviaUSB230GetGainLUT();
         return output;
      }
   }
}
