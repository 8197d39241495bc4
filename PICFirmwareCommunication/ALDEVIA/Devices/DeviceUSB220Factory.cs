/*
 * Overrides only DeviceUSBGenericFactory's per-channel model creation, building each model from
 * the channel number, passed twice, and this factory's sampling-rate lookup table.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;
   internal class DeviceUSB220Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB220Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB220SamplingRateLUT());
      }
   }
}
