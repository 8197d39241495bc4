/*
 * Overrides only the per-channel model creation from DeviceUSBGenericFactory, pairing each channel
 * number, passed twice, with this factory's sampling-rate lookup table.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;
   internal class DeviceUSB240Factory : DeviceUSBGenericFactory
   {
      internal DeviceUSB240Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public override ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB240SamplingRateLUT());
      }
   }
}
