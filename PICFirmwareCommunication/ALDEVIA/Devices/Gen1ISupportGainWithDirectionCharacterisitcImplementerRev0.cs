/*
 * Reads and writes the gain of one profile and calibration direction by translating between the
 * strings of a lookup table and the numeric keys that the firmware's revision 0 gain commands use.
 * The channel methods forward to the profile methods unchanged. A read fetches a key from the
 * device and turns it into the table's string. A write turns the string into its key and sends it
 * as a uint. Each call takes its own table, so the caller decides which table applies.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Gain per profile and calibration direction through the firmware's revision 0 gain
    /// commands; otherwise the same as Gen1GainWithDirectionImplementer.
    /// </summary>
    internal class Gen1ISupportGainWithDirectionCharacterisitcImplementerRev0 : CharacteristicImplementer, ISupportGainWithDirectionCharacteristicImplementer
    {
        internal Gen1ISupportGainWithDirectionCharacterisitcImplementerRev0(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public List<string> GetAllGainPossibleValues(CommonLookUpTable lut)
        {
            // The values offered come straight from the table passed in, not from the device.
            return lut.GetEntryValues();
        }

        /// <summary>
        /// The channel number is passed as the profile index, as in the other gain implementer.
        /// </summary>
        public string GetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, CommonLookUpTable lut)
        {
            return GetProfileXDirectionXGain(channelNumber, direction, lut);
        }

        public string GetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, CommonLookUpTable lut)
        {
            // The revision 0 gain commands are reached through DCI's firmware version 2 interface.
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            // The direction goes to the device as its enum's integer value, and the returned key
            // is cast to int before the table lookup.
            return lut.DetermineValueFromKey((int)gen1Dci.GetProfileXDirectionXGainRev0(profileNumber, (int)direction));
        }

        public void SetChannelXDirectionXGain(int channelNumber, CalibrationDirections direction, string value, CommonLookUpTable lut)
        {
            SetProfileXDirectionXGain(channelNumber, direction, value, lut);
        }

        public void SetProfileXDirectionXGain(int profileNumber, CalibrationDirections direction, string value, CommonLookUpTable lut)
        {
            // The string is turned into its table key before the device is touched, and that key
            // is then sent as a uint.
            int keyValue = lut.DetermineKeyFromValue(value);
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXDirectionXGainRev0(profileNumber, (int)direction, (uint)keyValue);
        }
    }
}
