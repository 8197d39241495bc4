/*
 * Derives straight from DeviceFactory instead of the generic USB factory. It builds one profile
 * calibration model for channel 0 and a Gen0IHHDigitalCharacteristic that shares this factory's
 * communication interface and the models it is given.
 */
namespace ALDEVIA.Devices
{
   using ALDEVIA.DeviceCommunication;
   using ALDEVIA.LookUpTables;

   internal class DeviceIPM650Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer
   {
      internal DeviceIPM650Factory(DeviceCommunicationInterface dci) : base(dci) { }

      public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
      {
         return new Gen0IHHDigitalCharacteristic(dci, profileCalibrationModels);
      }

      public ProfileCalibrationModel CreateProfileCalibrationModel(int channelNumber)
      {
         // The channel number fills both leading arguments of the model.
         return new DeviceUSBGenericProfileCalibrationModel(channelNumber, channelNumber, new FUTEKUSB220SamplingRateLUT());
      }

      public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
      {
         // Fixed at one, so the returned array always holds exactly one model, at index 0, built
         // for channel 0.
         int numberOfProfiles = 1;
         ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[numberOfProfiles];
         for (int i = 0; i < numberOfProfiles; ++i)
         {
            ProfileCalibrationModel profile = CreateProfileCalibrationModel(i);

            profileCalibrationModels[i] = profile;
         }
         return profileCalibrationModels;
      }
   }
}
