/*
 * Overrides only the per-channel model creation of DeviceUSBGenericFactory, passing the channel
 * number twice and using the same sampling-rate table type as DeviceUSB220Factory.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal class DeviceIDA100Factory : DeviceUSBGenericFactory
   {
      internal DeviceIDA100Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB220SamplingRateLUT());
      }
   }
}
