/*
 * Overrides only DeviceUSBGenericFactory's per-channel model creation, giving each channel, passed
 * twice, this factory's own sampling-rate lookup table.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal class DeviceUSB210Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB210Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB210SamplingRateLUT());
      }
   }
}
