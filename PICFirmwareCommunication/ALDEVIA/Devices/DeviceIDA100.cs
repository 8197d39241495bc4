/*
 * Exposes per-channel settings of a USB device: shunt resistor, excitation, and an analog output
 * configured through one packed byte per profile. Every ChannelX method first maps the channel to
 * a profile with GetProfileNumberForChannel, then talks to the device through DCI cast to
 * IGen0USBDeviceCommunicationInterface. Shunt resistor and excitation use lookup tables to
 * translate between the device's numeric key and a string. The analog-output setters are
 * read-modify-write: they read the current byte, carry over chosen bits, change one field, force
 * bit 0x01 on, and write with component code 0x05.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System.IO.Ports;
namespace ALDEVIA.Devices
{
    /// <summary>
    /// Inherits streaming, gain and EEPROM backup from DeviceUSBGeneric and adds the shunt-resistor
    /// and excitation interfaces plus the analog-output members below.
    /// </summary>
    internal class DeviceIDA100 : DeviceUSBGeneric, ISupportShuntResistorValue, ISupportExcitation
    {
        internal DeviceIDA100(DeviceUSBGenericFactory factory, string serialNumber, string modelNumber)
            : base(factory, serialNumber, modelNumber)
        {
            
        }

        internal DeviceIDA100(DeviceUSBGenericFactory factory)
            : base(factory)
        {
        }

        /// <summary>
        /// Reads the shunt resistor key for the channel's profile and turns it into its table
        /// string; this method adds no check of its own on the key.
        /// </summary>
        public string GetChannelXShuntResistorValue(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            IDA100ShuntResistorLUT shuntResistorLut = new IDA100ShuntResistorLUT();
            // Each call is a fresh device read; nothing is cached between calls.
            var digitalRange = ((IGen0USBDeviceCommunicationInterface)DCI).GetShuntResistor(profileNumber);
            return shuntResistorLut.DetermineValueFromKey(digitalRange);
        }

        /// <summary>
        /// Inverse of GetChannelXShuntResistorValue: the table turns the string back into a key,
        /// which is cast to a byte and written with component code 0x07.
        /// </summary>
        public void SetChannelXShuntResistorValue(int channelNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            IDA100ShuntResistorLUT shuntResistorLut = new IDA100ShuntResistorLUT();
            var shuntResistorValueToWrite = shuntResistorLut.DetermineKeyFromValue(value);
            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x07, 0x00, (byte)shuntResistorValueToWrite);
        }

        /// <summary>
        /// Same read path as the shunt resistor, using the excitation getter and table.
        /// </summary>
        public string GetChannelXExcitation(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            IDA100ExcitationLUT excitationLUT = new IDA100ExcitationLUT();
            var digitalRange = ((IGen0USBDeviceCommunicationInterface)DCI).GetExcitation(profileNumber);
            return excitationLUT.DetermineValueFromKey(digitalRange);
        }

        /// <summary>
        /// Same write path as SetChannelXShuntResistorValue, but with the excitation table and
        /// component code 0x03.
        /// </summary>
        public void SetChannelXExcitation(int channelNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            IDA100ExcitationLUT excitationLUT = new IDA100ExcitationLUT();
            var excitationValueToWrite = excitationLUT.DetermineKeyFromValue(value);
            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x03, 0x00, (byte)excitationValueToWrite);
        }

        /// <summary>
        /// Decodes the output range from the packed byte. Bit 0x40 chooses between the voltage
        /// table and the current table; bit 0x10 (initial) or 0x20 (final), each only together with
        /// the required low bit, picks key 0 or key 1. Example: 0x51 has 0x40, 0x10 and 0x01 set,
        /// so it returns current key 0; 0x21 lacks 0x40 and has 0x20 with 0x01, so it returns
        /// voltage key 1.
        /// </summary>
        public string GetChannelXAnalogVoltageOutput(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            string value = string.Empty;
            // Each (byte & mask) / mask isolates one flag as 0 or 1, e.g. (0x51 & 0x40) / 0x40 =
            // 1.
            int currentVoltageOutputBit = (profileAnalogVoltageOutput & 0x40) / 0x40; // 0x40 = 64, 6th bit
            int final_vOut_final_mA_bit = (profileAnalogVoltageOutput & 0x20) / 0x20; // 0x20 = 32, 5th bit
            int initial_vOut_initial_mA_bit = (profileAnalogVoltageOutput & 0x10) / 0x10; // 0x10 = 16, 4th bit
            int zeroV_20mVV_bit = (profileAnalogVoltageOutput & 0x04) / 0x04; // 0x04 = 4, 2nd bit
            int output0_10VBit = (profileAnalogVoltageOutput & 0x01) / 0x01; // 0x01 = 1
            if (currentVoltageOutputBit == 0)
            {
                IDA100AnalogVoltageOutputLUT analogVoltageOutputLUT = new IDA100AnalogVoltageOutputLUT();
                if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
                {
                    value = analogVoltageOutputLUT.DetermineValueFromKey(0);
                }
                else if (final_vOut_final_mA_bit == 1 && output0_10VBit == 1)
                {
                    value = analogVoltageOutputLUT.DetermineValueFromKey(1);
                }
                else
                {
                    // Any other voltage pattern, including a byte with no range bit or without
                    // 0x01, falls back to key 0.
                    value = analogVoltageOutputLUT.DetermineValueFromKey(0);
                }
            }
            else if (currentVoltageOutputBit == 1)
            {
                // In current mode the final range also accepts bit 0x04 in place of 0x01, unlike
                // the voltage branch.
                IDA100CurrentOutputLUT currentOutputLUT = new IDA100CurrentOutputLUT();
                if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
                {
                    value = currentOutputLUT.DetermineValueFromKey(0);
                }
                else if (final_vOut_final_mA_bit == 1 && (zeroV_20mVV_bit == 1 || output0_10VBit == 1))
                {
                    value = currentOutputLUT.DetermineValueFromKey(1);
                }
            }
            // If the current bit is set but neither range pattern matches, value is still
            // string.Empty.
            return value;
        }

        /// <summary>
        /// Rewrites the range field only. Bits 0x80, 0x40 and 0x08 are carried over from the
        /// device, the table key sets 0x10 (key 0) or 0x20 (key 1) and any other key sets neither,
        /// and 0x01 is always added; 0x04 and 0x02 are not carried over. Example: current 0xC9 with
        /// a key-1 string writes 0x80+0x40+0x20+0x08+0x01 = 0xE9.
        /// </summary>
        public void SetChannelXAnalogVoltageOutput(int channelNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int asymmetricCompensationBit = (profileAnalogVoltageOutput & 0x80) / 0x80; // 128
            int analogVoltageOutputCurrentBit = (profileAnalogVoltageOutput & 0x40) / 0x40; // 64
            int emi1_emi2_bit = (profileAnalogVoltageOutput & 0x08) / 0x08; // 8
            byte valueToWrite = 0;
            if (asymmetricCompensationBit == 1)
            {
                valueToWrite += 0x80; // 128
            }
            if (analogVoltageOutputCurrentBit == 1)
            {
                valueToWrite += 0x40; // 64
            }
            IDA100AnalogVoltageOutputLUT analogVoltageOutputLUT = new IDA100AnalogVoltageOutputLUT();
            // The string is looked up in the voltage table even when bit 0x40 selects current
            // output.
            int voltageRangeKey = analogVoltageOutputLUT.DetermineKeyFromValue(value);
            if (voltageRangeKey == 0)
            {
                valueToWrite += 0x10;// 16
            }
            else if (voltageRangeKey == 1)
            {
                valueToWrite += 0x20;   // 32
            }
            if (emi1_emi2_bit == 1)
            {
                valueToWrite += 0x08; // 8
            }
            valueToWrite += 0x01;//1

            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x05, 0x00, valueToWrite);
        }

        /// <summary>
        /// Direction is bit 0x08 alone: set means Negative, clear means Positive.
        /// </summary>
        public CalibrationDirections GetChannelXAnalogVoltageOutputDirection(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int analogVoltageOutputDirectionBit = (profileAnalogVoltageOutput & 0x08) / 0x08; // 8, 3rd bit
            
            if (analogVoltageOutputDirectionBit != 0x00)
            {
                return CalibrationDirections.Negative;
            }
            
            return CalibrationDirections.Positive;
        }

        /// <summary>
        /// Rewrites only bit 0x08 from the requested direction. Bits 0x80 and 0x40 are kept, and
        /// range bit 0x10 or 0x20 is kept only when 0x01 was also set, with 0x10 winning if both
        /// are set. Example: 0x71 with Negative writes 0x40+0x10+0x08+0x01 = 0x59.
        /// </summary>
        public void SetChannelXAnalogVoltageOutputDirection(int channelNumber, CalibrationDirections value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int valueToWriteParsed = value == CalibrationDirections.Negative ? 1 : 0;
            int AsymmetricCompensationBit = (profileAnalogVoltageOutput & 0x80) / 0x80; // 128
            int CurrentBit = (profileAnalogVoltageOutput & 0x40) / 0x40; //64
            int final_vOut_final_mA_bit = (profileAnalogVoltageOutput & 0x20) / 0x20; //32
            int initial_vOut_initial_mA_bit = (profileAnalogVoltageOutput & 0x10) / 0x10; //16
            int output0_10VBit = (profileAnalogVoltageOutput & 0x01) / 0x01; //1
            int valueToWrite = 0;
            if (AsymmetricCompensationBit == 1)
            {
                valueToWrite += 0x80; // 128
            }
            if (CurrentBit == 1)
            {
                valueToWrite += 0x40; // 64
            }
            if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x10;// 16

            }
            else if (final_vOut_final_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x20;   // 32
            }
            if (valueToWriteParsed == 1)
            {
                valueToWrite += 0x08; // 8
            }
            valueToWrite += 0x01;//1

            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x05, 0x00, (byte)valueToWrite);
        }

        /// <summary>
        /// Passes bit 0x40 as the key, 0 or 1, to the output-type table.
        /// </summary>
        public string GetChannelXAnalogVoltageOutputType(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int digitalSignal = (profileAnalogVoltageOutput & 0x40) / 0x40; // 0x40 = 64, 6th bit

            IDA100AnalogVoltageOutputType analogVoltageOutputType = new IDA100AnalogVoltageOutputType();
            return analogVoltageOutputType.DetermineValueFromKey(digitalSignal);
        }

        /// <summary>
        /// Sets bit 0x40 from the type table's key: key 1 sets it, any other key clears it. The
        /// other bits follow the same keep rules as SetChannelXAnalogVoltageOutputDirection, with
        /// 0x08 carried over from the device instead of requested.
        /// </summary>
        public void SetChannelXAnalogVoltageOutputType(int channelNumber, string type)
        {
            IDA100AnalogVoltageOutputType analogVoltageOutputType = new IDA100AnalogVoltageOutputType();
            
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int asymmetricCompensationBit = (profileAnalogVoltageOutput & 0x80) / 0x80; // 0x80 = 128
            int valueToWriteParsed = analogVoltageOutputType.DetermineKeyFromValue(type);
            int final_vOut_final_mA_bit = (profileAnalogVoltageOutput & 0x20) / 0x20; // 0x20 = 32
            int initial_vOut_initial_mA_bit = (profileAnalogVoltageOutput & 0x10) / 0x10; // 0x10 = 16
            int emi1_emi2_bit = (profileAnalogVoltageOutput & 0x08) / 0x08; // 0x08 = 8
            int output0_10VBit = (profileAnalogVoltageOutput & 0x01) / 0x01; // 0x01 = 1
            int valueToWrite = 0;
            if (asymmetricCompensationBit == 1)
            {
                valueToWrite += 0x80; // 128
            }
            if (valueToWriteParsed == 1)
            {
                valueToWrite += 0x40; // 64
            }
            if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x10; // 16

            }
            else if (final_vOut_final_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x20; // 32
            }
            if (emi1_emi2_bit == 1)
            {
                valueToWrite += 0x08; // 8
            }
            valueToWrite += 0x01;//1
            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x05, 0x00, (byte)valueToWrite);
        }

        /// <summary>
        /// Sets or clears bit 0x80 from doSet while keeping 0x40, 0x08 and the paired range bit
        /// under the same rules as the other setters.
        /// </summary>
        public void SetChannelXAsymmetricCompensation(int channelNumber, bool doSet)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int valueToWrite = 0;
            int AnalogVoltageOutputCurrentBit = (profileAnalogVoltageOutput & 0x40) / 0x40; // 0x40 = 64, 6th bit
            int final_vOut_final_mA_bit = (profileAnalogVoltageOutput & 0x20) / 0x20; // 0x20 = 32, 5th bit
            int initial_vOut_initial_mA_bit = (profileAnalogVoltageOutput & 0x10) / 0x10; // 0x10 = 16, 4th bit 
            int emi1_emi2_bit = (profileAnalogVoltageOutput & 0x08) / 0x08; // 0x08 = 8, 3rd bit
            int output0_10VBit = (profileAnalogVoltageOutput & 0x01) / 0x01; // 0x01 = 1

            if (doSet)
            {
                valueToWrite += 0x80; // 128 ==> asymmetricCompensationBit
            }
            if (AnalogVoltageOutputCurrentBit == 1)
            {
                valueToWrite += 0x40; // 64
            }
            if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x10; // 16
            }
            else if (final_vOut_final_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x20; // 32
            }
            if (emi1_emi2_bit == 1)
            {
                valueToWrite += 0x08; // 8
            }
            valueToWrite += 0x01;//1

            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x05, 0x00, (byte)valueToWrite);
        }

        /// <summary>
        /// True exactly when bit 0x80 is set.
        /// </summary>
        public bool GetChannelXAsymmetricCompensation(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int analogDigitalBit = (profileAnalogVoltageOutput & 0x80) / 0x80; // 0x80 = 128, 8th bit
            return analogDigitalBit == 0x01;
        }

        /// <summary>
        /// Like SetChannelXAnalogVoltageOutputType, but bit 0x40 is set only for the exact,
        /// case-sensitive string "Current" instead of going through the type table; any other
        /// string, including null, clears it.
        /// </summary>
        public void SetChannelXVoltageOutputType(int channelNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);

            int profileAnalogVoltageOutput = ((IGen0USBDeviceCommunicationInterface)DCI).GetProfileXAnalogVoltageOutput(profileNumber);
            int valueToWrite = 0;
            int AsymmetricCompensationBit = (profileAnalogVoltageOutput & 0x80) / 0x80; // 128
            int final_vOut_final_mA_bit = (profileAnalogVoltageOutput & 0x20) / 0x20; //32
            int initial_vOut_initial_mA_bit = (profileAnalogVoltageOutput & 0x10) / 0x10; //16
            int emi1_emi2_bit = (profileAnalogVoltageOutput & 0x08) / 0x08; //8
            int output0_10VBit = (profileAnalogVoltageOutput & 0x01) / 0x01; //1
            if (AsymmetricCompensationBit == 1)
            {
                valueToWrite += 0x80; //128
            }
            if (value == "Current")
            {
                valueToWrite += 0x40;//64
            }
            if (initial_vOut_initial_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x10; //16

            }
            else if (final_vOut_final_mA_bit == 1 && output0_10VBit == 1)
            {
                valueToWrite += 0x20;//32
            }
            if (emi1_emi2_bit == 1)
            {
                valueToWrite += 0x08;//8
            }
            valueToWrite += 0x01; //1
            ((IGen0USBDeviceCommunicationInterface)DCI).SetDigitalComponents(profileNumber, 0x05, 0x00, (byte)valueToWrite);
        }
    }
}
