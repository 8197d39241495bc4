/*
 * Talks to the handheld IHH500 and IPM650 boards through the dll object, turning its text replies
 * into numbers, flags and Device objects. Many public methods call OpenPort first. OpenPort looks
 * up the instrument serial number by system index, opens the connection by that serial and keeps
 * the handle in _deviceHandle, which later DLL calls take. A failed read comes back as the string
 * "Error". GetBoardType and RunCommand retry on it, and RunCommand raises the disconnect event
 * when its retries run out. Firmware version, board type, the input-enable register and the stream
 * parameters are cached in members, so the order of calls decides what they hold.
 */
using ALDEVIA.Devices;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace ALDEVIA.DeviceCommunication
{
    internal class Gen0IHHDeviceCommunicationInterface : Gen0DeviceCommunicationInterfaceBase, IGen0IHHDeviceCommunicationInterface
    {
        /// <summary>
        /// Reports the flag that OpenPort sets and ClosePort clears; assigning to the property
        /// changes nothing.
        /// </summary>
        public override bool PortIsOpen
        {
            get
            {
                return _portIsOpen;
            }
            set
            {
            }
        }
        private string _firmwareVersion;
        /// <summary>
        /// -1 means not yet read. Because the test is &lt;= 0, a register that reads 0 is fetched
        /// again on every call.
        /// </summary>
        private int _inputEnabledRegister = -1;
        private int _outputEnabledRegister = -1;
        /// <summary>
        /// Extra attempts RunCommand makes after a first "Error" reply; the default 5 allows up to
        /// six calls in all.
        /// </summary>
        public int retryCounter { get; set; } = 5;

        /// <summary>
        /// Used by GetComPort to map the system index to a COM port name.
        /// </summary>
        private global::PICFirmwareCommunication.SerialCommunicationMedium.FTDISerialCommunication
            commandExecutionService = new global::PICFirmwareCommunication.SerialCommunicationMedium.FTDISerialCommunication();

        internal Gen0IHHDeviceCommunicationInterface(int systemIndex, int baudRate) : base(systemIndex, baudRate)
        {

        }
        internal Gen0IHHDeviceCommunicationInterface(int systemIndex) : base(systemIndex)
        {

        }

        /// <summary>
        /// Builds the device from the given model and serial without asking the board.
        /// </summary>
        public override Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            return DetermineDevice(modelNumber, serialNumber);
        }

        /// <summary>
        /// Both supported model strings map to the same device class, with a factory bound to this
        /// interface and the model name passed on. Any other string, including "Error", yields
        /// null, so callers must handle an unknown board.
        /// </summary>
        private Device DetermineDevice(string ModelNumber, string serialNumber)
        {
            Device device = null;
            switch (ModelNumber)
            {
                case "IPM650":
                    device = new DeviceIHH500IPM650(new DeviceIPM650Factory(this), serialNumber, "IPM650");
                    break;
                case "IHH500":
                    device = new DeviceIHH500IPM650(new DeviceIPM650Factory(this), serialNumber, "IHH500");
                    break;
                default:
                    device = null;
                    break;
            }
            return device;
        }

        /// <summary>
        /// The serial passed on is empty, and the result is null when the board answers "Error" or
        /// a type the switch does not know.
        /// </summary>
        public override Device CreateDeviceType()
        {
            string boardType = GetBoardType();

            return DetermineDevice(boardType, string.Empty);
        }

        private string CachedBoardType { get; set; }
        /// <summary>
        /// Tries up to three times to read the board type, closing the port after each "Error" so
        /// the next pass reopens it. The raw reply is cached before conversion because the
        /// streaming request takes that raw value. A numeric reply is turned into a model number
        /// through the lookup table.
        /// </summary>
        public string GetBoardType()
        {
            string boardType = string.Empty;
            int retryCount = 0;
            do
            {
                OpenPort();
                boardType = dll.Get_Type_of_Board(_deviceHandle);
                if (boardType == "Error")
                {
                    retryCount++;
                    ClosePort();
                }
            } while (boardType == "Error" && retryCount < 3);
            CachedBoardType = boardType;
            if (boardType == "Error") return boardType;
            // Any reply other than "Error" must be numeric here, or Convert.ToInt32 throws a
            // FormatException.
            int boardIdentifier = Convert.ToInt32(boardType);
            FUTEKUSBModelNumberLUT mnLUT = new FUTEKUSBModelNumberLUT();
            return mnLUT.DetermineValueFromKey(boardIdentifier).ToString();
        }

        /// <summary>
        /// Sends the command once, then repeats it while it keeps answering "Error", up to
        /// retryCounter more times.
        /// </summary>
        public string RunCommand(Func<string> command)
        {
            string result = command.Invoke();
            for (int i = 0; result == "Error" && i < retryCounter; i++, result = command.Invoke()) ;
            // Only a final "Error" raises the disconnect event, and that string is still returned
            // to the caller.
            if (result == "Error") RaiseDeviceDisconnected();
            return result;
        }

        /// <summary>
        /// Does nothing while closed. Otherwise it releases the connection and sets the handle back
        /// to zero.
        /// </summary>
        public override void ClosePort()
        {
            if (_portIsOpen)
            {
                dll.Close_Device_Connection(_deviceHandle);
                _portIsOpen = false;
                _deviceHandle = new IntPtr(0); ;
            }
        }

        /// <summary>
        /// Returns the angle the DLL last stored without a new request; GetAngleValue refreshes
        /// that value first.
        /// </summary>
        public string GetAngle()
        {
            return dll.AngleValue.ToString();
        }

        /// <summary>
        /// Reads internal register 7 once and keeps it. The flag is bit 4 of the upper 16 bits,
        /// which is bit 20 of the register. For example, 0x00100000 / 65536 = 16, 16 &amp; 16 = 16
        /// and 16 / 16 = 1, so true.
        /// </summary>
        public bool GetPulseInputEnabledFlag()
        {
            if (_inputEnabledRegister <= 0)
            {
                OpenPort();
                _inputEnabledRegister = Int32.Parse(dll.Get_Internal_Register(_deviceHandle, 7));
            }
            return ((_inputEnabledRegister / 65536) & 16) / 16 == 1;
        }

        /// <summary>
        /// The current and voltage inputs are reported as enabled without asking the board.
        /// </summary>
        public bool GetCurrentInputEnabledFlag()
        {
            return true;
        }

        public bool GetVoltageInputEnabledFlag()
        {
            return true;
        }

        /// <summary>
        /// Returns the stored RPM value, like GetAngle, without a new request.
        /// </summary>
        public string GetRPM()
        {
            return dll.RPMValue.ToString();
        }

        /// <summary>
        /// The request goes through RunCommand, so "Error" replies are retried before the text is
        /// parsed to uint. The output number must fit in a byte, or Convert.ToByte throws an
        /// OverflowException.
        /// </summary>
        public override uint NormalDataRequest(int sensorOutputNumber)
        {
            OpenPort();
            Func<string> command = () => 
            {
                return dll.Normal_Data_Request(_deviceHandle, Convert.ToByte(sensorOutputNumber));
            };
            return ConvertHelper.ParseUintString(RunCommand(command));
        }

        /// <summary>
        /// Reads the channel register directly with no retry, so a non-numeric reply makes
        /// Int32.Parse throw.
        /// </summary>
        public override int GetProfileXSamplingRate(int sensorOutputNumber)
        {
            OpenPort();
            // The register holds the gain in bits 4 to 6 as well, so only the low four bits are
            // the sampling rate.
            return Int32.Parse(dll.Read_Channel_Register(_deviceHandle, (byte)sensorOutputNumber, (byte)AdditionalEEPromAddressLUT.SampleRateGain)) & 0x0F;
        }

        /// <summary>
        /// -1 stands for a reply that is not an integer.
        /// </summary>
        public int GetInternalRegisterValue(int register)
        {
            OpenPort();
            int value;
            if (!int.TryParse(dll.Get_Internal_Register(_deviceHandle, register), out value)) return -1;
            return value;
        }

        /// <summary>
        /// -1 stands for a reply that is not an integer.
        /// </summary>
        public int GetBaudRate(int sensorOutputNumber)
        {
            OpenPort();
            int value = 0;
            if (!int.TryParse(dll.Get_Baud_Rate(_deviceHandle, 0), out value)) return -1;
            return value;
        }

        public override string GetFirmwareMonth()
        {
            OpenPort();
            return dll.Get_Firmware_Month(_deviceHandle);
        }

        /// <summary>
        /// Asked once per instance and then served from the cache, even after the port is reopened.
        /// A null reply leaves the cache empty, so the board is asked again next time.
        /// </summary>
        private string FirmwareVersion
        {
            get
            {
                if (_firmwareVersion == null)
                    _firmwareVersion = dll.Get_Firmware_Version(_deviceHandle);
                return _firmwareVersion;
            }

        }
        /// <summary>
        /// Opens the port first, because the getter uses whatever handle is current.
        /// </summary>
        public override string GetFirmwareVersion()
        {
            OpenPort();
            return FirmwareVersion;
        }

        public override string GetFirmwareYear()
        {
            OpenPort();
            return dll.Get_Firmware_Year(_deviceHandle);
        }

        /// <summary>
        /// NaN marks a reply that does not parse as a float.
        /// </summary>
        public float GetFullscaleLoadDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            float value = 0;
            if (!float.TryParse(dll.Get_Fullscale_Load(_deviceHandle, (byte)sensorOutputNumber), out value))
                return float.NaN;
            return value;
        }

        /// <summary>
        /// Reads internal register 3, the same register that gives the ADC value of the second
        /// forward loading point. A reply that does not parse gives 0.
        /// </summary>
        public uint GetFullScaleValueDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            uint value = 0;
            if (!uint.TryParse(dll.Get_Internal_Register(_deviceHandle, 3), out value)) return 0;
            return value;
        }

        /// <summary>
        /// Reads internal register 2, which also feeds the first forward loading point. The method
        /// does not open the port, so a connection must already be open. uint.Parse throws on
        /// non-numeric text.
        /// </summary>
        public uint GetOffsetValueDirectionX(int sensorOutputNumber, int direction)
        {
            return uint.Parse(dll.Get_Internal_Register(_deviceHandle, 2));
        }

        /// <summary>
        /// Closes any open connection before reading. The serial is read by system index, not
        /// through the handle. It is fetched only when the cache is empty or null. If every retry
        /// fails, "Error" is cached, and later calls return it until OpenPort clears it.
        /// </summary>
        public override string GetInstrumentSerialNumber()
        {
            ClosePort();
            Func<string> command = () =>
            {
                return dll.Get_Device_Serial_Number(_systemIndex.ToString());
            };
            if (_deviceSerialNumber == string.Empty || _deviceSerialNumber == null)
                _deviceSerialNumber = RunCommand(command);
            return _deviceSerialNumber;
        }

        /// <summary>
        /// When closed, clears the cached serial so that GetInstrumentSerialNumber reads it again,
        /// then opens by that serial and takes the handle the DLL stored. The port is closed at
        /// that point, so the close inside that call has no effect. Each reopen costs one serial
        /// lookup.
        /// </summary>
        public override void OpenPort()
        {
            if (!_portIsOpen)
            {
                _deviceSerialNumber = string.Empty;
                GetInstrumentSerialNumber();
                dll.Open_Device_Connection(_deviceSerialNumber);
                _deviceHandle = dll.DeviceHandle;
                _portIsOpen = true;
            }
        }

        /// <summary>
        /// Asks the DLL to fetch rotation values on the current handle, then returns the angle it
        /// stored.
        /// </summary>
        public int GetAngleValue()
        {
            dll.Get_Rotation_Values(_deviceHandle);
            return dll.AngleValue;
        }

        public void SetLoadingPoint(int sensorOutputNumber, int loadingPoint)
        {
            OpenPort();
            dll.Set_Loading_Point(_deviceHandle, loadingPoint, (byte)sensorOutputNumber);
            // Loading point 3 is followed by calibration command 14.
            if (loadingPoint == 3)
                dll.Set_Calibration_Register(_deviceHandle, (byte)14, 0, 0, 0);
        }

        /// <summary>
        /// Returns the raw text of internal register 3.
        /// </summary>
        public override string GetHardwareVersion()
        {
            OpenPort();
            return dll.Get_Internal_Register(_deviceHandle, 3);
        }

        /// <summary>
        /// Polls up to five times for a "0" reply. Attempts 0 and 1 fail quietly. Each failure from
        /// attempt 2 to 4 closes and reopens the connection and blocks the thread for three
        /// seconds, so a silent board costs up to nine seconds of waiting.
        /// </summary>
        public override bool SlaveActivityInquiry()
        {
            string result = string.Empty;
            for (int iterationCount = 0; iterationCount < 5; iterationCount++)
            {
                result = dll.Slave_Activity_Inquiry(_deviceHandle);
                if (result == "0") break;
                //in this scenario, the device may not just be connected.  This can solve it for some reason.
                if(iterationCount > 1)
                {
                    ClosePort();
                    OpenPort();
                    Task.Delay(3000).Wait();
                }
            }
            return result == "0";
        }

        /// <summary>
        /// One channel and at most 15 profiles are reported for these boards.
        /// </summary>
        internal override int GetDeviceMaximumNumberOfChannels()
        {
            return 1;
        }

        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            return 15;
        }

        /// <summary>
        /// Each call asks the board again, which also refreshes CachedBoardType.
        /// </summary>
        internal override string GetDeviceModelNumber()
        {
            return GetBoardType();
        }

        /// <summary>
        /// Two points per direction, which matches the four cases
        /// GetProfileXDirectionXLoadingPointX handles.
        /// </summary>
        public int GetProfileXNumberOfLoadingPoints(int sensorOutputNumber)
        {
            return 2;
        }

        /// <summary>
        /// The first point of each direction takes its load from three EEPROM bytes of profile + 1:
        /// addresses 12 to 14 for direction 0 and 15 to 17 for direction 1. The second point takes
        /// its load from internal register 5, scaled down by a decimal count, and negated for
        /// direction 1. ADC values come from internal registers 2, 3, 3 and 4, in the order of the
        /// cases. Other direction or index values leave Load and ADCValue unset. The method does
        /// not open the port.
        /// </summary>
        public LoadingPoint GetProfileXDirectionXLoadingPointX(int profileNumber, int direction, int pointIndex)
        {
            LoadingPoint lp = new LoadingPoint() { PointIndex = pointIndex, Direction = (CalibrationDirections)direction };
            if (direction == 0 && pointIndex == 0)
            {
                lp.Load = int.Parse(BuildEEPROMResult(12, 3, (byte)(profileNumber + 1)));
                lp.ADCValue = uint.Parse(dll.Get_Internal_Register(_deviceHandle, 2));
            }
            else if (direction == 0 && pointIndex == 1)
            {
                lp.Load = int.Parse(dll.Get_Internal_Register(_deviceHandle, 5));
                // The decimal count is the upper half of register 6. For example, 131072 / 65536 =
                // 2, so the load is divided by 100.
                int decimalCount = int.Parse(dll.Get_Internal_Register(_deviceHandle, 6)) / 65536;
                lp.Load = lp.Load / (int)Math.Pow(10, decimalCount);
                lp.ADCValue = uint.Parse(dll.Get_Internal_Register(_deviceHandle, 3));
            }
            else if (direction == 1 && pointIndex == 0)
            {
                lp.Load = int.Parse(BuildEEPROMResult(15, 3, (byte)(profileNumber + 1)));
                lp.ADCValue = uint.Parse(dll.Get_Internal_Register(_deviceHandle, 3));
            }
            else if (direction == 1 && pointIndex == 1)
            {
                lp.Load = int.Parse(dll.Get_Internal_Register(_deviceHandle, 5)) * -1;
                int decimalCount = int.Parse(dll.Get_Internal_Register(_deviceHandle, 6)) / 65536;
                lp.Load = lp.Load / (int)Math.Pow(10, decimalCount);
                lp.ADCValue = uint.Parse(dll.Get_Internal_Register(_deviceHandle, 4));
            }
            return lp;
        }

        /// <summary>
        /// Reads length consecutive channel-register bytes from address and adds them with the
        /// first byte lowest. For example, address 12 and length 3 with bytes 16, 39 and 0 give 16
        /// + 39 * 256 + 0 = 10000. The sum is returned as a decimal string, which the caller parses
        /// again.
        /// </summary>
        private string BuildEEPROMResult(int address, int length, byte profileNumber)
        {
            int result = 0;
            int lastIndex = address + length;
            int power = 0;
            for (int i = address; i < lastIndex; i++)
            {
                int val = int.Parse(dll.Read_Channel_Register(_deviceHandle, profileNumber, (byte)i));
                if (power == 0)
                {
                    result += val;
                }
                else
                {
                    result += val * (int)Math.Pow(2, power * 8);
                }
                power++;
            }
            return result.ToString();
        }

        /// <summary>
        /// Reads the output-format register twice. The upper 16 bits give the decimal count,
        /// removing them leaves the low 16 bits, and dividing by 256 keeps bits 8 to 15 as the unit
        /// code. For example, 0x00020C00 gives count 2, remainder 3072, and unit code 12.
        /// </summary>
        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            OpenPort();
            int decimalCount = int.Parse(dll.Get_Internal_Register(_deviceHandle, (byte)AdditionalEEPromAddressLUT.OutputFormatConfig)) / 65536;
            return (UnitsOfMeasure)((int.Parse(dll.Get_Internal_Register(_deviceHandle, (byte)AdditionalEEPromAddressLUT.OutputFormatConfig)) - (decimalCount * 65536)) / 256);
        }

        /// <summary>
        /// 9600 is the only baud rate offered.
        /// </summary>
        public override List<int> GetAvailableBaudRates()
        {
            return new List<int>() { 9600 };
        }

        /// <summary>
        /// A flag of exactly 1 means two directions. Any other value, or a reply that does not
        /// parse (TryParse leaves 0), gives one.
        /// </summary>
        public override int GetProfileXNumberOfDirections(int profile)
        {
            var result = 0;
            int.TryParse(dll.Read_Channel_Register(_deviceHandle, (byte)profile, (byte)EEPromAddressLUT.FullscaleBidirectional), out result);
            if (result != 1) return 1;
            return 2;
        }

        /// <summary>
        /// Writes the configuration byte to channel register 12 of channel 0. The method does not
        /// open the port, so a connection must be open already.
        /// </summary>
        public void InitializeConfigutation(int configuration)
        {
            dll.Write_Channel_Register(_deviceHandle, 0, 12, (byte)configuration);
        }

        public void ResetBoard()
        {
            dll.Reset_Board(_deviceHandle);
        }

        /// <summary>
        /// Each calibration setter sends a command code as the first argument on the current
        /// handle. None of them open the port themselves.
        /// </summary>
        public void SensorProfileInitialization()
        {
            dll.Set_Calibration_Register(_deviceHandle, 15, 0, 0, 0);
        }

        public void SetSensorIDNumber(int idNumber)
        {
            dll.Set_Sensor_Identification_Number(_deviceHandle, idNumber, 0);
        }

        /// <summary>
        /// Resistance uses codes 0, 1, 2 and 3 for initialize, 0 ohms, 10 kOhms and finalize.
        /// </summary>
        public void InitializeResistance()
        {
            dll.Set_Calibration_Register(_deviceHandle, 0, 0, 0, 0);
        }

        public void SetResistance0Ohms()
        {
            dll.Set_Calibration_Register(_deviceHandle, 1, 0, 0, 0);
        }

        public void SetResistance10kOhms()
        {
            dll.Set_Calibration_Register(_deviceHandle, 2, 0, 0, 0);
        }

        public void FinalizeResistance()
        {
            dll.Set_Calibration_Register(_deviceHandle, 3, 0, 0, 0);
        }

        public void InitializeAnalogOutput()
        {
            dll.Set_Calibration_Register(_deviceHandle, 4, 0, 0, 0);
        }

        public void SetAnalogBridgeInput0mVV()
        {
            dll.Set_Calibration_Register(_deviceHandle, 8, 0, 0, 0);
        }

        public void SetAnalogBridgeInput20mVV()
        {
            dll.Set_Calibration_Register(_deviceHandle, 5, 0, 0, 0);
        }

        public void SetAnalogBrdigeInput180mVV()
        {
            dll.Set_Calibration_Register(_deviceHandle, 6, 0, 0, 0);
        }

        /// <summary>
        /// Sends code 11, the same code as SetAnalogCurrentApplyCalibration.
        /// </summary>
        public void SetAnalogVoltageApplyCalibration()
        {
            dll.Set_Calibration_Register(_deviceHandle, 11, 0, 0, 0);
        }

        /// <summary>
        /// The casts keep only the low eight bits of each argument, so 300 is sent as 44.
        /// </summary>
        public void SetBridgeInput1mVV(int highByte, int lowByte)
        {
            dll.Set_Calibration_Register(_deviceHandle, 7, (byte)highByte, (byte)lowByte, 0);
        }

        public void SetAnalogBridgeInput200mVV()
        {
            dll.Set_Calibration_Register(_deviceHandle, 9, 0, 0, 0);
        }

        public void SetAnalogCurrentBridge100mVV(int highByte, int lowByte)
        {
            dll.Set_Calibration_Register(_deviceHandle, 10, (byte)highByte, (byte)lowByte, 0);
        }

        public void SetAnalogCurrentApplyCalibration()
        {
            dll.Set_Calibration_Register(_deviceHandle, 11, 0, 0, 0);
        }

        /// <summary>
        /// Voltage input uses codes 16 to 19.
        /// </summary>
        public void SetVoltageInputInitialize()
        {
            dll.Set_Calibration_Register(_deviceHandle, 16, 0, 0, 0);
        }

        public void SetVoltageInput0VDC()
        {
            dll.Set_Calibration_Register(_deviceHandle, 17, 0, 0, 0);
        }

        public void SetVoltageInput2VDC()
        {
            dll.Set_Calibration_Register(_deviceHandle, 18, 0, 0, 0);
        }

        public void SetVoltageInputFinalize()
        {
            dll.Set_Calibration_Register(_deviceHandle, 19, 0, 0, 0);
        }

        /// <summary>
        /// As with the other byte pairs, values above 255 lose their upper bits.
        /// </summary>
        public void SetTemperature(int highByte, int lowByte)
        {
            dll.Set_Calibration_Register(_deviceHandle, 12, (byte)highByte, (byte)lowByte, 0);
        }

        /// <summary>
        /// Resolves the port from the system index through the serial service, not through the DLL
        /// handle.
        /// </summary>
        public override string GetComPort()
        {
            return commandExecutionService.GetComPort(this.SystemIndex);
        }

        /// <summary>
        /// The instrument serial number belongs to the USB chip, which the board packets cannot
        /// write, so nothing is sent.
        /// </summary>
        public override void SetInstrumentSerialNumber(string serialNumber)
        {
        }

        /// <summary>
        /// The DLL's getter turns the handheld board types away, so the three bytes are read from
        /// the channel registers the setter fills: high byte at 0x68, then 0x67 and 0x66.
        /// </summary>
        public override uint GetProfileXSensorSerialNumber(int profileNumber)
        {
            OpenPort();
            uint serialNumber = 0;
            foreach (byte address in new byte[] { 0x68, 0x67, 0x66 })
            {
                // Builds the value high byte first. For example, 1, 2 and 3 give (1 * 256 + 2) *
                // 256 + 3 = 66051. uint.Parse throws on non-numeric text.
                serialNumber = serialNumber * 256 + uint.Parse(dll.Read_Channel_Register(_deviceHandle, (byte)profileNumber, address));
            }
            return serialNumber;
        }

        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            OpenPort();
            dll.Set_Sensor_Identification_Number(_deviceHandle, (int)serialNumber, (byte)profileNumber);
        }

        /// <summary>
        /// The gain is read first and sent back in the upper bits, so changing the rate keeps it.
        /// </summary>
        public override void SetProfileXSamplingRate(int profileNumber, int adcConfiguration)
        {
            OpenPort();
            // Gain 3 and rate 5 give (3 << 4) + 5 = 0x35. The rate must stay within 0 to 15, or it
            // carries into the gain bits.
            dll.Set_ADC_Configuration2(_deviceHandle, (GetProfileXGain(profileNumber) << 4) + adcConfiguration, (byte)profileNumber);
        }

        /// <summary>
        /// A reply that does not parse leaves value at 0, so the gain reads as 0.
        /// </summary>
        public int GetProfileXGain(int profile)
        {
            OpenPort();
            int value = 0;
            int.TryParse(dll.Read_Channel_Register(_deviceHandle, (byte)profile, (byte)AdditionalEEPromAddressLUT.SampleRateGain), out value);
            // Bits 4 to 6 hold the gain, for example 0x35 gives 3.
            return (value & 0x70) >> 4;
        }

        public void SetProfileXGain(int profile, int value)
        {
            OpenPort();
            // Keeps the current rate in the low four bits while replacing the gain. Gains above 7
            // set bits that GetProfileXGain masks off.
            dll.Set_ADC_Configuration2(_deviceHandle, (value << 4) + GetProfileXSamplingRate(profile), (byte)profile);
        }

        /// <summary>
        /// The DLL's getter turns the handheld board types away, so the memory register it reads
        /// (0x23) is read directly. -1 when the board gives no number.
        /// </summary>
        public int GetAverageSetting(int profileNumber)
        {
            OpenPort();
            int value;
            if (!int.TryParse(dll.Read_Memory_Register(_deviceHandle, 0x23), out value)) return -1;
            return value;
        }

        public void SetAverageSetting(int sensorOutputNumber, int averageSetting)
        {
            OpenPort();
            dll.Set_Average_Setting(_deviceHandle, averageSetting, (byte)sensorOutputNumber);
        }

        /// <summary>
        /// The output number is passed on as the profile, so the EEPROM reads inside use output
        /// number + 1. Each point costs several register reads.
        /// </summary>
        public IList<uint> GetLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            List<uint> loadingPoints = new List<uint>();
            for (int pointIndex = 0; pointIndex < GetProfileXNumberOfLoadingPoints(sensorOutputNumber); pointIndex++)
            {
                loadingPoints.Add(GetProfileXDirectionXLoadingPointX(sensorOutputNumber, direction, pointIndex).ADCValue);
            }
            return loadingPoints;
        }

        /// <summary>
        /// Collects each point's load the same way, so the first load comes from EEPROM and the
        /// second from internal register 5.
        /// </summary>
        public IList<float> GetLoadOfLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            List<float> loads = new List<float>();
            for (int pointIndex = 0; pointIndex < GetProfileXNumberOfLoadingPoints(sensorOutputNumber); pointIndex++)
            {
                loads.Add(GetProfileXDirectionXLoadingPointX(sensorOutputNumber, direction, pointIndex).Load);
            }
            return loads;
        }

        /// <summary>
        /// The offset load is the first loading point's load, read from the EEPROM bytes.
        /// </summary>
        public float GetOffsetLoadDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            return GetProfileXDirectionXLoadingPointX(sensorOutputNumber, direction, 0).Load;
        }

        /// <summary>
        /// The load is sent as an integer scaled by the decimal count the board keeps in the upper
        /// 16 bits of register 6, for example 12.5 with 3 decimals is sent as 12500.
        /// </summary>
        public void SetLoadOfLoadingPoint(int sensorOutputNumber, int loadingPoint, float loadValue)
        {
            OpenPort();
            int decimalCount = int.Parse(dll.Get_Internal_Register(_deviceHandle, 6)) / 65536;
            // Math.Round rounds a midpoint to the even neighbour, so a scaled value of 12.5 is
            // sent as 12.
            int value = (int)Math.Round(loadValue * Math.Pow(10, decimalCount));
            dll.Set_Load_of_Loading_Point(_deviceHandle, loadingPoint, value, (byte)sensorOutputNumber);
        }

        public void SetProfileXLoadingPointValue(int profileNumber, int loadingPoint, uint value)
        {
            OpenPort();
            // The value is cast to int, so values above int.MaxValue arrive negative.
            dll.Set_Zero_Correction(_deviceHandle, loadingPoint, (int)value, (byte)profileNumber, 0);
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            OpenPort();
            // Stored minus one, as on the USB boards.
            dll.Set_Number_of_Loading_Points(_deviceHandle, numberOfLoadingPoints - 1, (byte)profileNumber);
        }

        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            OpenPort();
            dll.Set_Unit_Code(_deviceHandle, (int)unitOfMeasure, (byte)profileNumber);
        }

        public void SetSensorConfiguration(int sensorOutputNumber, int sensorConfiguration)
        {
            OpenPort();
            dll.Set_Sensor_Configuration(_deviceHandle, sensorConfiguration, (byte)sensorOutputNumber);
        }

        public void SetLoadSwitch(int sensorOutputNumber, int simulatedLoad)
        {
            OpenPort();
            dll.Set_Load_Switch(_deviceHandle, simulatedLoad, (byte)sensorOutputNumber);
        }

        /// <summary>
        /// Stays null until PreStreamingLogic runs. GetStreamingDataForProfileX passes it on as it
        /// is.
        /// </summary>
        private string SamplingRateForStream { get; set; }

        private string FirmwareVersionForStream { get; set; }

        /// <summary>
        /// Sampling rate and firmware version are read once here, so the streaming calls stay
        /// short.
        /// </summary>
        public void PreStreamingLogic(int profile)
        {
            // Reading the rate opens the port, so the streaming requests that follow find a
            // handle.
            SamplingRateForStream = GetProfileXSamplingRate(profile).ToString();
            FirmwareVersionForStream = GetFirmwareVersion();
        }

        /// <summary>
        /// CachedBoardType is set by GetBoardType, which creating the device runs.
        /// </summary>
        public object GetStreamingDataForProfileX(int profile)
        {
            // The method does not open the port and does not retry. PreStreamingLogic must run
            // first for the profile, and the DLL's reply is returned unconverted.
            return dll.Fast_Data_Request(_deviceHandle, 0, 0, CachedBoardType, SamplingRateForStream, FirmwareVersionForStream, (byte)profile);
        }
    }
}
