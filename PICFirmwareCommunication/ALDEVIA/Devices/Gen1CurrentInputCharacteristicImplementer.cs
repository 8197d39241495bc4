/*
 * Keeps a cached current-input setting for each profile in step with the device. The constructor
 * reads each profile's key from the device once and stores its decoded string on the profile
 * model. Later reads come from that cache without touching the device. Writes go to the device
 * first, and the cache is updated afterward.
 */
using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    internal class Gen1CurrentInputCharacteristicImplementer : CharacteristicImplementer, ICurrentInputCharacteristicImplementer
    {
        internal Gen1CurrentInputCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) 
        {
            IFirmwareVersion2CommunicationInterface gen1DCI = dci as IFirmwareVersion2CommunicationInterface;

            // Every profile model passed in must implement
            // ISupportCurrentInputProfileCalibrationModel and have its table set, or this loop
            // throws during construction.
            foreach (var profileCalibrationModel in profileCalibrationModels)
            {
                (profileCalibrationModel as ISupportCurrentInputProfileCalibrationModel).CurrentInput = (profileCalibrationModel as ISupportCurrentInputProfileCalibrationModel).CurrentInputLUT.DetermineValueFromKey( gen1DCI.GetProfileXCurrentInput(profileCalibrationModel.ProfileNumber) );
            }
        }

        public string GetProfileXCurrentInput(int profileNumber)
        {
            return GetProfileCalibrationModel<ISupportCurrentInputProfileCalibrationModel>(profileNumber).CurrentInput;
        }

        public void SetProfileXCurrentInput(string value, int profileNumber)
        {
            var profileToSet = GetProfileCalibrationModel<ISupportCurrentInputProfileCalibrationModel>(profileNumber);
            var keyToWrite = profileToSet.CurrentInputLUT.DetermineKeyFromValue(value);
  
            // When the lookup gives null, neither the device nor the cached value changes.
            if (keyToWrite != null)
            {
                var dciToUse = DCI as IFirmwareVersion2CommunicationInterface;
                dciToUse.SetProfileXCurrentInput(profileNumber, keyToWrite);
                GetProfileCalibrationModel<ISupportCurrentInputProfileCalibrationModel>(profileNumber).CurrentInput = value;
            }
        }
    }
}
