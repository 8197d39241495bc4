/*
 * Connects to first-generation USB and serial sensor boards through the inherited native `dll`
 * object. It opens a connection on demand, using the serial number read for the system index, and
 * keeps the handle in `_deviceHandle`. It sends get and set commands per sensor output or profile
 * and turns the text replies into numbers, using -1, 0 or NaN when a reply does not parse. The
 * numeric board-type key maps to a model number and then to a device object. Angle and signed RPM
 * come from the two most recent readings, so `GetAngleValue` must run before each `GetRPMValue`.
 * Streaming needs `GetBoardType` and `PreStreamingLogic` to run before
 * `GetStreamingDataForProfileX`.
 */
using ALDEVIA.Devices;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace ALDEVIA.DeviceCommunication
{

    /// <summary>
    /// This is the base communication implementation to deal with firmware boards that use the base gen0 protocol
    /// The USB 100/205 of version one and all other serial type devices like the QST
    /// </summary>
    internal class Gen0USBDeviceCommunicationInterface : Gen0DeviceCommunicationInterfaceBase, IGen0USBDeviceCommunicationInterface
    {
        /// <summary>
        /// Sets how many extra attempts `RunCommand` makes after the first "Error" reply. With the
        /// default of 5, a command runs at most six times.
        /// </summary>
        public int retryCounter { get; set; } = 5;

        /// <summary>
        /// Holds the angle from the previous `GetAngleValue` call. `GetRPMValue` compares it with
        /// `_currentAngle` to choose the sign of the speed.
        /// </summary>
        private int previousAngle;
        private int _currentAngle;
        /// <summary>
        /// Holds the signed speed from the last `GetRPMValue` call. When the angle has not changed,
        /// the next result keeps this sign.
        /// </summary>
        private double previousRPMValue;
        private double currentRPMValue;
        /// <summary>
        /// Caches the firmware version text. Null means it has not been read yet. Only the
        /// `FirmwareVersion` getter assigns it, so closing and reopening the port does not clear
        /// it.
        /// </summary>
        private string _firmwareVersion;

        /// <summary>
        /// This separate FTDI helper opens its own port by system index, apart from the `dll`
        /// handle. It is used only to read the device description and to find the COM port.
        /// </summary>
        private global::PICFirmwareCommunication.SerialCommunicationMedium.FTDISerialCommunication
            commandExecutionService = new global::PICFirmwareCommunication.SerialCommunicationMedium.FTDISerialCommunication();

        /// <summary>
        /// Holds the raw numeric key from the last successful `GetBoardType`, before the lookup
        /// table converts it. `GetStreamingDataForProfileX` passes it to `Fast_Data_Request`, so it
        /// must be filled before streaming.
        /// </summary>
        private string CachedBoardType { get; set; }

        /// <summary>
        /// System Index Constructor
        /// </summary>
        /// <param name="systemIndex"></param>
        /// <param name="baudRate"></param>
        internal Gen0USBDeviceCommunicationInterface(int systemIndex, int baudRate) : base(systemIndex, baudRate) { }

        /// <summary>
        /// Com Port - No Need since All new USB uses drivers and is expected to work as Serial
        /// </summary>
        /// <param name="systemIndex"></param>
        internal Gen0USBDeviceCommunicationInterface(int systemIndex) : base(systemIndex) { }

        /// <summary>
        /// Closes the `dll` connection if it is still open when the object is finalized.
        /// `ClosePort` does nothing when the port is already closed.
        /// </summary>
        ~Gen0USBDeviceCommunicationInterface()
        {
            ClosePort();
        }

        /// <summary>
        /// Builds the device from a model number and serial number the caller already knows,
        /// without asking the board.
        /// </summary>
        public override Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            return DetermineDevice(modelNumber, serialNumber);
        }

        /// <summary>
        /// Creates Device Type
        /// </summary>
        /// <param name="modelNumber"></param>
        /// <param name="serialNumber"></param>
        /// <returns></returns>
        private Device DetermineDevice(string ModelNumber, string serialNumber)
        {
            Device device = null;
            // Each factory receives this interface, so the device it builds talks through this
            // same connection. USB520 and IDA100 get their own device classes, while the other six
            // listed models share `DeviceUSBGeneric` and differ only by factory and model text.
            // For example, "USB215" gives a `DeviceUSBGeneric` with a `DeviceUSB215Factory`. An
            // unknown model, including the "Error" text from `GetBoardType`, returns null.
            switch (ModelNumber)
            {
                case "USB100":
                    device = new DeviceUSBGeneric(new DeviceUSB100Factory(this), serialNumber, "USB100");
                    break;
                case "USB220":
                    device = new DeviceUSBGeneric(new DeviceUSB220Factory(this), serialNumber, "USB220");
                    break;
                case "USB215":
                    device = new DeviceUSBGeneric(new DeviceUSB215Factory(this), serialNumber, "USB215");
                    break;
                case "USB210":
                    device = new DeviceUSBGeneric(new DeviceUSB210Factory(this), serialNumber, "USB210");
                    break;
                case "USB320":
                    device = new DeviceUSBGeneric(new DeviceUSB320Factory(this), serialNumber, "USB320");
                    break;
                case "USB410":
                    device = new DeviceUSBGeneric(new DeviceUSB410Factory(this), serialNumber, "USB410");
                    break;
                case "USB520":
                    device = new DeviceUSB520(new DeviceUSB520Factory(this), serialNumber, "USB520");
                    break;
                case "IDA100":
                    device = new DeviceIDA100(new DeviceIDA100Factory(this), serialNumber, "IDA100");
                    break;
                default:
                    device = null;
                    break;
            }

            return device;
        }

        public override Device CreateDeviceType()
        {
            // `GetBoardType` returns either a model number or "Error". "Error" reaches the default
            // case, so this returns null. The serial number is left empty on this path.
            string boardType = GetBoardType();

            return DetermineDevice(boardType, string.Empty);
        }

        /// <summary>
        /// Returns the model number of the connected board
        /// </summary>
        /// <returns></returns>
        public string GetBoardType()
        {
            string boardType = string.Empty;

            // The board type is tried at most three times. After each "Error", the port is closed
            // so that the next `OpenPort` reconnects and rereads the serial number. Three failures
            // in a row leave `retryCount` at 3 and end the loop.
            int retryCount = 0;
            do
            {
                // `OpenPort` does nothing when a connection is already open, so only the retries
                // after a `ClosePort` reconnect.
                OpenPort();
                boardType = dll.Get_Type_of_Board(_deviceHandle);
                if (boardType == "Error")
                {
                    retryCount++;
                    ClosePort();
                }
            }
            while (boardType == "Error" && retryCount < 3);

            // "Error" is returned as is so that `DetermineDevice` maps it to null.
            // `CachedBoardType` keeps its earlier value in this case.
            if (boardType == "Error")
            {
                return boardType;
            }

            // The raw key is kept for streaming because `Fast_Data_Request` expects the board's
            // own code, not the model name.
            CachedBoardType = boardType;

            // the board returns a numeric key that is converted to the model number through the LUT
            int keyValue = Convert.ToInt32(boardType);

            // `Convert.ToInt32` throws a `FormatException` if the board answers with text that is
            // neither "Error" nor a number.
            FUTEKUSBModelNumberLUT usb = new FUTEKUSBModelNumberLUT();

            // The lookup table converts the numeric key into a model value. Its text form is what
            // the switch in `DetermineDevice` matches, such as "USB210".
            return (usb.DetermineValueFromKey(keyValue)).ToString();
        }

        /// <summary>
        /// Determines if the FTDI device and its description is currently the proper one to connect to.
        /// This could return false even though the FTDIDevice can connect to the board if theere are multiple
        /// FTDI devices connected to the system.
        /// </summary>
        /// <returns></returns>
        
        internal override bool IsCorrectBoardType()
        {
            // Judges the board by the first word of the FTDI description. For example, "FT245R USB
            // FIFO" gives "FT245R", which is accepted. "FT232R USB UART" contains "FT" and is
            // rejected. A first word without "FT" is accepted. The helper port opened here is
            // closed on every return path.
            string description = string.Empty;
            string serialNumber = string.Empty;
            commandExecutionService.OpenPort(this.SystemIndex);
            commandExecutionService.FTDIDevice.GetDescription(out description);
            commandExecutionService.FTDIDevice.GetSerialNumber(out serialNumber);
            // A description with no space is accepted at once. The helper port is closed first so
            // it is not left open.
            if (!description.Contains(" "))
            {
                commandExecutionService.ClosePort();
                return true;
            }
            // The text before the first space is taken as the device name that the checks below
            // compare.
            string deviceName = description.Substring(0, description.IndexOf(" "));
            commandExecutionService.ClosePort();

            // "FT245R" must be checked before the general "FT" check, or it would be rejected with
            // the other FTDI names.
            if (deviceName == "FT245R")
            {
                return true;
            }
            if (!deviceName.Contains("FT"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// This would need to be surrounded by a try catch for retry logic if ever expanded
        /// </summary>
        /// <param name="command"></param>
        public string RunCommand(Func<string> command)
        {
            // The command runs once, then repeats while the reply is exactly "Error", up to
            // `retryCounter` more times. With the default of 5, six "Error" replies in a row raise
            // the disconnect event once and return "Error". Any other reply ends the retries at
            // once, even an empty one. Exceptions thrown by the delegate are not caught here.
            string response = command();

            for (int counter = 0; response == "Error" && counter < retryCounter; counter++, response = command()) { }

            if (response == "Error")
            {
                // The disconnect event is raised only after every retry has failed. The "Error"
                // text is still returned, and the caller's parsing decides what value results.
                RaiseDeviceDisconnected();
            }

            return response;
        }

        /// <summary>
        /// Reads the unit code value from the board
        /// </summary>
        /// <returns></returns>
        public int GetUnitCode(byte sensorOutputNumber)
        {
            // Unlike most getters below, this one goes through `RunCommand`, so it retries and can
            // raise the disconnect event. A final reply that is not an integer, such as "Error",
            // gives -1.
            OpenPort();
            int value = 0;
            Func<string> command = () => { return dll.Get_Unit_Code(_deviceHandle, sensorOutputNumber); };
            if (!int.TryParse(RunCommand(command), out value))
            {
                return -1;
            }
            return value;
        }

        internal override int GetDeviceMaximumNumberOfChannels()
        {
            OpenPort();
            // Reads the model through `GetBoardType`, which may reconnect up to three times and
            // updates `CachedBoardType`.
            var deviceModel = GetDeviceModelNumber();

            int maxChannels = 1;

            // Currently The 320 (USB100001) can support 2 sensors but they are on the same cable
            // in order to decide which one is currently connected we will need to run a switch statement
            // util it supports it we will return 1 for all devices

            // USB 200 and 500
            if (deviceModel == "7")
            {
                maxChannels = 1;
            }

            return maxChannels;
        }

        //Only available on some boards. Not spesifically any type. It is available on all the USB/200 and 500 send me and one batch of
        //DeviceType 32 only, but only for versions 2.P
        //Source: Manual_E-03_USB200_SendMe_T1-16.pdf
        internal void GetRotationValues()
        {
            OpenPort();
            int value = 0;
            int.TryParse(dll.Get_Rotation_Values(_deviceHandle), out value);
            

        }

        /// <summary>
        /// Parses a numeric board response, -1 when the board did not return a number
        /// </summary>
        private static int ParseOrFailure(string response)
        {
            // Turns a text reply into an integer or -1. For example, "12" gives 12 and "Error"
            // gives -1. A board that really replies "-1" looks the same to callers as a failure.
            int value;
            return int.TryParse(response, out value) ? value : -1;
        }

        /// <summary>
        /// Converts a board response of a set command into a command result
        /// </summary>
        private static SetCommandResult ToCommandResult(string response)
        {
            // A set command counts as OK when the board echoes any integer, whatever its value.
            // "Error" or an empty reply gives Fail.
            int value;
            return int.TryParse(response, out value) ? SetCommandResult.OK : SetCommandResult.Fail;
        }

        public int GetDecimalPoint(byte sensorOutputNumber)
        {
            // The getters from here on follow one pattern: open the port if needed, send a single
            // command with no retry, and parse the reply with `ParseOrFailure`.
            OpenPort();
            return ParseOrFailure(dll.Get_Decimal_Point(_deviceHandle, sensorOutputNumber));
        }

        public int GetSensitivity(int sensorOutputNumber)
        {
            OpenPort();
            // The int output number is cast to byte with no range check, so 256 would address
            // output 0. The same holds for every `(byte)` cast on outputs and profiles below.
            return ParseOrFailure(dll.Get_Sensitivity(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetBridgeResistance(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Bridge_Resistance(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetDirection(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Direction(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetShuntValue(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Shunt_Value(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetCalibrationCode(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Calibration_Code(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetCalibrationDay(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Calibration_Day(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetCalibrationMonth(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Calibration_Month(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetCalibrationYear(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Calibration_Year(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetPulsesPerRotation(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Pulses_Per_Rotation(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetCrossTalk(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_CrossTalk(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetNumberOfActiveChannels(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Number_of_Active_Channels(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetActivePageNumber(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Active_Page_Number(_deviceHandle, (byte)sensorOutputNumber));
        }

        public string GetDesitnationMacAddress(int sensorOutputNumber)
        {
            OpenPort();
            // The reply is returned as raw text, with no parsing and no failure value.
            return dll.Get_Destination_MAC_Address(_deviceHandle, (byte)sensorOutputNumber);
        }

        internal int GetLoadingPointLoadValue(int profileNumber, int loadingPoint)
        {
            OpenPort();
            int value = 0;
            // Note the argument order: the loading-point index comes before the profile byte. A
            // reply that does not parse gives 0 instead of -1.
            int.TryParse(dll.Get_Load_of_Loading_Point(_deviceHandle, loadingPoint, (byte)profileNumber), out value);
            return value;
        }

        public void ResetBoard()
        {
            // This does not call `OpenPort`. It uses the current handle, which is `IntPtr.Zero`
            // after `ClosePort`, so the caller must have opened the port first.
            dll.Reset_Board(_deviceHandle);
        }

        public SetCommandResult SetUnitCode(byte sensorOutputNumber, int value)
        {
            OpenPort();
            // The setters from here on open the port, send one command with the value before the
            // output byte, and report OK only if the reply parses as an integer.
            return ToCommandResult(dll.Set_Unit_Code(_deviceHandle, value, sensorOutputNumber));
        }

        public SetCommandResult SetDecimalPoint(int sensorOutputNumber, int value)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Decimal_Point(_deviceHandle, value, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetADCConfiguration(int sensorOutputNumber, int samplingRate)
        {
            OpenPort();
            // The sampling rate is sent as a single byte, so values above 255 lose their high
            // bits.
            return ToCommandResult(dll.Set_ADC_Configuration(_deviceHandle, (byte)samplingRate, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetVoltageOutput(int sensorOutputNumber, int voltageOutput)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Voltage_Output(_deviceHandle, voltageOutput, (byte)sensorOutputNumber));
        }

        public int GetVoltageOutput(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Voltage_Output(_deviceHandle, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetDigitalComponents(int sensorOutputNumber, byte switchNumber, byte highByte, byte lowByte)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Digital_Components(_deviceHandle, switchNumber, highByte, lowByte, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetCalibrationMode(int sensorOutputNumber, byte potentiometerNumber, byte adjustment)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Calibration_Mode(_deviceHandle, potentiometerNumber, adjustment, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetSensitivity(int sensorOutputNumber, int sensitivity)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Sensitivity(_deviceHandle, sensitivity, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetBridgeResistance(int sensorOutputNumber, int bridgeResistance)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Bridge_Resistance(_deviceHandle, bridgeResistance, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetDirection(int sensorOutputNumber, int value)
        {
            OpenPort();
            // The direction value is narrowed to a byte before it is sent.
            return ToCommandResult(dll.Set_Direction(_deviceHandle, (byte)value, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetZeroCorrection(int sensorOutputNumber, int zeroCorrection, int point, int typeOfCalibration)
        {
            OpenPort();
            // The `dll` call takes the point before the correction value, and the calibration type
            // comes last, after the output byte. This order differs from this method's own
            // parameters.
            return ToCommandResult(dll.Set_Zero_Correction(_deviceHandle, point, zeroCorrection, (byte)sensorOutputNumber, typeOfCalibration));
        }

        public SetCommandResult SetShuntValue(int sensorOutputNumber, int shuntValue)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Shunt_Value(_deviceHandle, shuntValue, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetCalibrationCode(int sensorOutputNumber, int calibrationCode)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Calibration_Code(_deviceHandle, calibrationCode, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetCalibrationDay(int sensorOutputNumber, int day)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Calibration_Day(_deviceHandle, day, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetCalibrationMonth(int sensorOutputNumber, int month)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Calibration_Month(_deviceHandle, month, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetCalibrationYear(int sensorOutputNumber, int year)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Calibration_Year(_deviceHandle, year, (byte)sensorOutputNumber));
        }

        public SetCommandResult SetPulsesPerRotation(int sensorOutputNumber, int pulses)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Pulses_Per_Rotation(_deviceHandle, pulses, (byte)sensorOutputNumber));
        }

        public override string GetInstrumentSerialNumber()
        {
            // The port is closed first. The serial number is then read by system index rather than
            // by handle, through `RunCommand` with its retries. It is only read when the cached
            // value is empty. `OpenPort` clears that cache, so every new connection reads the
            // serial number again.
            ClosePort();
            Func<string> command = () => { return dll.Get_Device_Serial_Number(_systemIndex.ToString()); };
            if (string.IsNullOrEmpty(_deviceSerialNumber))
            {
                _deviceSerialNumber = RunCommand(command);
            }
            return _deviceSerialNumber;
        }

        public override uint GetProfileXSensorSerialNumber(int sensorOutputNumber)
        {
            OpenPort();
            Func<string> command = () => { return dll.Get_Sensor_Identification_Number(_deviceHandle, Convert.ToByte(sensorOutputNumber)); };
            // If every retry returns "Error", the disconnect event is raised and then `uint.Parse`
            // throws a `FormatException`.
            return uint.Parse(RunCommand(command));
        }

        public override uint NormalDataRequest(int sensorOutputNumber)
        {
            OpenPort();
            // This goes through `RunCommand`, so a dropped board is retried and reported before
            // the text is converted.
            Func<string> command = () => { return dll.Normal_Data_Request(_deviceHandle, Convert.ToByte(sensorOutputNumber)); };
            return ConvertHelper.ParseUintString(RunCommand(command));
        }

        public override void OpenPort()
        {
            // The order matters. The cached serial number is cleared and read again with the port
            // closed, the connection is opened by that serial number, and only then is the handle
            // copied from `dll.DeviceHandle`.
            if (!_portIsOpen)
            {
                _deviceSerialNumber = string.Empty;
                GetInstrumentSerialNumber();
                dll.Open_Device_Connection(_deviceSerialNumber);
                _deviceHandle = dll.DeviceHandle;
                _portIsOpen = true;
            }
        }

        public override void ClosePort()
        {
            // The handle is reset to `IntPtr.Zero` so that a closed connection's handle is not
            // kept. Cached firmware version and board type stay in place.
            if (_portIsOpen)
            {
                dll.Close_Device_Connection(_deviceHandle);
                _portIsOpen = false;
                _deviceHandle = IntPtr.Zero;
            }
        }

        public override string GetFirmwareVersion()
        {
            // Opens the port first so that, on the first read, the `FirmwareVersion` getter
            // queries the board with a valid handle.
            OpenPort();
            return FirmwareVersion;
        }

        public override string GetFirmwareYear()
        {
            OpenPort();
            return dll.Get_Firmware_Year(_deviceHandle);
        }

        public override string GetFirmwareMonth()
        {
            OpenPort();
            return dll.Get_Firmware_Month(_deviceHandle);
        }

        public int GetADCPGASetting(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_ADC_PGA_Setting(_deviceHandle, (byte)sensorOutputNumber));
        }

        public override int GetProfileXSamplingRate(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_ADC_Sampling_Rate_Setting(_deviceHandle, (byte)sensorOutputNumber));
        }

        public string GetSensorIdentificationNumber(int sensorOutputNumber)
        {
            OpenPort();
            return dll.Get_Sensor_Identification_Number(_deviceHandle, (byte)sensorOutputNumber);
        }

        public int GetAverageSetting(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Average_Setting(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetOutputType(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Output_Type(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetExcitation(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Excitation(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetAnalogVoltageOutput(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Analog_Voltage_Output(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetGainSwitch(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Gain_Switch(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetPolarity(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Polarity(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetShuntResistor(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Shunt_Resistor(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetSensorSensitivity(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Sensor_Sensitivity(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetZeroPotentiometer(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Zero_Potentiometer(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetSpan1Potentiometer(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Span_1_Potentiometer(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetSpan2Potentiometer(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Span_2_Potentiometer(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetBaudRate(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_Baud_Rate(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetRS232OutputFormat(int sensorOutputNumber)
        {
            OpenPort();
            return ParseOrFailure(dll.Get_RS232_Output_Format(_deviceHandle, (byte)sensorOutputNumber));
        }

        public int GetNumberOfLoadingPoints(int sensorOutputNumber)
        {
            // The board stores the number of loading points minus one, so 1 is added here. For
            // example, a reply of "4" gives 5 points. A failure gives -1, so the loops that use
            // this count run zero times.
            OpenPort();
            int value = 0;
            if (!int.TryParse(dll.Get_Number_of_Loading_Points(_deviceHandle, (byte)sensorOutputNumber), out value))
            {
                return -1;
            }
            return value + 1;
        }

        public uint GetOffsetValueDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            uint value = 0;
            // Returns 0 when the reply does not parse as an unsigned integer.
            if (!uint.TryParse(dll.Get_Offset_Value(_deviceHandle, (byte)sensorOutputNumber), out value))
            {
                return 0;
            }
            return value;
        }

        public uint GetFullScaleValueDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            uint value = 0;
            if (!uint.TryParse(dll.Get_Fullscale_Value(_deviceHandle, (byte)sensorOutputNumber), out value))
            {
                return 0;
            }
            return value;
        }

        public float GetOffsetLoadDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            float value = 0f;
            // Returns NaN when the reply does not parse, so a failure can be told apart from a
            // real zero load.
            if (!float.TryParse(dll.Get_Offset_Load(_deviceHandle, (byte)sensorOutputNumber), out value))
            {
                return float.NaN;
            }
            return value;
        }

        public IList<float> GetLoadOfLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            List<float> loads = new List<float>();
            // Reads the point count once, then sends one request per point index from 0 to
            // count-1. A failed point adds NaN so the list length and indices still match the
            // points. For example, with three points and a failed middle one, the result is [a,
            // NaN, c].
            int numberOfPoints = GetNumberOfLoadingPoints(sensorOutputNumber);
            for (int pointIndex = 0; pointIndex < numberOfPoints; pointIndex++)
            {
                float load = 0f;
                if (float.TryParse(dll.Get_Load_of_Loading_Point(_deviceHandle, pointIndex, (byte)sensorOutputNumber), out load))
                {
                    loads.Add(load);
                }
                else
                {
                    loads.Add(float.NaN);
                }
            }
            return loads;
        }

        public float GetFullscaleLoadDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            float value = 0f;
            if (!float.TryParse(dll.Get_Fullscale_Load(_deviceHandle, (byte)sensorOutputNumber), out value))
            {
                return float.NaN;
            }
            return value;
        }

        public int GetAngleValue()
        {
            // Saves the old angle before reading the new one, which gives `GetRPMValue` a pair to
            // compare. This method reads `dll.AngleValue` directly and does not open the port.
            previousAngle = _currentAngle;

            // firmware up to version 4 reports the angle with a different resolution
            if (int.Parse(FirmwareVersion) <= 4)
            {
                _currentAngle = dll.AngleValue / 4;
            }
            else
            {
                _currentAngle = dll.AngleValue / 40;
            }

            return _currentAngle;
        }

        public double GetRPMValue()
        {
            // Stores the last signed speed before reading the new value from `dll.RPMValue`.
            previousRPMValue = currentRPMValue;
            currentRPMValue = dll.RPMValue;

            // The sign comes from the angle change, with jumps larger than 20000 treated as
            // wrap-around. For example, 100 to 90 is a small drop and gives a negative speed.
            // 30000 to 5 is a large drop, treated as forward wrap, and stays positive. 5 to 30000
            // is a large rise and gives a negative speed. A small rise stays positive.
            if (_currentAngle < previousAngle)
            {
                // A drop of at most 20000 counts as turning backwards, so the speed is made
                // negative.
                if (Math.Abs(_currentAngle - previousAngle) <= 20000)
                {
                    currentRPMValue *= -1d;
                }
            }
            else if (_currentAngle > previousAngle)
            {
                // A rise of more than 20000 counts as wrapping backwards, so the speed is made
                // negative.
                if (Math.Abs(_currentAngle - previousAngle) > 20000)
                {
                    currentRPMValue *= -1d;
                }
            }
            else
            {
                // With no angle change, the result follows the previous result. A negative
                // previous speed negates the new reading, and a zero previous speed forces zero.
                // Calling `GetRPMValue` twice without `GetAngleValue` in between always takes this
                // branch.
                if (previousRPMValue < 0d)
                {
                    currentRPMValue *= -1d;
                }
                else if (previousRPMValue == 0d)
                {
                    currentRPMValue = 0d;
                }
            }

            return currentRPMValue;
        }

        public IList<uint> GetLoadingPointsDirectionX(int sensorOutputNumber, int direction)
        {
            OpenPort();
            List<uint> loadingPoints = new List<uint>();
            // Same per-point loop as the load list, but the values are raw ADC readings. A failed
            // point adds 0, and the last `dll` argument is always 0.
            int numberOfPoints = GetNumberOfLoadingPoints(sensorOutputNumber);
            for (int pointIndex = 0; pointIndex < numberOfPoints; pointIndex++)
            {
                uint adcValue = 0;
                if (uint.TryParse(dll.Get_Loading_Point(_deviceHandle, pointIndex, (byte)sensorOutputNumber, 0), out adcValue))
                {
                    loadingPoints.Add(adcValue);
                }
                else
                {
                    loadingPoints.Add(0);
                }
            }
            return loadingPoints;
        }

        public SetCommandResult SetSensorSerialNumber(int sensorOutputNumber, string value)
        {
            OpenPort();
            // `int.Parse` throws when the serial number text is not an integer. The string
            // overload of `SetProfileXSensorSerialNumber` sends 0 in that case instead.
            return ToCommandResult(dll.Set_Sensor_Identification_Number(_deviceHandle, int.Parse(value), (byte)sensorOutputNumber));
        }

        public SetCommandResult SetLoadingPoint(int sensorOutputNumber, int loadingPoint)
        {
            OpenPort();
            return ToCommandResult(dll.Set_Loading_Point(_deviceHandle, loadingPoint, (byte)sensorOutputNumber));
        }

        /// <summary>
        /// Sends the load as an integer, padded with zeros to the number of decimals the profile uses
        /// </summary>
        public void SetLoadOfLoadingPoint(int sensorOutputNumber, int loadingPoint, float load)
        {
            OpenPort();
            // Builds the integer the board expects by dropping the decimal separator and adding
            // trailing zeros up to the profile's decimal count. For example, 12.5 with 3 decimals
            // gives "12.5", then digits "125" and fraction "5", so 2 zeros are added, giving
            // 12500.
            string loadText = load.ToString();
            int separatorIndex = loadText.IndexOf('.');
            string digits = loadText.Replace(".", "");

            if (separatorIndex > 0)
            {
                // The decimal count is read from the board only when the value has a fractional
                // part.
                int decimalPoint = GetDecimalPoint((byte)sensorOutputNumber);
                string fraction = loadText.Substring(separatorIndex + 1);
                int missingZeros = decimalPoint - fraction.Length;
                for (int counter = 0; counter < missingZeros; counter++)
                {
                    digits += "0";
                }
            }

            int loadValue = int.Parse(digits);
            // The reply to this set command is not checked, so the method gives no result.
            dll.Set_Load_of_Loading_Point(_deviceHandle, loadingPoint, loadValue, (byte)sensorOutputNumber);
        }

        public void SetSensorConfiguration(int sensorOutputNumber, int sensorConfiguration)
        {
            OpenPort();
            // Setters in this group send the command and ignore the reply.
            dll.Set_Sensor_Configuration(_deviceHandle, sensorConfiguration, (byte)sensorOutputNumber);
        }

        public void SetLoadSwitch(int sensorOutputNumber, int loadSwitch)
        {
            OpenPort();
            dll.Set_Load_Switch(_deviceHandle, loadSwitch, (byte)sensorOutputNumber);
        }

        public override void SetProfileXSamplingRate(int sensorOutputNumber, int adcConfiguration)
        {
            OpenPort();
            // The gain goes above bit 4 and the ADC configuration goes in the low bits. For
            // example, gain 2 with configuration 5 gives (2 << 4) + 5 = 37. A configuration above
            // 15 would reach the gain bits. An unreadable gain counts as 0.
            int valueToSend = (GetProfileXGain(sensorOutputNumber) << 4) + adcConfiguration;
            dll.Set_ADC_Configuration2(_deviceHandle, valueToSend, (byte)sensorOutputNumber);
        }

        public void SetAverageSetting(int sensorOutputNumber, int averageSetting)
        {
            OpenPort();
            dll.Set_Average_Setting(_deviceHandle, averageSetting, (byte)sensorOutputNumber);
        }

        public override string GetHardwareVersion()
        {
            OpenPort();
            return dll.Get_Hardware_Version(_deviceHandle);
        }

        /// <summary>
        /// Asks the board whether it is active, reconnecting after repeated failures
        /// </summary>
        public override bool SlaveActivityInquiry()
        {
            string response = string.Empty;
            // Tries up to five times, and "0" means the board is active. After the third and each
            // later failed attempt, including the last one, it reconnects and blocks for 3
            // seconds. If every attempt fails, that means three reconnects and at least 9 seconds
            // of waiting before it returns false. The first inquiry uses the current handle
            // without calling `OpenPort`.
            for (int attempt = 0; attempt < 5; attempt++)
            {
                response = dll.Slave_Activity_Inquiry(_deviceHandle);
                if (response == "0")
                {
                    break;
                }
                if (attempt > 1)
                {
                    ClosePort();
                    OpenPort();
                    Task.Delay(3000).Wait();
                }
            }
            return response == "0";
        }

        public override void SetInstrumentSerialNumber(string serialNumber)
        {
        }

        public LoadingPoint GetLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            OpenPort();
            LoadingPoint loadingPoint = new LoadingPoint();
            uint adcValue = 0;
            float load = 0f;
            // The decimal count is parsed with `int.Parse`, which throws if the reply is not an
            // integer.
            int decimalPoint = int.Parse(dll.Get_Decimal_Point(_deviceHandle, (byte)profileNumber));
            string response;

            // Point 0 in the positive direction is read from the offset register. Every other
            // point comes from the loading-point table. A reply that does not parse leaves the ADC
            // value at 0.
            if (calibrationPoint == 0 && direction == CalibrationDirections.Positive)
            {
                response = dll.Get_Offset_Value(_deviceHandle, (byte)profileNumber);
            }
            else
            {
                response = dll.Get_Loading_Point(_deviceHandle, calibrationPoint, (byte)profileNumber, 0);
            }
            uint.TryParse(response, out adcValue);

            response = dll.Get_Load_of_Loading_Point(_deviceHandle, calibrationPoint, (byte)profileNumber);
            // The load arrives as an integer string, and the decimal point is inserted that many
            // digits from the right. For example, "12500" with 3 decimals becomes "12.500", which
            // is 12.5. A reply that does not parse leaves the load at 0.
            if (response.Length >= decimalPoint)
            {
                response = response.Insert(response.Length - decimalPoint, ".");
            }
            float.TryParse(response, out load);

            // The point index stored here is the board index used to read it.
            // `GetProfileXDirectionXLoadingPointX` replaces it with the caller's own index.
            loadingPoint.PointIndex = calibrationPoint;
            loadingPoint.Load = load;
            loadingPoint.ADCValue = adcValue;
            loadingPoint.Direction = direction;

            return loadingPoint;
        }

        public uint GetLoadingPointValue(int profileNumber, int calibrationPoint)
        {
            OpenPort();
            // Returns the raw ADC value of the point, or 0 when the reply does not parse.
            string response = dll.Get_Loading_Point(_deviceHandle, calibrationPoint, (byte)profileNumber, 0);
            uint value = 0;
            uint.TryParse(response, out value);
            return value;
        }

        /// <summary>
        /// Gets values from the board to decide how many profiles are supported on the board
        /// This needs to be run first since this adds to the store of created profiles
        /// </summary>
        /// <returns></returns>
        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            OpenPort();
            // Like the channel count, this reads the model through `GetBoardType` and returns 1
            // for every board.
            var deviceModel = GetDeviceModelNumber();

            int maxProfiles = 1;

            // Currently The 320 (USB100001) can support 2 sensors but they are on the same cable
            // in order to decide which one is currently connected we will need to run a switch statement
            // util it supports it we will return 1 for all devices

            // USB 200 and 500 at a time accepts 1 profile
            if (deviceModel == "7")
            {
                maxProfiles = 1;
            }

            return maxProfiles;
        }

        /// <summary>
        /// Reads the model number from the device
        /// </summary>
        /// <returns></returns>
        internal override string GetDeviceModelNumber()
        {
            // Shares `GetBoardType`'s retries and reconnects, and it also refreshes
            // `CachedBoardType`.
            return GetBoardType();
        }

        //this methods is being used just to save the current value of a calibration
        //table point, so in case the calibration is canceled we can restore it.
        internal SetCommandResult SetLoadingPoint(int profileNumber, LoadingPoint loadingPoint)
        {
            // This does not call `OpenPort`. Both commands are sent even when the first reply is
            // not a number.
            string valueAdc = dll.Set_Loading_Point(_deviceHandle, loadingPoint.PointIndex, (byte)profileNumber);

            int decimalPoint = GetDecimalPoint((byte)profileNumber);

            // The load is scaled to an integer by the profile's decimal count. For example, 12.5
            // with 3 decimals gives 12.5 × 1000 = 12500, rounded to the nearest integer.
            string valueLoad = dll.Set_Load_of_Loading_Point(
                _deviceHandle,
                loadingPoint.PointIndex,
                (int)Math.Round(loadingPoint.Load * Math.Pow(10, decimalPoint)),
                (byte)profileNumber);

            int valueBack;

            int adc;

            bool backIsNumber = int.TryParse(valueLoad, out valueBack);


            bool adcIsNumber = int.TryParse(valueAdc, out adc);

            // Reports OK only when both the index write and the load write echo an integer.
            if (!backIsNumber || !adcIsNumber)
            {
                return SetCommandResult.Fail;
            }

            return SetCommandResult.OK;
        }

        /// <summary>
        /// This sets the sensor serial number on the device so the firmware can create custom reports with this sensor serial number
        /// </summary>
        internal void SetProfileXSensorSerialNumber(string serialNumber, int profileNumberToUse)
        {
            int serialNumberInt = 0;
            // A serial number that is not numeric is sent as 0. This method does not open the
            // port.
            int.TryParse(serialNumber, out serialNumberInt);

            dll.Set_Sensor_Identification_Number(_deviceHandle, serialNumberInt, (byte)(profileNumberToUse));
        }

        public int GetProfileXNumberOfLoadingPoints(int sensorOutputNumber)
        {
            OpenPort();

            int value = 0;

            // Adds 1 to the stored count. A reply that does not parse leaves 0, which gives a
            // count of 1.
            int.TryParse(dll.Get_Number_of_Loading_Points(_deviceHandle, (byte)0), out value);

            return value + 1;
        }

        public LoadingPoint GetProfileXDirectionXLoadingPointX(int profileNumber, int direction, int pointIndex)
        {
            // Maps a per-direction point index to the board's table index. For direction 0, the
            // last point goes to 15 and the others keep their index. For direction 1, the last
            // point goes to 14 and the others move up by 7. With five points, direction 1 maps 0
            // to 7, 3 to 10 and 4 to 14. Each call reads the point count from the board again.
            int loadingPointX = pointIndex;

            // 0 tension
            if (direction == 0)
            {
                if (pointIndex == (GetProfileXNumberOfLoadingPoints(profileNumber) - 1))
                {
                    loadingPointX = 15;
                }
            }

            if (direction == 1)
            {
                if (pointIndex == (GetProfileXNumberOfLoadingPoints(profileNumber) - 1))
                {
                    loadingPointX = 14;
                }
                else
                {
                    // need to move to start at 7
                    loadingPointX = pointIndex + 7;
                }
            }

            LoadingPoint loadingPointObject = GetLoadingPoint(profileNumber, loadingPointX, (CalibrationDirections)direction);
            // The caller's index is restored so that the result uses the per-direction numbering
            // rather than the board's table index.
            loadingPointObject.PointIndex = pointIndex;

            return loadingPointObject;
        }

        /// <summary>
        /// Fromt the Device itself gets the next Unit of Measure
        /// </summary>
        /// <param name="profileNumber"></param>
        /// <returns></returns>
        public UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber)
        {
            // This does not call `OpenPort`. A reply that does not parse becomes 0 before the cast
            // to `UnitsOfMeasure`.
            string value = dll.Get_Unit_Code(_deviceHandle, (byte)profileNumber);

            int valueInt = 0;
            int.TryParse(value, out valueInt);

            return (UnitsOfMeasure)valueInt;
        }

        /// <summary>
        /// Sets the uint of measure of the entered profile number
        /// </summary>
        /// <param name="profileNumber"></param>
        /// <param name="unitOfMeasure"></param>
        public void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            string value = dll.Set_Unit_Code(_deviceHandle, (int)unitOfMeasure, (byte)profileNumber);

            if (!int.TryParse(value, out _))
            {
                return;
            }
        }

        public void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints)
        {
            // Sends the count minus one, matching the +1 the readers apply. For example, 5 points
            // are stored as 4.
            dll.Set_Number_of_Loading_Points(_deviceHandle, numberOfLoadingPoints - 1, (byte)profileNumber);
        }

        public void SetProfileXLoadingPointValue(int profileNumber, int loadingPoint, uint value)
        {
            // The value is written with the zero-correction command, using output byte 0 and
            // calibration type 0.
            dll.Set_Zero_Correction(_deviceHandle, loadingPoint, (int)value, (byte)0, 0);
        }

        public override List<int> GetAvailableBaudRates()
        {
            // These boards accept only 9600 baud.
            return new List<int> { 9600 };
        }

        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            // The unsigned serial number is cast to int for the `dll` call, and no reply is
            // checked.
            dll.Set_Sensor_Identification_Number(_deviceHandle, (int)serialNumber, (byte)(profileNumber));
        }

        #region Retrievals

        /// <summary>
        /// Holds the sampling-rate text that `PreStreamingLogic` captures. It is "-1" if the rate
        /// could not be read.
        /// </summary>
        private string SamplingRateForStream { get; set; }

        private string FirmwareVersionForStream { get; set; }

        public void PreStreamingLogic(int profile)
        {
            // Reading the sampling rate opens the port. Caching the rate and firmware version here
            // spares `GetStreamingDataForProfileX` from querying them on every call.
            SamplingRateForStream = GetProfileXSamplingRate(profile).ToString();

            FirmwareVersionForStream = GetFirmwareVersion();
        }

        public object GetStreamingDataForProfileX(int profile)
        {
            // This does not open the port. It relies on `PreStreamingLogic` and `GetBoardType`
            // having filled the three cached values. The result is passed on as an object, just as
            // `dll` returns it.
            return dll.Fast_Data_Request(_deviceHandle, 0, 0, CachedBoardType, SamplingRateForStream, FirmwareVersionForStream, (byte)profile);
        }

        #endregion Retrievals

        /// <summary>
        /// Profile x gain level

        /// </summary>
        /// <param name="profile"></param>
        /// <param name="value"></param>
        public void SetProfileXGain(int profile, int value)
        {
            // Reads the current sampling rate first so it is kept when the gain changes. For
            // example, gain 3 with rate 6 gives (3 << 4) + 6 = 54.
            int shiftedGain = value << 4;

            int previousSamplingRate = GetProfileXSamplingRate(profile);

            int valueToSend = shiftedGain + previousSamplingRate;

            dll.Set_ADC_Configuration2(_deviceHandle, valueToSend, (byte)(profile));
        }

        /// <summary>
        /// Leave since it isn't available in the firmware itself
        /// used in test so leaving for now
        /// </summary>
        /// <param name="profile"></param>
        public int GetProfileXGain(int profile)
        {
            // This does not open the port. A reply that does not parse gives 0.
            string value = dll.Get_ADC_PGA_Setting(_deviceHandle, (byte)(profile));

            int valueInt = 0;
            int.TryParse(value, out valueInt);

            return valueInt;
        }

        public byte[] ReadEEPROMAddress(byte address)
        {

            // The register contents come back through `dll`'s byte properties, not through the
            // call's return value. The array holds the low byte first.
            dll.Read_EEPROM_Register(_deviceHandle, address);
            return new byte[] { dll.DataLowByte, dll.DataHighByte };
        }

        /// <summary>
        /// Gets the number of directions for profile x
        /// </summary>
        /// <param name="profile"></param>
        /// <returns></returns>
        public override int GetProfileXNumberOfDirections(int profile)
        {
            // `TryParse` overwrites the starting 1, and a failed reply leaves 0.
            string value = dll.Get_Direction(_deviceHandle, (byte)profile);

            int valueInt = 1;
            int.TryParse(value, out valueInt);

            // Bit 4 (0x10) marks a two-direction profile. For example, a reply of 19 (0x13) gives
            // 1, so two directions. A reply of 3 gives 0, so one direction.
            int bidirectionalBit = (valueInt & 0x10) / 16;

            if (bidirectionalBit == 0)
            {
                valueInt = 1;
            }
            else
            {
                valueInt = 2;
            }

            return valueInt;
        }

        public int GetProfileXAnalogVoltageOutput(int profile)
        {
            // This does not open the port. A reply that does not parse gives 0.
            string value = dll.Get_Analog_Voltage_Output(_deviceHandle, (byte)profile);

            int valueInt = 0;
            int.TryParse(value, out valueInt);

            return valueInt;
        }

        public override string GetComPort()
        {
            // Gets the COM port from the FTDI helper by system index, apart from the `dll` handle.
            return commandExecutionService.GetComPort(this.SystemIndex);
        }

        private string FirmwareVersion
        {
            get
            {
                // Read once from the board using the current handle, so the port must already be
                // open on the first read. After that, the cached text is returned.
                if (_firmwareVersion == null)
                {
                    _firmwareVersion = dll.Get_Firmware_Version(_deviceHandle);
                }

                return _firmwareVersion;
            }
        }

        /// <summary>
        /// Reports whether a `dll` connection is open. Assigning to it has no effect, so only
        /// `OpenPort` and `ClosePort` change this state.
        /// </summary>
        public override bool PortIsOpen
        {
            get { return _portIsOpen; }
            set { }
        }
    }
}
