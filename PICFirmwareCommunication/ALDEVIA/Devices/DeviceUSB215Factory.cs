/*
 * Overrides only the per-channel model creation inherited from DeviceUSBGenericFactory, building
 * each model from the channel number, passed twice, and this factory's sampling-rate table.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal class DeviceUSB215Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB215Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB215SamplingRateLUT());
      }
   }
}
