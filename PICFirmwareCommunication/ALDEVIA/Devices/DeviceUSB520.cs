/*
 * Adds torque, supply-voltage, sensor-output-type and pulses-per-rotation access to the generic
 * USB device. Each setting comes in a ChannelX form, which first maps the channel to a profile
 * with GetProfileNumberForChannel, and a ProfileX form that takes the profile number directly;
 * both then call the same DCI method. Voltage and output type pass through lookup tables that
 * convert between a string and the device's numeric key.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

using System.IO.Ports;

namespace ALDEVIA.Devices
{
    internal class DeviceUSB520 : DeviceUSBGeneric, ISupportTorqueCharacteristics, ISupportVoltageOutput, ISupportTorqueSensorOutputType, ISupportPulsesPerRotation
    {

        //Properties
        public string Angle
        {
            // Angle and RPM are fetched from the device on each read and formatted with ToString.
            get { return ((Gen0USBDeviceCommunicationInterface)DCI).GetAngleValue().ToString(); }
        }

        /// <summary>
        /// Always "0"; power is not read from the device.
        /// </summary>
        public string Power
        {
            get { return (0).ToString(); }
        }

        /// <summary>
        /// One table instance per device, shared by the ChannelX and ProfileX voltage members.
        /// </summary>
        public CommonLookUpTable SupplyVoltageLUT { get; } = new USB520SupplyVoltageLUT();
        public CommonLookUpTable SensorOutputType { get; } = new SensorOutputTypeLUT();

        private bool _RotationValuesEnabled;
        /// <summary>
        /// Always true here, so the RotationValuesEnabled setter stores every value.
        /// </summary>
        public bool RotationValuesAreAvailable { get; } = true;

        internal DeviceUSB520(DeviceUSBGenericFactory factory, string serialNumber, string ModelNumber)
            : base(factory, serialNumber, ModelNumber)
        {
        }

        //Methods
        public void GetRotationValues() {
            ((Gen0USBDeviceCommunicationInterface)DCI).GetRotationValues();
        }

        public string GetChannelXVoltageOutput(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            int digitalValue = ((Gen0USBDeviceCommunicationInterface)DCI).GetVoltageOutput(profileNumber);
            return SupplyVoltageLUT.DetermineValueFromKey(digitalValue);
        }
        /// <summary>
        /// Writes whatever key DetermineKeyFromValue returns for the string; this method adds no
        /// check of its own.
        /// </summary>
        public void SetChannelXVoltageOutput(int channelNumber, string value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            int digitalValue = SupplyVoltageLUT.DetermineKeyFromValue(value);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetVoltageOutput(profileNumber,digitalValue);
        }
       public string GetChannelXSensorOutputType(int channelNumber) {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            int digitalValue = ((Gen0USBDeviceCommunicationInterface)DCI).GetOutputType(profileNumber);
            return SensorOutputType.DetermineValueFromKey(digitalValue);
        }
        /// <summary>
        /// The output-type key is multiplied by 0x10 before writing, placing it in the upper four
        /// bits: key 2 is written as 0x20.
        /// </summary>
        public void SetChannelXSensorOutputType(int channelNumber,string outputType) {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            int digitalValue = SensorOutputType.DetermineKeyFromValue(outputType);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetSensorConfiguration(profileNumber, digitalValue * 0x10);
        }
      
        /// <summary>
        /// Pulses per rotation is a plain integer with no lookup table or range check here.
        /// </summary>
        public int GetChannelXPulsesPerRotation(int channelNumber)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            return ((Gen0USBDeviceCommunicationInterface)DCI).GetPulsesPerRotation(profileNumber);
        }
        public void SetChannelXPulsesPerRotation(int channelNumber,int value)
        {
            int profileNumber = GetProfileNumberForChannel(channelNumber);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetPulsesPerRotation(profileNumber, value);
        }

        //Methods that are not tied into any ChannelX - 1(One) to 1(One) association
        public string GetProfileXSensorOutputType(int profileNumber)
        {

            int digitalValue = ((Gen0USBDeviceCommunicationInterface)DCI).GetOutputType(profileNumber);
            return SensorOutputType.DetermineValueFromKey(digitalValue);
        }
        /// <summary>
        /// Same 0x10 scaling as SetChannelXSensorOutputType, without the channel-to-profile
        /// mapping.
        /// </summary>
        public void SetProfileXSensorOutputType(int profileNumber,string outputType)
        {
            int digitalValue = SensorOutputType.DetermineKeyFromValue(outputType);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetSensorConfiguration(profileNumber, digitalValue *0x10);
        }
        public string GetProfileXVoltageOutput(int profileNumber)
        {
            int digitalValue = ((Gen0USBDeviceCommunicationInterface)DCI).GetVoltageOutput(profileNumber);
            return SupplyVoltageLUT.DetermineValueFromKey(digitalValue);
        }
        public void SetProfileXVoltageOutput(int profileNumber, string value)
        {
            int digitalValue = SupplyVoltageLUT.DetermineKeyFromValue(value);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetVoltageOutput(profileNumber, digitalValue);
        }
        public int GetProfileXPulsesPerRotation(int profileNumber)
        {
            return ((Gen0USBDeviceCommunicationInterface)DCI).GetPulsesPerRotation(profileNumber);
        }
        public void SetProfileXPulsesPerRotation(int profileNumber, int value)
        {
            ((Gen0USBDeviceCommunicationInterface)DCI).SetPulsesPerRotation(profileNumber, value);
        }
        public bool RotationValuesEnabled
        {
            get => _RotationValuesEnabled;
            set
            {
                if (RotationValuesAreAvailable)
                {
                    _RotationValuesEnabled = value;
                }
            }
        }

        public string RPM
        {
            get { return ((Gen0USBDeviceCommunicationInterface)DCI).GetRPMValue().ToString(); }
        }

        /// <summary>
        /// Reports pulse input as enabled without asking the device.
        /// </summary>
        public bool PulseIsEnabled {
            get { return true; } }
    }
}
