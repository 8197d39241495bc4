/*
 * Overrides only the per-channel model creation of DeviceUSBGenericFactory, pairing each channel
 * number, passed twice, with its own sampling-rate lookup table.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;
   internal class DeviceUSB100Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB100Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB100SamplingRateLUT());
      }
   }
}
