/*
 * Presents this device as a Gen0 device with torque characteristics: angle and RPM come straight
 * from the device on each read, power is a constant, and a block of calibration steps is passed
 * one-to-one to the IHH communication interface. The constructors keep a typed reference to DCI
 * for the reading members, while the calibration methods cast DCI to
 * IGen0IHHDeviceCommunicationInterface on every call. The calibration methods hold no state, and
 * none of them checks which steps were called before.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    internal class DeviceIHH500IPM650 : Gen0DeviceBase, ISupportTorqueCharacteristics
    {
        //we keep this interface casted version of the dci to avoid repeatedly casting many times
        private Gen0IHHDeviceCommunicationInterface IHHIPMdci;
        private bool _inputFlagsHaveBeenRetrieved;
        private bool _outputFlagsHaveBeenRetrieved;
        private bool _RotationValuesEnabled;
        private bool _pulseIsEnabled;

        internal DeviceIHH500IPM650(DeviceFactory dci)
            : base(dci)
        {
            this.IHHIPMdci = DCI as Gen0IHHDeviceCommunicationInterface;
        }
        internal DeviceIHH500IPM650(DeviceFactory factory, string serialNumber, string ModelNumber)
            : base(factory, serialNumber, ModelNumber)
        {
            this.IHHIPMdci = DCI as Gen0IHHDeviceCommunicationInterface;
        }

        /// <summary>
        /// Angle and RPM query the device on every read and return its string unchanged.
        /// </summary>
        public string Angle
        {
            get { return IHHIPMdci.GetAngle(); }
        }

        public string RPM
        {
            get { return IHHIPMdci.GetRPM(); }
        }

        public string Power
        {
            // Power is not measured, so it always reports "0", as on the USB520.
            get { return (0).ToString(); }
        }

        /// <summary>
        /// Decimal points are limited to five, as on the USB devices.
        /// </summary>
        public override int PossileAmountOfDecimalPoints
        {
            get { return 5; }
        }

        /// <summary>
        /// The setter stores the value only while RotationValuesAreAvailable is true; otherwise the
        /// assignment is ignored without error.
        /// </summary>
        public bool RotationValuesEnabled
        {
            get
            {
                return _RotationValuesEnabled;
            }
            set
            {
                if (RotationValuesAreAvailable)
                {
                    _RotationValuesEnabled = value;
                }
            }
        }

        public bool RotationValuesAreAvailable { get; }

        /// <summary>
        /// Every read refreshes _pulseIsEnabled from the device before returning it, costing two
        /// device calls.
        /// </summary>
        public bool PulseIsEnabled
        {
            get
            {
                GetIntputAndOutputValues();
                return _pulseIsEnabled;
            }
        }

        public event EventHandler SamplingRateChanged;
        /// <summary>
        /// The value read from internal register 0x7 is discarded; only the pulse flag fetched
        /// afterwards is stored.
        /// </summary>
        private void GetIntputAndOutputValues()
        {
            IHHIPMdci.GetInternalRegisterValue(0x7);
            _pulseIsEnabled = IHHIPMdci.GetPulseInputEnabledFlag();
        }

        /// <summary>
        /// Returns the single profile "0" for any channel number, so callers never see more than
        /// one profile.
        /// </summary>
        public override IEnumerable<string> GetAvailableProfilesForChannel(int channelNumber)
        {
            return new List<string>() { "0" };
        }

        #region GastOnGasolinethe nuevo from IHH500IPM650
        /// <summary>
        /// Each method in this region is a direct pass-through with no validation; the cast throws
        /// InvalidCastException if DCI does not implement IGen0IHHDeviceCommunicationInterface.
        /// </summary>
        public void InitilaizeConfiguration(int configuration)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).InitializeConfigutation(configuration);
        }

        public void SensorProfileInitalization()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SensorProfileInitialization();
        }

        public void SetSensorIDNumber(int idNumber)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetSensorIDNumber(idNumber);
        }

        /// <summary>
        /// Forwards the loading point with a fixed first argument of 0.
        /// </summary>
        public void SetBridgeLoadingPoint(int loadingPointNumber)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetLoadingPoint(0, loadingPointNumber);
        }

        public void InitializeResistance()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).InitializeResistance();
        }
        public void SetResistance0Ohms()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetResistance0Ohms();
        }
        public void SetResistance10kOhms()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetResistance10kOhms();
        }
        public void FinalizeResistance()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).FinalizeResistance();
        }
        public void InitializeAnalogOutput()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).InitializeAnalogOutput();
        }
        public void SetAnalogBridgeInput0mVV()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogBridgeInput0mVV();
        }
        public void SetAnalogBridgeInput20mVV()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogBridgeInput20mVV();
        }
        public void SetAnalogBrdigeInput180mVV()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogBrdigeInput180mVV();
        }
        public void SetAnalogVoltageApplyCalibration()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogVoltageApplyCalibration();
        }
        /// <summary>
        /// highByte and lowByte are forwarded as given; splitting a value, e.g. 0x1234 into 0x12
        /// and 0x34, is left to the caller.
        /// </summary>
        public void SetBridgeInput1mVV(int highByte,int lowByte)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetBridgeInput1mVV(highByte, lowByte);
        }
        public void SetAnalogBridgeInput200mVV()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogBridgeInput200mVV();
        }
        public void SetAnalogCurrentBridge100mVV(int highByte,int lowByte)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogCurrentBridge100mVV(highByte, lowByte);
        }
        public void SetAnalogCurrentApplyCalibration()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetAnalogCurrentApplyCalibration();
        }
        public void SetVoltageInputInitialize()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetVoltageInputInitialize();
        }
        public void SetVoltageInput0VDC()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetVoltageInput0VDC();
        }
        public void SetVoltageInput2VDC()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetVoltageInput2VDC();
        }
        public void SetVoltageInputFinalize()
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetVoltageInputFinalize();
        }
        public void SetTemperature(int highByte,int lowByte)
        {
            ((IGen0IHHDeviceCommunicationInterface)DCI).SetTemperature(highByte, lowByte);
        }


        #endregion


    }
}
