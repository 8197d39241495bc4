/*
 * Gets and sets a profile's gain on a first-generation USB device, converting between the device's
 * integer keys and display strings. Reads decode through GetGainLUT and writes encode through
 * SetGainLUT. The two tables therefore decide separately which strings a read can return and which
 * strings a write accepts.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class Gen0USBGainCharacteristicImplementer : CharacteristicImplementer, ISupportGainCharacterisitcImplementer
    {
        public CommonLookUpTable SetGainLUT { get; set; } = new FUTEKUSBSetGainLookupTable();
        public CommonLookUpTable GetGainLUT { get; set; } = new FUTEKUSB220GetGainLookupTable();

        internal Gen0USBGainCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public string GetProfileXGain(int profileNumber)
        {
            // Assumes DCI implements this interface; otherwise the cast yields null and the next
            // call throws.
            var gen0dci = DCI as IGen0USBDeviceCommunicationInterface;
            int gainKey = gen0dci.GetProfileXGain(profileNumber);
            return GetGainLUT.DetermineValueFromKey(gainKey);
        }

        public void SetProfileXGain(int profileNumber, string value)
        {
            int keyToSet = SetGainLUT.DetermineKeyFromValue(value);
            var gen0dci = DCI as IGen0USBDeviceCommunicationInterface;
            gen0dci.SetProfileXGain(profileNumber, keyToSet);
        }
    }
}
