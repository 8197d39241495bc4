using System.Linq;
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
   /// <summary>
   /// Base of the feature implementers. Each shares the device's communication interface and the
   /// device's profile models, so a change made through one implementer is seen by the others.
   /// </summary>
   internal abstract class CharacteristicImplementer
   {
      internal CharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels)
      {
         DCI = dci;
         ProfileCalibrationModels = profileCalibrationModels;
      }

      protected DeviceCommunicationInterface DCI { get; private set; }

      /// <summary>
      /// One model per channel, indexed by channel number.
      /// </summary>
      protected ProfileCalibrationModel[] ProfileCalibrationModels { get; private set; }

      /// <summary>
      /// The model of the channel that uses this profile (the first, when channels share it), or
      /// null when no channel uses it. T may be one of the model interfaces.
      /// </summary>
      protected T GetProfileCalibrationModel<T>(int profileNumber) where T : class
      {
         return ProfileCalibrationModels.FirstOrDefault(model => model.ProfileNumber == profileNumber) as T;
      }
   }
}
