/*
 * Translates instrument operations into single firmware commands, all sent through one
 * FTDISerialCommunication instance that holds the port handle, baud rate and retry count for every
 * method. A typical method builds a command object and fills its profile, channel, direction or
 * custom-argument fields and its payload. It then opens the port for _systemIndex, executes the
 * command and converts the boxed reply with ConversionUtility.SafeConvertLocalized. Most reads use
 * ExecuteCommand with an out value. Writes use ExecuteCommandWithTimeout with a short limit or
 * plain ExecuteCommand, and only some pass the resulting StatusCode back through ParseStatusCode.
 * Calibration points are placed with two slot mappings built from a relative index, a direction
 * and the profile's point count, so the count stored on the device decides where points land.
 * Streaming, log download and TEDS access use raw byte reads and buffer draining instead of the
 * usual request and reply.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using ALDEVIA.EventArgExtensions;
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.Command.QIACommandSet.DeviceCommands;
using PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands;
using PICFirmwareCommunication.Command.QIACommandSet.SystemCommands;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.IDCCommands.GeneralCommands;
using PICFirmwareCommunication.IDCCommands.GetCommands;
using PICFirmwareCommunication.SerialCommunicationMedium;
using PICFirmwareCommunication.UtilityClasses;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using StatusCode = PICFirmwareCommunication.CommonEnums.CommonEnums.StatusCode;

namespace ALDEVIA.DeviceCommunication
{
    /// <summary>
    /// Command layer for instruments on the second firmware generation over an FTDI D2XX link.
    /// Almost every call opens the port for this system index first, so a method can be called
    /// without any setup. Setter results are returned only where a SetCommandResult is part of the
    /// signature. Elsewhere the status from the device is dropped.
    /// </summary>
    class FirmwareVersion2CommunicationInterface : DeviceCommunicationInterface,
        IFirmwareVersion2CommunicationInterface
    {
        /// <summary>
        /// Invoked only from GetDeviceLogData, once per buffer read during a download. Each call
        /// carries the bytes gathered so far and the requested total. Handlers run on the thread
        /// doing the download, so a slow handler slows the download loop.
        /// </summary>
        public event EventHandler<LogDownloadUpdateEventArgs> LogDownloadUpdate;

        /// <summary>
        /// Derived from the FTDI handle. The setter is empty, so assigning has no effect.
        /// </summary>
        public override bool PortIsOpen
        {
            // Read straight from the FTDI handle, so it reflects every open and close made by any
            // method here, including the open that precedes almost every command.
            get => commandExecutionService.FTDIDevice.IsOpen;
            set { }
        }

        /// <summary>
        /// The one serial service that every method shares. It owns the FTDI handle, the baud rate
        /// and the retry count, so a change one call makes, such as ExecutionRetriesOnFail in
        /// GetTEDSLaser, holds for every later command until it is set back. Field initializers run
        /// before the constructor body, so the constructor can configure it.
        /// </summary>
        FTDISerialCommunication commandExecutionService = new FTDISerialCommunication();

        public int NextPacketNumber { get; set; }
        public int TimeoutForCommands { get; set; }

        /// <summary>
        /// The default of 1,000,000 baud is one of the rates listed by GetAvailableBaudRates. It is
        /// copied to the serial service here because the base class does not reach it.
        /// </summary>
        public FirmwareVersion2CommunicationInterface(int systemIndex, int baudRate = 1000000) : base(systemIndex, baudRate)
        {
            // The base constructor received the same rate. It is cast to uint here because the
            // service and the BaudRate property store the rate unsigned.
            commandExecutionService.BaudRate = (uint)baudRate;
            // Subscribed once for the life of this object, so any failure the service reports
            // during any command here reaches subscribers of the base class failure event.
            commandExecutionService.CommandHasFailed += CommandExecutionService_CommandHasFailed;
        }

        /// <summary>
        /// Forwards a failed command to the base class event, so subscribers see failures from this
        /// service.
        /// </summary>
        private void CommandExecutionService_CommandHasFailed(object sender, CommandFailedEventArgs e)
        {
            RaiseCommandFailed(e);
        }

        public override string GetComPort()
        {
            // Resolved from _systemIndex, the same index that every OpenPort call in this class
            // passes to the service.
            return commandExecutionService.GetComPort(_systemIndex);
        }

        /// <summary>
        /// The base value and the serial service are kept in step. Setting only one would let the
        /// port open at a different rate than the one reported.
        /// </summary>
        public override uint BaudRate
        {
            get
            {
                return base.BaudRate;
            }

            set
            {
                base.BaudRate = value;
                // Keeping this second assignment is what makes a rate change reach the port that
                // commands actually use.
                commandExecutionService.BaudRate = value;
            }
        }
        
        /// <summary>
        /// The USB description is read, which needs an open port. The port is closed again
        /// afterwards, so this check leaves the port closed even if it was open before.
        /// </summary>
        internal override bool IsCorrectBoardType()
        {
            string description = string.Empty;
            // Goes through this class's OpenPort override, which opens the service port for
            // _systemIndex.
            OpenPort();
            // The status that GetDescription returns is ignored. Only the description text is
            // used, and it stays empty if the driver reports nothing.
            commandExecutionService.FTDIDevice.GetDescription(out description);
            ClosePort();

            // The match is a substring test, so any adapter whose description contains either text
            // is accepted.
            if(description.Contains("FT230X") || description.Contains("RS232"))
            {
                return true;
            }

            return false;
        }

        public override void ClosePort()
        {
            commandExecutionService.ClosePort();
        }

        public override Device CreateDeviceType(string modelNumber, string serialNumber)
        {
            // A model not handled by DetermineDeviceType also yields null here, and the serial
            // number is passed through as given.
            return DetermineDeviceType(modelNumber, serialNumber);
        }

        /// <summary>
        /// Maps a reported model to its device class. An unknown model yields null, so callers must
        /// check the result.
        /// </summary>
        private Device DetermineDeviceType(string modelNumber, string serialNumber)
        {
            // Stays null for any model not listed below. Because a switch on a string compares
            // exactly, this includes a null model, an empty string, or a model written in a
            // different case.
            Device returnValue = null;

            switch (modelNumber)
            {
                case "QIA123":
                    // Each factory is given this interface, so the device it builds sends its
                    // commands back through this object and its shared serial service.
                    returnValue = new DeviceQIA123(new DeviceQIA123Factory(this), serialNumber, modelNumber);
                    break;
                case "QIA124":
                    returnValue = new DeviceQIA124(new DeviceQIA124Factory(this), serialNumber, modelNumber);
                    break;
                // IDC250 is built with the IPM505 factory.
                case "IDC250":
                    // The device class and the factory do not share a model name in this case, so
                    // changing the factory changes how an IDC250 is built.
                    returnValue = new DeviceIDC250(new DeviceIPM505Factory(this), serialNumber, modelNumber);
                    break;
                case "QIA125":
                    returnValue = new DeviceQIA125(new DeviceQIA125Factory(this), serialNumber, modelNumber);
                    break;
                case "QIA128":
                    returnValue = new DeviceQIA128(new DeviceQIA128Factory(this), serialNumber, modelNumber);
                    break;
                // IDC150 and IEM100 are served by the QIA128 class and factory.
                case "IDC150":
                    returnValue = new DeviceQIA128(new DeviceQIA128Factory(this), serialNumber, modelNumber);
                    break;
                case "IEM100":
                    returnValue = new DeviceQIA128(new DeviceQIA128Factory(this), serialNumber, modelNumber);
                    break;
                case "IAA105":
                    returnValue = new DeviceIAA105(new DeviceIAA105Factory(this), serialNumber, modelNumber);
                    break;
                // USB225 is built with the USB220 Gen1 factory.
                case "USB225":
                    // As with IDC250, the device class and its factory differ, so both names must
                    // be kept when this mapping is changed.
                    returnValue = new DeviceUSB225(new DeviceUSB220Gen1Factory(this), serialNumber, modelNumber);
                    break;
                case "QIA131":
                    returnValue = new DeviceQIA131(new DeviceQIA131Factory(this), serialNumber, modelNumber);
                    break;
                case "QIA132":
                    returnValue = new DeviceQIA132(new DeviceQIA132Factory(this), serialNumber, modelNumber);
                    break;
                case "QTA144":
                    returnValue = new DeviceQTA144(new DeviceQTA144Factory(this), serialNumber, modelNumber);
                    break;
                // Fully qualified so that this Gen1 IHH505 factory is the one used.
                case "IHH505":
                    returnValue = new DeviceIHH505(new ALDEVIA.Devices.Factories.Gen1Factories.DeviceIHH505Factory(this), serialNumber, modelNumber);
                    break;
                case "DTS100":
                    returnValue = new DeviceDTS100(new DeviceDTS100Factory(this), serialNumber, modelNumber);
                    break;
            }

            return returnValue;
        }

        /// <summary>
        /// Used when only the model is known. The device is created with an empty serial number.
        /// </summary>
        public override Device CreateDeviceType()
        {
            // Queries the connected instrument. Its model text is matched exactly, so whitespace
            // or padding in the reply would fall through to null.
            string modelNumber = GetDeviceModelNumber();
            return DetermineDeviceType(modelNumber, string.Empty);
        }
        /// <summary>
        /// Any exception from the exchange is swallowed. The result then depends on the response
        /// object left in 'output'.
        /// </summary>
        public override int GetProfileXSamplingRate(int sensorOutputNumber)
        {
            object output = null;
            try
            {
                GetProfileXSamplingRate command = new GetProfileXSamplingRate();
                LoggerDebug("GetProfileXSamplingRate", command);
                // The profile is narrowed to a byte. In the default unchecked context this keeps
                // the low 8 bits, so 257 addresses profile 1. The same narrowing applies to every
                // profile, channel and direction cast in this class.
                command.Profile = (byte)sensorOutputNumber;
                // The port is opened inside the try, so a failure to open is swallowed along with
                // a failure of the exchange.
                commandExecutionService.OpenPort(_systemIndex);
                commandExecutionService.ExecuteCommand(command, out output);
            }
            catch (Exception) { }

            // Converted through the reply's text form, so the response object only needs a
            // ToString that SafeConvertLocalized can read as an int.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public override void SetProfileXSamplingRate(int sensorOutputNumber, int adcConfiguration)
        {
            SetProfileXSamplingRate command = new SetProfileXSamplingRate();
            LoggerDebug("SetProfileXSamplingRate", command);
            command.Profile = (byte)sensorOutputNumber;
            // The generic payload type is inferred from the argument, so this sends an int
            // payload. The ushort overload of SetProfileXEncoderPPR shows the type being forced
            // explicitly.
            command.SetPayloadValue(adcConfiguration);
            
            commandExecutionService.OpenPort(_systemIndex);
            // Written with a 50 ms limit, and the status is not returned.
            commandExecutionService.ExecuteCommandWithTimeout(command, 50);
        }

        /// <summary>
        /// The profile name is exchanged as an int key rather than as text. SetProfileXName writes
        /// the same key.
        /// </summary>
        public int GetProfileXName(int profile)
        {
            GetProfileXProfileName command = new GetProfileXProfileName();
            command.Profile = (byte)profile;
            object output = null;

            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);

            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXName(int profile, int nameKey)
        {
            SetProfileXProfileName command = new SetProfileXProfileName();
            command.Profile = (byte)profile;
            command.SetPayloadValue(nameKey);

            commandExecutionService.OpenPort(_systemIndex);
            // Sent with plain ExecuteCommand, with no explicit time limit, and nothing about the
            // outcome is returned to the caller.
            commandExecutionService.ExecuteCommand(command);
        }

        public override string GetInstrumentSerialNumber()
        {
            GetDeviceSerialNumber command = new GetDeviceSerialNumber();
            object returnValue = null;
            LoggerDebug("GetInstrumentSerialNumber", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            // ToString is applied before conversion, so the caller receives the text form of
            // whatever object the service produced.
            return ConversionUtility.SafeConvertLocalized<string>(returnValue.ToString());
        }

        internal string GetDeviceItemNumber()
        {
            // This internal path uses the GetDeviceItemNumber command type. The explicit interface
            // version further down sends GetDeviceItemNumberCommand, so the two calls are not
            // interchangeable.
            GetDeviceItemNumber command = new GetDeviceItemNumber();
            LoggerDebug("GetDeviceItemNumber", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        /// <summary>
        /// Takes the first two characters of the firmware date, which assumes the month comes
        /// first. This throws if the date is shorter than two characters.
        /// </summary>
        public override string GetFirmwareMonth()
        {
            // The firmware date is read from the device on every call, so this costs one exchange.
            return GetDeviceFirmwareDate().Substring(0, 2);
        }

        public override string GetFirmwareVersion()
        {
            GetDeviceFirmwareVersion command = new GetDeviceFirmwareVersion();
            LoggerDebug("GetFirmwareVersion", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Returned as text. GetFirmwareVersionWithoutPatch returns this same value, and
            // GetFirmwareVersionWithPatch uses its own command.
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        internal override int GetDeviceMaximumNumberOfChannels()
        {
            GetDeviceMaximumNumberOfChannels command = new GetDeviceMaximumNumberOfChannels();
            LoggerDebug("GetDeviceMaximumNumberOfChannels", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The reply is read as an int through its text form. A reply that does not read as an
            // int is left to SafeConvertLocalized to handle.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        internal override int GetDeviceMaximumNumberOfProfiles()
        {
            GetDeviceMaximumNumberOfProfiles command = new GetDeviceMaximumNumberOfProfiles();
            LoggerDebug("GetDeviceMaximumNumberOfProfiles", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Fetched fresh from the device each time, with nothing cached here, so repeated calls
            // cost one exchange each.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public int GetDeviceChannelState(int channelNumber)
        {
            GetDeviceChannelState command = new GetDeviceChannelState();
            LoggerDebug("GetDeviceChannelState", command);
            // The channel number goes into the command's Profile field, not a Channel field, and
            // it is narrowed to a byte.
            command.Profile = (byte)channelNumber;
            object sensorOutputState = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out sensorOutputState);
            // The state is returned as the raw int the device reports. The setter
            // SetDeviceChannelState sends an int state back.
            return ConversionUtility.SafeConvertLocalized<int>(sensorOutputState.ToString());
        }

        /// <summary>
        /// The command carries only the state byte, with no channel argument, so the state is the
        /// device's.
        /// </summary>
        public void SetDeviceChannelState(int channelNumber, int state)
        {
            SetDeviceChannelState command = new SetDeviceChannelState();
            LoggerDebug("SetDeviceChannelState", command);
            command.SetPayloadValue(state);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The shunt switch is addressed by profile, and the 50 ms write status is returned.
        /// </summary>
        public SetCommandResult SetDeviceChannelShuntSwitch(int profileNumber, int shuntSwitchValue)
        {
            // The profile is set in the initializer. This overload addresses the switch by
            // profile, while GetDeviceChannelShuntSwitch(int) addresses it by Channel.
            SetDeviceChannelShuntSwitch command = new SetDeviceChannelShuntSwitch() { Profile = (byte)profileNumber };
            LoggerDebug("SetDeviceChannelShuntSwitch", command);
            command.SetPayloadValue(shuntSwitchValue);
            commandExecutionService.OpenPort(_systemIndex);
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);

            // Only OK maps to success. A rejected or timed-out write both come back as Fail, with
            // no further detail.
            return ParseStatusCode(commandSuccess);
        }

        /// <summary>
        /// Takes the last two characters as the year. A date shorter than two characters throws.
        /// </summary>
        public override string GetFirmwareYear()
        {
            string deviceFirmwareDate = GetDeviceFirmwareDate();
            // For a date text of length 8, Substring(6) returns characters 6 and 7.
            return deviceFirmwareDate.Substring(deviceFirmwareDate.Length - 2);
        }

        internal int GetDeviceChannelShuntSwitch(int channelNumber)
        {
            GetDeviceChannelShuntSwitch command = new GetDeviceChannelShuntSwitch();
            LoggerDebug("GetDeviceChannelShuntSwitch", command);
            // Unlike the setter, which addresses the switch by profile, this read fills the
            // command's Channel field.
            command.Channel = (byte)channelNumber;
            object isActivated = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out isActivated);
            return ConversionUtility.SafeConvertLocalized<int>(isActivated.ToString());
        }

        public override string GetHardwareVersion()
        {
            GetDeviceHardwareVersion command = new GetDeviceHardwareVersion();
            LoggerDebug("GetHardwareVersion", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // GetDeviceHardwareVersion returns this same value under another name.
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        public string GetDeviceHardwareVersion()
        {
            return GetHardwareVersion();
        }

        /// <summary>
        /// The device point count is queried first to find the table slot (see
        /// DetermineTrueLoadingPointNumber). A wrong count on the device places the point in the
        /// wrong slot.
        /// </summary>
        internal SetCommandResult SetLoadingPoint(int profileNumber, LoadingPoint lp)
        {
            // The point count is read from the device on every call, so writing a set of points
            // costs one extra exchange per point. SetDigitalCalibrationPoint takes the count from
            // the caller instead.
            int loadingPointNumber = DetermineTrueLoadingPointNumber(lp.PointIndex, lp.Direction, GetNumberOfLoadingPoints(profileNumber));
            // Both commands address the same profile and slot, so the ADC value and its load stay
            // paired in the shared table. A slot above 255 would wrap when narrowed to a byte.
            SetProfileXAnalogToDigitalCalibrationValueAtPointX command = new SetProfileXAnalogToDigitalCalibrationValueAtPointX() { Profile = (byte)profileNumber, Point = (byte)loadingPointNumber };
            SetProfileXPhysicallyAppliedLoadAtPointX loadCommand = new SetProfileXPhysicallyAppliedLoadAtPointX() { Profile = (byte)profileNumber, Point = (byte)loadingPointNumber };
            LoggerDebug("SetLoadingPoint", command);
            // The ADC value and the load each set their own payload type through inference from
            // the LoadingPoint fields.
            command.SetPayloadValue(lp.ADCValue);
            loadCommand.SetPayloadValue(lp.Load);
            // One open serves both writes that follow.
            commandExecutionService.OpenPort(_systemIndex);
            // Both writes are always attempted, even when the first one fails. The result is Fail
            // if either did not return OK.
            var setValueSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
            var setLoadValueSuccess = commandExecutionService.ExecuteCommandWithTimeout(loadCommand, timeout: 50);
            if (setValueSuccess != StatusCode.OK || setLoadValueSuccess != StatusCode.OK)
                return SetCommandResult.Fail;
            else
                return SetCommandResult.OK;
        }
        /// <summary>
        /// Calibration points for both directions share one table on the device. Clockwise points
        /// keep their index, and the other direction is placed after all clockwise points. For
        /// example, with 5 points, index 2 counter-clockwise becomes slot 7.
        /// </summary>
        private int DetermineTrueLoadingPointNumber(int relativePointIndex, CalibrationDirections direction, int numberOfLoadingPoints)
        {
            if (direction == CalibrationDirections.Positive)
                return relativePointIndex;
            else
                return relativePointIndex + numberOfLoadingPoints;
        }

        /// <summary>
        /// The DAC table overlaps the two directions by one slot, so the other direction starts at
        /// count - 1. For example, with 5 points, index 2 counter-clockwise becomes slot 6, not 7
        /// as in the ADC table. The two mappings must not be swapped.
        /// </summary>
        private int DetermineTrueDACLoadingPointNumber(int relativePointIndex, CalibrationDirections direction, int numberOfLoadingPoints)
        {
            if (direction == CalibrationDirections.Positive)
                return relativePointIndex;
            else
                return relativePointIndex + (numberOfLoadingPoints - 1);
        }


        public int GetNumberOfLoadingPoints(int profileNumber)
        {
            // Sends the same command type as GetProfileXNumberOfLoadingPoints. This is the one
            // SetLoadingPoint and GetLoadingPoint use to place points.
            GetProfileXNumberOfLoadingPoints command = new GetProfileXNumberOfLoadingPoints() { Profile = (byte)profileNumber };
            LoggerDebug("GetNumberOfLoadingPoints", command);
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            // The count returned here feeds directly into DetermineTrueLoadingPointNumber, so any
            // value the device reports shifts where non-positive points are read and written.
            return ConversionUtility.SafeConvertLocalized<int>(returnValue.ToString());
        }

        public string GetProfileXSensorType(int profileNumber)
        {
            GetProfileXSensorType command = new GetProfileXSensorType() { Profile = (byte)profileNumber };
            LoggerDebug("GetProfileXSensorType", command);
            object sensorType = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out sensorType);
            // The sensor type comes back as text, not as an enum or key.
            return ConversionUtility.SafeConvertLocalized<string>(sensorType.ToString());
        }

        public override uint GetProfileXSensorSerialNumber(int profileNumber)
        {
            GetProfileXSensorSerialNumber command = new GetProfileXSensorSerialNumber() { Profile = (byte)profileNumber };
            LoggerDebug("GetProfileXSensorSerialNumber", command);
            object sensorSerialNo = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out sensorSerialNo);
            // The serial is read as a uint from the reply's text. SetProfileXSensorSerialNumber
            // writes it back as a uint payload.
            return ConversionUtility.SafeConvertLocalized<uint>(sensorSerialNo.ToString());
        }

        public override uint NormalDataRequest(int profileNumber)
        {
            GetNormalDataRequest command = new GetNormalDataRequest();
            LoggerDebug("NormalDataRequest", command);
            object output = null;
            command.Profile = (byte)profileNumber;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The reading is returned as an unsigned count. GetChannelConversionReading passes the
            // channel number into this profile argument.
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        /// <summary>
        /// The channel's raw ADC conversion, as the normal data request returns it.
        /// </summary>
        public uint GetChannelConversionReading(int channelNumber)
        {
            return NormalDataRequest(channelNumber);
        }

        public override void OpenPort()
        {
            // Most methods call the service's OpenPort themselves, once per command, so opening an
            // already open port is the normal pattern in this class.
            commandExecutionService.OpenPort(_systemIndex);
        }

        /// <summary>
        /// The point count also drives the slot mapping for the other direction, so changing it
        /// moves where those points are read and written.
        /// </summary>
        public SetCommandResult SetNumberOfLoadingPoints(int sensorOutputNumber, int numberOfLoadingPoints)
        {
            SetProfileXNumberOfLoadingPoints command = new SetProfileXNumberOfLoadingPoints() { Profile = (byte)sensorOutputNumber };
            LoggerDebug("SetNumberOfLoadingPoints", command);
            command.SetPayloadValue(numberOfLoadingPoints);
            commandExecutionService.OpenPort(_systemIndex);
            // Uses the same 50 ms limit as the other calibration writes.
            // SetProfileXNumberOfLoadingPoints further down sends this command too but drops the
            // status.
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);

            return ParseStatusCode(commandSuccess);
        }

        public override bool SlaveActivityInquiry()
        {
            SlaveActivityInquiry command = new SlaveActivityInquiry();
            LoggerDebug("SlaveActivityInquiry", command);
            commandExecutionService.OpenPort(_systemIndex);
            object output = null;
            commandExecutionService.ExecuteCommand(command, out output);
            // Parsed as a bool from the reply's text, so the result depends on which text forms
            // SafeConvertLocalized accepts as true.
            return ConversionUtility.SafeConvertLocalized<bool>(output.ToString());
        }

        public bool TestSlaveActivityInquiry()
        {
            // Returns SlaveActivityInquiry unchanged.
            return SlaveActivityInquiry();
        }


        internal uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            // Profile and direction are passed to the command's constructor. The public int
            // overload further down sets them as properties after construction instead.
            GetProfileXDirectionXOffset command = new GetProfileXDirectionXOffset((byte)profileNumber, (byte)direction);
            LoggerDebug("GetProfileXDirectionXOffset", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The offset is returned as a uint. The matching setter writes a uint payload, so a
            // value read here can be written back unchanged.
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        /// <summary>
        /// The direction is passed as a byte. Clockwise and the other direction address separate
        /// offsets.
        /// </summary>
        internal SetCommandResult SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offsetValue)
        {
            SetProfileXDirectionXOffset command = new SetProfileXDirectionXOffset((byte)profileNumber, (byte)direction);
            LoggerDebug("SetProfileXDirectionXOffset", command);
            command.SetPayloadValue(offsetValue);
            commandExecutionService.OpenPort(_systemIndex);
            // Its status maps through ParseStatusCode, so only OK counts as success.
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);

            return ParseStatusCode(commandSuccess);
        }

        internal uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            // This takes the same constructor form as the offset getter above. The public int
            // overload of this method sends the same command.
            GetProfileXDirectionXSpan command = new GetProfileXDirectionXSpan((byte)profileNumber, (byte)direction);
            LoggerDebug("GetProfileXDirectionXSpan", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        internal SetCommandResult SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint spanValue)
        {
            // Unlike the getter's constructor arguments, the fields are filled through an object
            // initializer. Both forms set Profile and Direction.
            SetProfileXDirectionXSpan command = new SetProfileXDirectionXSpan() { Profile = (byte)profileNumber, Direction = (byte)direction };
            LoggerDebug("SetProfileXDirectionXSpan", command);
            command.SetPayloadValue(spanValue);
            commandExecutionService.OpenPort(_systemIndex);
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
            return ParseStatusCode(commandSuccess);
        }

        public SetCommandResult SetDeviceSerialNumber(uint serialNumber)
        {
            SetDeviceSerialNumber command = new SetDeviceSerialNumber();
            LoggerDebug("SetDeviceSerialNumber", command);
            // The serial is sent as a uint payload, so the whole 32-bit range can be written.
            command.SetPayloadValue(serialNumber);
            commandExecutionService.OpenPort(_systemIndex);
            // The serial number write is given 100 ms, twice the usual limit.
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 100);
            return ParseStatusCode(commandSuccess);
        }

        public void SetInstrumentSerialNumber(uint value)
        {
            // Forwards to SetDeviceSerialNumber and drops its SetCommandResult, so a failed write
            // is not visible here.
            SetDeviceSerialNumber(value);
        }

        /// <summary>
        /// Only StatusCode.OK counts as success, and every other code maps to Fail.
        /// </summary>
        private SetCommandResult ParseStatusCode(StatusCode commandSuccess)
        {
            if (commandSuccess != StatusCode.OK)
                return SetCommandResult.Fail;
            else
                return SetCommandResult.OK;
        }

        /// <summary>
        /// A serial that does not parse as an unsigned 32-bit number is ignored without a write or
        /// an error. For example, "-5" or "4294967296" send nothing.
        /// </summary>
        public override void SetInstrumentSerialNumber(string serialNumber)
        {
            // The default integer style accepts surrounding whitespace, so " 42 " writes 42. Any
            // text that fails to parse leaves the device unchanged.
            if (uint.TryParse(serialNumber, out uint result))
                SetDeviceSerialNumber(result);
        }

        /// <summary>
        /// The returned point keeps the relative index and direction, not the table slot. It can be
        /// passed back to SetLoadingPoint unchanged.
        /// </summary>
        public LoadingPoint GetLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction)
        {
            // The relative index becomes a table slot through the ADC mapping. With 5 points,
            // index 0 clockwise reads slot 0, and index 0 in the other direction reads slot 5.
            int point = DetermineTrueLoadingPointNumber(calibrationPoint, direction, GetNumberOfLoadingPoints(profileNumber));

            LoadingPoint returnPoint = new LoadingPoint() { PointIndex = calibrationPoint, Direction = direction };
            GetProfileXPhysicallyAppliedLoadAtPointX physicalLoadCommand = new GetProfileXPhysicallyAppliedLoadAtPointX() { Profile = (byte)profileNumber, Point = (byte)point };
            GetProfileXAnalogToDigitalCalibrationValueAtPointX bitcountCommand = new GetProfileXAnalogToDigitalCalibrationValueAtPointX() { Profile = (byte)profileNumber, Point = (byte)point };
            object returnLoad = null;
            object returnADCValue = null;
            // One open serves both reads. The load is read before the ADC value.
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(physicalLoadCommand, out returnLoad);
            commandExecutionService.ExecuteCommand(bitcountCommand, out returnADCValue);

            // The load is parsed as a float and the ADC value as a uint, each from the text form
            // of its own reply.
            returnPoint.Load = ConversionUtility.SafeConvertLocalized<float>(returnLoad.ToString());
            returnPoint.ADCValue = ConversionUtility.SafeConvertLocalized<uint>(returnADCValue.ToString());
            return returnPoint;
        }

        /// <summary>
        /// The response is converted through its text form, unlike ReadEEPROMAddress, which returns
        /// the raw array.
        /// </summary>
        internal byte[] GetEEPROMAddress(int address, int payloadSize)
        {
            GetEEPROMAddress command = new GetEEPROMAddress();
            LoggerDebug("GetEEPROMAddress", command);
            command.MemoryAddress = address;
            // The requested byte count is set as the command's payload size before sending.
            command.SetPayloadSize(payloadSize);
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
           commandExecutionService.ExecuteCommand(command, out value);
            return ConversionUtility.SafeConvertLocalized<byte[]>(value.ToString());
        }

        public string GetDeviceFirmwareDate()
        {
            GetDeviceFirmwareDate command = new GetDeviceFirmwareDate();
            LoggerDebug("GetDeviceFirmwareDate", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // GetFirmwareMonth and GetFirmwareYear both slice this text, so its layout decides
            // what they return.
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        public string GetProfileXCalibrationDate(int profile)
        {
            // Returns the raw date text. GetProfileXCalibrationDateAndTime sends the same command
            // but parses the text and maps unset or malformed values to DateTime.MinValue.
            GetProfileXCalibrationDateAndTime dateCommand = new GetProfileXCalibrationDateAndTime();
            dateCommand.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(dateCommand, out output);
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        public int GetSystemPowerSaveState()
        {
            GetSystemPowerSaveState command = new GetSystemPowerSaveState();
            LoggerDebug("GetSystemPowerSaveState", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The power save state is returned as the int the device reports.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetSystemPowerSaveState(int saveState)
        {
            SetSystemPowerSaveState command = new SetSystemPowerSaveState();
            LoggerDebug("SetSystemPowerSaveState", command);
            // Here the port is opened before the payload is set, unlike most setters. The order
            // does not matter because nothing is sent until ExecuteCommand.
            commandExecutionService.OpenPort(_systemIndex);
            command.SetPayloadValue(saveState);
            commandExecutionService.ExecuteCommand(command);
        }

        internal override string GetDeviceModelNumber()
        {
            GetDeviceModelNumber command = new GetDeviceModelNumber();
            object output = null;
            LoggerDebug("GetDeviceModelNumber", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Returned as output.ToString() with no SafeConvertLocalized step. DetermineDeviceType
            // matches this text exactly against its model cases.
            return output.ToString();
        }

        internal SetCommandResult SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure)
        {
            SetProfileXUnitOfMeasure command = new SetProfileXUnitOfMeasure();
            LoggerDebug("SetProfileXUnitOfMeasure", command);
            command.Profile = (byte)profileNumber;
            // The enum is sent as its int value. The public overload SetProfileXUnitOfMeasure(int
            // value, int profile) takes its arguments in the reverse order and returns nothing.
            command.SetPayloadValue((int)unitOfMeasure);
            commandExecutionService.OpenPort(_systemIndex);
            StatusCode commandSuccess = commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
            return ParseStatusCode(commandSuccess);
        }

        internal int GetProfileXUnitOfMeasure(int profileNumber)
        {
            GetProfileXUnitOfMeasure command = new GetProfileXUnitOfMeasure();
            LoggerDebug("GetProfileXUnitOfMeasure", command);
            command.Profile = (byte)profileNumber;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // This internal overload logs the command. The explicit interface version sends the
            // same command type without logging.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        internal uint GetDeviceChannelExcitationCurrent(int channelNumber)
        {
            GetDeviceChannelExcitationCurrent command = new GetDeviceChannelExcitationCurrent();
            LoggerDebug("GetDeviceChannelExcitationCurrent", command);
            // Channel is assigned as an int here, without the byte cast used by the channel reads
            // above.
            command.Channel = channelNumber;
            object result = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out result);
            // Returned as a uint count. GetDeviceChannelExcitationCurrentADC widens it to a
            // double.
            return ConversionUtility.SafeConvertLocalized<uint>(result.ToString());
        }

        /// <summary>
        /// The excitation current reading is the raw ADC count, here as a double.
        /// </summary>
        public double GetDeviceChannelExcitationCurrentADC(int channelNumber)
        {
            return GetDeviceChannelExcitationCurrent(channelNumber);
        }

        public int GetProfileXNumberOfLoadingPoints(int profile)
        {
            GetProfileXNumberOfLoadingPoints command = new GetProfileXNumberOfLoadingPoints();
            LoggerDebug("GetProfileXNumberOfLoadingPoints", command);
            // Sends the same command as GetNumberOfLoadingPoints, so both return the count that
            // drives slot placement.
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXFilterMode(int profile, int value)
        {
            SetProfileXFilterMode command = new SetProfileXFilterMode();
            LoggerDebug("SetProfileXFilterMode", command);
            command.Profile = (byte)profile;
            // The mode value is sent as an int payload, and the write's status is dropped.
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXFilterMode(int profile)
        {
            GetProfileXFilterMode command = new GetProfileXFilterMode();
            LoggerDebug("GetProfileXFilterMode", command);
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The filter mode is returned as the int key the device stores.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXCurrentInput(int profile, int key)
        {
            SetProfileXCurrentInput command = new SetProfileXCurrentInput();
            command.Profile = (byte)profile;
            // The input key is written with a 50 ms limit, and its status is not returned.
            command.SetPayloadValue(key);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXCurrentInput(int profile)
        {
            GetProfileXCurrentInput command = new GetProfileXCurrentInput();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Returned as the int key, the counterpart of SetProfileXCurrentInput.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXDirectionXGain(int profile, int direction, uint val)
        {
            SetProfileXDirectionXGain command = new SetProfileXDirectionXGain();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            // The gain is sent as a uint payload, and the direction is a plain int narrowed to a
            // byte.
            command.SetPayloadValue(val);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public uint GetProfileXDirectionXGain(int profile, int direction)
        {
            GetProfileXDirectionXGain command = new GetProfileXDirectionXGain();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Read as a uint, the same width the setter writes.
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public uint GetProfileXDirectionXGainRev0(int profile, int direction)
        {
            // Rev0 reads and writes go through their own command types. They use the same profile
            // and direction fields as the plain gain methods.
            GetProfileXDirectionXGainRev0 command = new GetProfileXDirectionXGainRev0();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public void SetProfileXDirectionXGainRev0(int profile, int direction, uint gain)
        {
            SetProfileXDirectionXGainRev0 command = new SetProfileXDirectionXGainRev0();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            // Sent as a uint payload under the Rev0 command type, so a value read by
            // GetProfileXDirectionXGainRev0 can be written back unchanged.
            command.SetPayloadValue(gain);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public void SetDACOutputState(int value)
        {
            // A device-wide state, so no profile or channel is set on the command.
            SetDeviceDACOutputState command = new SetDeviceDACOutputState();
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetDACOutputState()
        {
            GetDeviceDACOutputState command = new GetDeviceDACOutputState();
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            // Like the setter, this read sets no profile or channel.
            commandExecutionService.ExecuteCommand(command, out returnValue);
            return ConversionUtility.SafeConvertLocalized<int>(returnValue.ToString());
        }

        public void SetProfileXProfileNumber(int profile, int value)
        {
            SetProfileXProfileNumber command = new SetProfileXProfileNumber();
            // Writes a profile number into the given profile slot. GetProfileXProfileNumber reads
            // the same field.
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXDACOutputRange(int profile)
        {
            GetProfileXDACOutputRange command = new GetProfileXDACOutputRange();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);

            // Returned as the int key the device stores. SetProfileXDACOutputRange writes that
            // key.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXAveragingState(int profile, int value)
        {
            SetProfileXAveragingState command = new SetProfileXAveragingState();
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // Sent with plain ExecuteCommand and no explicit limit, unlike the neighbouring
            // setters that use 50 ms.
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetProfileXAveragingState(int profile)
        {
            GetProfileXAveragingState command = new GetProfileXAveragingState();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The boxed reply is passed straight to SafeConvertLocalized instead of its ToString,
            // unlike most reads here.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetProfileXDACOutputRange(int profile, int key)
        {
            // The command type is SetProfileDACOutputRange, without the X that the getter's type
            // carries.
            SetProfileDACOutputRange command = new SetProfileDACOutputRange();
            command.Profile = (byte)profile;
            command.SetPayloadValue(key);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public void SetProfileXAveragingWeight(int profile, int value)
        {
            SetProfileXAveragingWeight command = new SetProfileXAveragingWeight();
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // Like the averaging state, this is sent with plain ExecuteCommand and returns
            // nothing.
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetProfileXAveragingWeight(int profile)
        {
            GetProfileXAveragingWeight command = new GetProfileXAveragingWeight();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        /// <summary>
        /// The IO number goes into custom argument slot 0 rather than the profile field.
        /// </summary>
        public int GDDIF(int ioNumber)
        {
            GetDeviceDiscreteIOFunction command = new GetDeviceDiscreteIOFunction();
            command.SetCustomArguementData(0, (byte)ioNumber);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The function key is converted from the boxed reply directly.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SDDIF(int ioNumber, int keyToSet)
        {
            SetDeviceDiscreteIOFunction command = new SetDeviceDiscreteIOFunction();
            LoggerDebug(" SetDeviceDiscreteIOFunction", command);
            // Uses the same argument slot 0 as GDDIF, so a read and a write with the same ioNumber
            // address the same IO.
            command.SetCustomArguementData(0, (byte)ioNumber);
            command.SetPayloadValue(keyToSet);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXOffsetOutputRange(int currentProfile)
        {
            GetProfileXOffsetOutputRange command = new GetProfileXOffsetOutputRange();
            command.Profile = (byte)currentProfile;
            LoggerDebug(" GetProfileXOffsetOutputRange", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The range is returned as the int key the device stores.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXOffsetOutputRange(int currentProfile, int value)
        {
            SetProfileXOffsetOutputRange command = new SetProfileXOffsetOutputRange();
            command.Profile = (byte)currentProfile;
            // The payload is set before logging here. Because LoggerDebug is empty, the order has
            // no effect.
            command.SetPayloadValue(value);
            LoggerDebug(" SetProfileXOffsetOutputRange", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The alarm number goes into custom argument slot 1. Threshold commands also use slot 2
        /// for the threshold number.
        /// </summary>
        public int GetProfileXAlarmXState(int profile, int alarmNumber)
        {
            GetProfileXAlarmXState command = new GetProfileXAlarmXState();
            command.Profile = (byte)profile;
            // The profile stays in the Profile field, and the alarm number is narrowed to a byte
            // in slot 1.
            command.SetCustomArguementData(1, (byte)alarmNumber);
            object output = null;
            LoggerDebug(" GetProfileXAlarmXState", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        /// <summary>
        /// Reads the TEDS laser block with a single attempt instead of the usual three, so a
        /// missing chip does not cost three timeouts.
        /// </summary>
        internal byte[] GetTEDSLaser()
        {
            GetTEDSLaser command = new GetTEDSLaser();
            object returnValue = null;
            commandExecutionService.ExecutionRetriesOnFail = 1;
            // Sent without opening the port first. The positional false is the flag
            // GetDataLoggingPreamble names canFail.
            commandExecutionService.ExecuteCommandWithTimeout(command, out returnValue, timeout: 50, false);
            // The retry count is shared by every command on this service and must go back to 3
            // after each one-off change.
            commandExecutionService.ExecutionRetriesOnFail = 3;
            var valueToReturn = returnValue as byte[];
            // An all-zero block is treated as no data, and null is returned. A model number query
            // is sent with one attempt and its result ignored.
            if (valueToReturn.All(x => x == 0))
            {
                GetDeviceModelNumber tryCommand = new GetDeviceModelNumber();
                commandExecutionService.ExecutionRetriesOnFail = 1;
                commandExecutionService.ExecuteCommandWithTimeout(tryCommand, timeout: 50, false);
                commandExecutionService.ExecutionRetriesOnFail = 3;
                valueToReturn = null;
            }
            // Either the block as read, or null when every byte was zero.
            return valueToReturn;
        }

        public int GetProfileXAlarmXLimit(int profile, int alarmNumber)
        {
            GetProfileXAlarmXLimit command = new GetProfileXAlarmXLimit();
            command.Profile = (byte)profile;
            // Slot 1 carries the alarm number, matching SetProfileXAlarmXLimit, so the pair
            // addresses the same limit.
            command.SetCustomArguementData(1, (byte)alarmNumber);
            object output = null;
            LoggerDebug(" GetProfileXAlarmXLimit", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public uint GetProfileXAlarmXThreshold(int profile, int alarmNumber, int thresholdNumber)
        {
            GetProfileXAlarmXThreshold command = new GetProfileXAlarmXThreshold();
            command.Profile = (byte)profile;
            command.SetCustomArguementData(1, (byte)alarmNumber);
            // Alarm goes in slot 1 and threshold in slot 2, matching SetProfileXAlarmXThreshold,
            // so the same pair addresses the same threshold.
            command.SetCustomArguementData(2, (byte)thresholdNumber);
            object output = null;
            LoggerDebug(" GetProfileXAlarmXThreshold", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public void SetProfileXAlarmXState(int profile, int alarmNumber, int state)
        {
            SetProfileXAlarmXState command = new SetProfileXAlarmXState();
            command.Profile = (byte)profile;
            command.SetCustomArguementData(1, (byte)alarmNumber);
            // The state is an int payload, written with a 50 ms limit and no returned status.
            command.SetPayloadValue(state);
            LoggerDebug(" SetProfileXAlarmXState", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXSpanOutputRange(int currentProfile)
        {
            GetProfileXSpanOutputRange command = new GetProfileXSpanOutputRange();
            command.Profile = (byte)currentProfile;
            LoggerDebug(" GetProfileXSpanOutputRange", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXSpanOutputRange(int currentProfile, int value)
        {
            SetProfileXSpanOutputRange command = new SetProfileXSpanOutputRange();
            command.Profile = (byte)currentProfile;
            // The span range key is an int payload, the counterpart of GetProfileXSpanOutputRange.
            command.SetPayloadValue(value);
            LoggerDebug(" SetProfileXSpanOutputRange", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public void SetProfileXAlarmXLimit(int profile, int alarmNumber, int limit)
        {
            SetProfileXAlarmXLimit command = new SetProfileXAlarmXLimit();
            command.Profile = (byte)profile;
            command.SetCustomArguementData(1, (byte)alarmNumber);
            // The limit is sent as an int, while GetProfileXAlarmXLimit also reads it as an int.
            command.SetPayloadValue(limit);
            LoggerDebug(" SetProfileXAlarmXLimit", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The threshold value comes before the threshold number here, while the getter takes the
        /// number as its last argument.
        /// </summary>
        public void SetProfileXAlarmXThreshold(int profile, int alarmNumber, uint threshold, int thresholdNumber)
        {
            SetProfileXAlarmXThreshold command = new SetProfileXAlarmXThreshold();
            command.Profile = (byte)profile;
            command.SetCustomArguementData(1, (byte)alarmNumber);
            command.SetCustomArguementData(2, (byte)thresholdNumber);
            // The threshold is a uint payload, the same width GetProfileXAlarmXThreshold returns.
            command.SetPayloadValue(threshold);
            LoggerDebug(" SetProfileXAlarmXThreshold", command);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Explicit interface version, which uses a different command type than the internal
        /// GetDeviceItemNumber.
        /// </summary>
        string IFirmwareVersion2CommunicationInterface.GetDeviceItemNumber()
        {
            GetDeviceItemNumberCommand command = new GetDeviceItemNumberCommand();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        public string GetFirmwareVersionWithPatch()
        {
            GetFirmwareVersionWithPatch command = new GetFirmwareVersionWithPatch();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The patched version text comes from its own command, not from GetFirmwareVersion.
            return ConversionUtility.SafeConvertLocalized<string>(output.ToString());
        }

        /// <summary>
        /// Same as GetFirmwareVersion. The name pairs it with GetFirmwareVersionWithPatch.
        /// </summary>
        public string GetFirmwareVersionWithoutPatch()
        {
            return GetFirmwareVersion();
        }

        public uint GetProfileXDirectionXSpan(int currentProfile, int direction)
        {
            // Same command and constructor as the internal overload that takes
            // CalibrationDirections. Here the direction is a plain int narrowed to a byte.
            GetProfileXDirectionXSpan command = new GetProfileXDirectionXSpan((byte)currentProfile, (byte)direction);
            LoggerDebug("GetProfileXDirectionXSpan", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public uint GetProfileXDirectionXOffset(int currentProfile, int direction)
        {
            // Built with the parameterless constructor and filled afterwards. The internal
            // overload passes profile and direction to the constructor instead.
            GetProfileXDirectionXOffset command = new GetProfileXDirectionXOffset();
            LoggerDebug("GetProfileXDirectionXOffset", command);
            command.Profile = (byte)currentProfile;
            command.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public int GetProfileXLinearizationState(int profile)
        {
            GetProfileXLinearizationState command = new GetProfileXLinearizationState();
            LoggerDebug("GetProfileXLinearizationState", command);
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The state is converted from the boxed reply directly. SetProfileXLinearizationState
            // writes 1 or 0 through StartLinearization and StopLinearization.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public double GetBoardTemperatureReading()
        {
            GetBoardTemperatureReading command = new GetBoardTemperatureReading();
            LoggerDebug("GetBoardTemperatureReading", command);
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Converted to a double through the reply's text.
            return ConversionUtility.SafeConvertLocalized<double>(output.ToString());
        }

        public void SetProfileXDirectionXSpan(int currentProfile,int direction, uint value)
        {
            SetProfileXDirectionXSpan command = new SetProfileXDirectionXSpan();
            LoggerDebug(" SetProfileXDirectionXSpan", command);
            command.Profile = (byte)currentProfile;
            command.Direction = (byte)direction;
            // The value is written with a 50 ms limit, and unlike the internal span setter, its
            // status is dropped.
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The caller supplies the point count, which saves the round trip GetLoadingPoint makes.
        /// The count must match the device's or the wrong slot is read.
        /// </summary>
        public LoadingPoint GetDigitalCalibrationPoint(int profile, int loadingPoint, int direction, int numberOfLoadingPoints)
        {
            LoadingPoint pointValues = new LoadingPoint();
            GetProfileXPhysicallyAppliedLoadAtPointX getLoadCommand = new GetProfileXPhysicallyAppliedLoadAtPointX();
            GetProfileXAnalogToDigitalCalibrationValueAtPointX getADCValue = new GetProfileXAnalogToDigitalCalibrationValueAtPointX();
            LoggerDebug("GetProfileXPhysicallyAppliedLoadAtPointX", getLoadCommand);
            LoggerDebug("GetProfileXAnalogToDigitalCalibrationValueAtPointX ", getADCValue);
            // The int direction is cast to the enum without a check. Any value other than Positive
            // goes to the else branch of the mapping and is placed after the clockwise points.
            int trueLoadingPointNumber = DetermineTrueLoadingPointNumber(loadingPoint, (CalibrationDirections)direction, numberOfLoadingPoints);
            getLoadCommand.Profile = (byte)profile;
            getLoadCommand.Point = (byte)trueLoadingPointNumber;
            getADCValue.Profile = (byte)profile;
            getADCValue.Point = (byte)trueLoadingPointNumber;
            object returnLoadValue = null;
            object returnBitCount = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(getLoadCommand, out returnLoadValue);
            commandExecutionService.ExecuteCommand(getADCValue, out returnBitCount);
            pointValues.ADCValue = ConversionUtility.SafeConvertLocalized<uint>( returnBitCount.ToString());
            // The load is converted from the boxed reply directly, while the ADC value above goes
            // through its text form.
            pointValues.Load = ConversionUtility.SafeConvertLocalized<float>(returnLoadValue);
            // The point keeps the caller's relative index and direction, not the slot it was read
            // from.
            pointValues.PointIndex = loadingPoint;
            pointValues.Direction = (CalibrationDirections)direction;
            return pointValues;
        }

        /// <summary>
        /// Returns null rather than throwing when the response is not a byte array.
        /// </summary>
        public byte[] ReadEEPROMAddress(int offset, int readLength)
        {
            GetEEPROMAddress command = new GetEEPROMAddress();
            // The read length is set before the address. Both are set before anything is sent.
            command.SetPayloadSize(readLength);
            command.MemoryAddress = offset;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return output as byte[];
        }

        /// <summary>
        /// The load is written before the ADC value, each with a 50 ms limit. Neither status is
        /// checked, so a failed half leaves the point partly updated.
        /// </summary>
        public void SetDigitalCalibrationPoint(LoadingPoint pointValues, int numberOfLoadingPoints, int profile)
        {
            // The caller's count is used as given. With 5 points, a point with index 1 in the
            // non-positive direction is written to slot 6.
            int trueLoadPointNumber = DetermineTrueLoadingPointNumber(pointValues.PointIndex, pointValues.Direction, numberOfLoadingPoints);
            SetProfileXPhysicallyAppliedLoadAtPointX setLoadCommand = new SetProfileXPhysicallyAppliedLoadAtPointX();
            LoggerDebug("SetProfileXPhysicallyAppliedLoadAtPointX ", setLoadCommand);
            setLoadCommand.Profile = (byte)profile;
            setLoadCommand.Point = (byte)trueLoadPointNumber;
            setLoadCommand.SetPayloadValue(pointValues.Load);
            commandExecutionService.OpenPort(_systemIndex);
            // The load goes first. If this write fails, the ADC write below is still sent.
            commandExecutionService.ExecuteCommandWithTimeout(setLoadCommand, timeout: 50);
            SetProfileXAnalogToDigitalCalibrationValueAtPointX setDigitalCalibrationPoint = new SetProfileXAnalogToDigitalCalibrationValueAtPointX();
            LoggerDebug(" SetProfileXAnalogToDigitalCalibrationValueAtPointX", setDigitalCalibrationPoint);
            setDigitalCalibrationPoint.Point = (byte)trueLoadPointNumber;
            setDigitalCalibrationPoint.Profile = (byte)profile;
            setDigitalCalibrationPoint.SetPayloadValue(pointValues.ADCValue);
            // The port is opened again before the second write, as for every command here.
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(setDigitalCalibrationPoint, timeout: 50);
        }

        /// <summary>
        /// Writes only the ADC value of one point, leaving its load. Clockwise is the positive
        /// direction, whose points keep their index; the others follow all clockwise points.
        /// </summary>
        public void UpdateDigitalCalibrationPointADCValue(int pointIndex, uint ADCValue, bool isClockwise, int numberOfLoadingPoints, int profile)
        {
            // false selects Negative. Every non-positive direction uses the same placement.
            CalibrationDirections direction = isClockwise ? CalibrationDirections.Positive : CalibrationDirections.Negative;
            SetProfileXAnalogToDigitalCalibrationValueAtPointX command = new SetProfileXAnalogToDigitalCalibrationValueAtPointX();
            LoggerDebug("SetProfileXAnalogToDigitalCalibrationValueAtPointX", command);
            command.Profile = (byte)profile;
            // With 4 points, pointIndex 1 with isClockwise false lands in slot 5.
            command.Point = (byte)DetermineTrueLoadingPointNumber(pointIndex, direction, numberOfLoadingPoints);
            command.SetPayloadValue(ADCValue);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Writes only the load of one point, leaving its ADC value; the point is placed as in
        /// UpdateDigitalCalibrationPointADCValue.
        /// </summary>
        public void UpdateDigitalCalibrationLoadValue(int pointIndex, float loadValue, bool isClockwise, int numberOfLoadingPoints, int profile)
        {
            CalibrationDirections direction = isClockwise ? CalibrationDirections.Positive : CalibrationDirections.Negative;
            SetProfileXPhysicallyAppliedLoadAtPointX command = new SetProfileXPhysicallyAppliedLoadAtPointX();
            LoggerDebug("SetProfileXPhysicallyAppliedLoadAtPointX", command);
            command.Profile = (byte)profile;
            // The same slot as the ADC-only update, so calling both writes a full point.
            command.Point = (byte)DetermineTrueLoadingPointNumber(pointIndex, direction, numberOfLoadingPoints);
            command.SetPayloadValue(loadValue);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXProfileNumber(int profile)
        {
            GetProfileXProfileNumber command = new GetProfileXProfileNumber();
            command.Profile = (byte)profile;
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out value);

            // The profile number is converted from the boxed reply directly.
            // SetProfileXProfileNumber writes the same field.
            return ConversionUtility.SafeConvertLocalized<int>(value);
        }

        /// <summary>
        /// Explicit interface version. Like the internal overload, it sets the profile before
        /// sending.
        /// </summary>
        int IFirmwareVersion2CommunicationInterface.GetProfileXUnitOfMeasure(int profile)
        {
            GetProfileXUnitOfMeasure command = new GetProfileXUnitOfMeasure();
            command.Profile = (byte)profile;
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out value);
            // The conversion goes through the reply's text, as in the internal overload.
            return ConversionUtility.SafeConvertLocalized<int>(value.ToString());
        }

        /// <summary>
        /// The value comes before the profile here, the reverse of the internal overload, which
        /// also takes an enum and returns a result.
        /// </summary>
        public void SetProfileXUnitOfMeasure(int value, int profile)
        {
            SetProfileXUnitOfMeasure command = new SetProfileXUnitOfMeasure();
            LoggerDebug("SetProfileXUnitOfMeasure ", command);
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Same command as SetNumberOfLoadingPoints, but the status is not returned.
        /// </summary>
        public void SetProfileXNumberOfLoadingPoints(int profile, int numberOfLoadingPoints)
        {
            SetProfileXNumberOfLoadingPoints command = new SetProfileXNumberOfLoadingPoints();
            LoggerDebug("SetProfileXNumberOfLoadingPoints", command);
            command.Profile = (byte)profile;
            command.SetPayloadValue(numberOfLoadingPoints);
            commandExecutionService.OpenPort(_systemIndex);
            // A new count moves every non-positive point slot in both the ADC and the DAC mapping.
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Uses the DAC slot mapping, which differs from the ADC one. PointIndex in the result
        /// stays relative.
        /// </summary>
        public DACCalibrationPoint GetDACCalibrationPoint(int loadingPoint, CalibrationDirections direction, int profile, int numberOfLoadingPoints)
        {
            GetProfileXDigitalToAnalogCalibrationValueAtPointX command = new GetProfileXDigitalToAnalogCalibrationValueAtPointX();
            // With 4 points, loadingPoint 2 on the negative side reads DAC slot 5, where the ADC
            // table would use slot 6.
            command.Point = (byte)DetermineTrueDACLoadingPointNumber(loadingPoint, direction, numberOfLoadingPoints);
            command.Profile = (byte)profile;
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            // The direct cast requires the response to be boxed as uint and throws for any other
            // type.
            return new DACCalibrationPoint() { PointIndex = loadingPoint, BitCount = (uint)returnValue, Direction = direction };
        }

        /// <summary>
        /// The DAC slot is computed from the relative index in the same way as
        /// GetDACCalibrationPoint, so reads and writes address the same slot.
        /// </summary>
        public void SetProfileXDigitalToAnalogCalibrationValueAtPointX(uint bitCount, int loadingPoint, int profile, CalibrationDirections direction, int numberOfLoadingPoints)
        {
            SetProfileXDigitialToAnalogCalibrationValueAtPointX command = new SetProfileXDigitialToAnalogCalibrationValueAtPointX();
            // Uses the DAC mapping. The ADC mapping would place a non-positive point one slot
            // further on.
            command.Point = (byte)DetermineTrueDACLoadingPointNumber(loadingPoint, direction, numberOfLoadingPoints);
            command.Profile = (byte)profile;
            command.SetPayloadValue(bitCount);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The gain is placed in the DAC table as the calibration values are.
        /// </summary>
        public void SetProfileXDigitalToAnalogGainValueAtPointX(float gain, int loadingPoint, int profile, int direction, int numberOfLoadingPoints)
        {
            SetProfileXDigitalToAnalogGainValueAtPointX command = new SetProfileXDigitalToAnalogGainValueAtPointX();
            // The int direction is cast to the enum, so only the Positive value keeps its index.
            command.Point = (byte)DetermineTrueDACLoadingPointNumber(loadingPoint, (CalibrationDirections)direction, numberOfLoadingPoints);
            command.Profile = (byte)profile;
            command.SetPayloadValue(gain);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public float GetProfileXDigitalToAnalogOffsetValue(int profile)
        {
            GetProfileXDigitalToAnalogOffsetValue command = new GetProfileXDigitalToAnalogOffsetValue();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The offset is read back as a float through its text.
            return ConversionUtility.SafeConvertLocalized<float>(output.ToString());
        }

        public void SetProfileXDigitalToAnalogOffsetValue(int profile, int offset)
        {
            SetProfileXDigitalToAnalogOffsetValue command = new SetProfileXDigitalToAnalogOffsetValue();
            command.Profile = (byte)profile;
            // Written as an int payload, while GetProfileXDigitalToAnalogOffsetValue converts the
            // reply to a float.
            command.SetPayloadValue(offset);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The direction is boxed and converted with Convert.ToByte, so an enum, int or byte is
        /// accepted. A value outside 0..255 throws.
        /// </summary>
        public void SetProfileXDirectionXOffset(int profile, object direction, uint value)
        {
            SetProfileXDirectionXOffset command = new SetProfileXDirectionXOffset();
            LoggerDebug("SetProfileXDirectionXOffset", command);
            command.Profile = (byte)profile;
            command.Direction = Convert.ToByte(direction);
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// No profile is set on this command, unlike the overload that takes a profile number.
        /// </summary>
        public void SetDeviceChannelShuntSwitch(int valueToUse)
        {
            SetDeviceChannelShuntSwitch command = new SetDeviceChannelShuntSwitch();
            command.SetPayloadValue(valueToUse);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetDeviceChannelShuntSwitch()
        {
            GetDeviceChannelShuntSwitch command = new GetDeviceChannelShuntSwitch();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // No channel is set, the counterpart of SetDeviceChannelShuntSwitch(int).
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public float GetDeviceOutputSwitch()
        {
            GetDeviceOutputSwitch command = new GetDeviceOutputSwitch();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The switch state is read as a float from its text.
            return ConversionUtility.SafeConvertLocalized<float>(output.ToString());
        }

        public void SetDACMaxVoltage(int doEnable)
        {
            SetDACMaxVoltage command = new SetDACMaxVoltage();
            LoggerDebug("SetDACMaxVoltage", command);
            // The enable flag is an int payload, and GetDACMaxVoltageState returns the stored int.
            command.SetPayloadValue(doEnable);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetDACMaxVoltageState()
        {
            GetDACMaxVoltage command = new GetDACMaxVoltage();
            LoggerDebug("GetDACMaxVoltage", command);
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out value);
            return ConversionUtility.SafeConvertLocalized<int>(value.ToString());
        }

        internal override int GetDeviceChannelSelectedProfile(int channelNumber)
        {
            GetDeviceChannelSelectedProfile command= new GetDeviceChannelSelectedProfile();
            LoggerDebug("GetDeviceChannelSelectedProfile", command);
            object output = null;
            command.Channel = (byte)channelNumber;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Returns the profile currently selected on the channel, read as an int.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        internal override void SetDeviceChannelSelectedProfile(int channelNumber, int profileNumber)
        {
            SetDeviceChannelSelectedProfile command = new SetDeviceChannelSelectedProfile();
            LoggerDebug("SetDeviceChannelSelectedProfile", command);
            // The channel goes into the Channel field and the profile into the payload.
            command.Channel = (byte)channelNumber;
            command.SetPayloadValue(profileNumber);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Every command names its profile, so there is no current profile to select.
        /// </summary>
        internal override void SetCurrentProfileNumber(int profileNumber)
        {
        }

        public override System.Collections.Generic.List<int> GetAvailableBaudRates()
        {
                 // A new list is returned on every call, with the fastest rate first.
            return new System.Collections.Generic.List<int>() { 2000000, 1000000, 320000, 115200 };
        }

        public override int GetProfileXNumberOfDirections(int profileNumber)
        {
            GetProfileXNumberOfDirections command = new GetProfileXNumberOfDirections();
            LoggerDebug("GetProfileXNumberOfDirections", command);
            command.Profile = (byte)profileNumber;
            object returnValue = null;
            // Unlike most commands here, this one is sent without opening the port first. It
            // relies on the port already being open.
            commandExecutionService.ExecuteCommand(command, out returnValue);
            // The device reports 255 when no value is set. That case is treated as 0, and the raw
            // value is then increased by one: 0 or 255 gives 1 direction, and 1 gives 2. A change
            // here alters every caller that sizes arrays by direction.
            if ((int)returnValue == 255)
                returnValue = 0;
            // The cast needs the response boxed as int, and any other boxed type throws here.
            returnValue = (int)returnValue+ 1;
            // The adjusted int is turned into text and parsed back, so the value is unchanged by
            // this step.
            return ConversionUtility.SafeConvertLocalized<int>(returnValue.ToString());
        }

        public void SetProfileXNumberOfDirections(int profile, int value)
        {
            SetProfileXNumberOfDirections command = new SetProfileXNumberOfDirections();
            LoggerDebug("SetProfileXNumberOfDirections", command);
            command.Profile = (byte)profile;
            // If the device returns the stored value unchanged, writing 1 makes
            // GetProfileXNumberOfDirections report 2, and writing 0 makes it report 1.
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public override void SetProfileXSensorSerialNumber(int profileNumber, uint serialNumber)
        {
            SetProfileXSensorSerialNumber command = new SetProfileXSensorSerialNumber();
            LoggerDebug("SetProfileXSensorSerialNumber", command);
            command.Profile = (byte)profileNumber;
            command.SetPayloadValue(serialNumber);
            commandExecutionService.OpenPort(_systemIndex);
            // The serial is a uint payload, matching GetProfileXSensorSerialNumber.
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// The body is empty, so calls to it have no effect on the command.
        /// </summary>
        public void LoggerDebug(string commandName, CommandBase commandBase)
        {
        }

        public object ReadBufferData()
        {
            // Returns whatever the service has buffered. The streaming methods treat a zero-length
            // array as an idle line.
            return commandExecutionService.ReadBufferData();
        }

        /// <summary>
        /// Drains stale bytes before streaming starts, so the first streamed data is not mixed with
        /// leftovers. It rereads the buffer up to 5 more times while data is still arriving.
        /// </summary>
        public void RunPreStreamingOperations()
        {
            // The command is built first but sent only after the buffer is drained.
            StartStreaming command = new StartStreaming();
            commandExecutionService.OpenPort(_systemIndex);
            object validationResult = ReadBufferData();
            byte[] validateByteArray = validationResult as byte[];
            // The loop stops at the first empty read. Up to six reads happen in total: one before
            // the loop and at most five in it.
            for (int attemptCount = 0; validateByteArray.Length != 0 && attemptCount < 5; attemptCount++)
            {
                validationResult = ReadBufferData();
                validateByteArray = validationResult as byte[];
            }
            // Sent without waiting for a reply, because the device answers with a continuous
            // stream that ReadBufferData consumes.
            commandExecutionService.ExecuteCommandNoRead(command);
        }

        /// <summary>
        /// Same sequence as RunPreStreamingOperations, but it waits 100 ms before each reread. A
        /// busy line is drained for at most about 500 ms without blocking the caller.
        /// </summary>
        public async Task RunPreStreamingOperationsAsync()
        {
            StartStreaming command = new StartStreaming();
            commandExecutionService.OpenPort(_systemIndex);
            object validationResult = ReadBufferData();
            byte[] validateByteArray = validationResult as byte[];
            for (int attemptCount = 0; validateByteArray.Length != 0 && attemptCount < 5; attemptCount++)
            {
                // The wait comes before each reread, so an idle line costs no delay and a busy one
                // waits 100 ms per attempt.
                await Task.Delay(100);
                validationResult = ReadBufferData();
                validateByteArray = validationResult as byte[];
            }
            commandExecutionService.ExecuteCommandNoRead(command);
        }

        /// <summary>
        /// The reply to StopStreaming is returned as raw bytes, because it can arrive behind
        /// streamed data still in flight.
        /// </summary>
        public object RunPostStreamingOperations()
        {
            StopStreaming command = new StopStreaming();
            commandExecutionService.OpenPort(_systemIndex);
            // The port is opened first, as for a normal command.
            return commandExecutionService.ExecuteCommandReturnRawByteValues(command);
        }

        /// <summary>
        /// A non-zero state starts the stream, which answers with data instead of an
        /// acknowledgement, so it is sent without a read, as RunPreStreamingOperations does. A stop
        /// is read back raw, as in RunPostStreamingOperations, because stream data can still be in
        /// flight.
        /// </summary>
        public void SetSystemStreamState(int state)
        {
            SetSystemStreamState command = new SetSystemStreamState();
            command.SetPayloadValue(state);
            commandExecutionService.OpenPort(_systemIndex);
            // Any non-zero state, not only 1, takes the start path.
            if (state != 0)
            {
                commandExecutionService.ExecuteCommandNoRead(command);
            }
            else
            {
                commandExecutionService.ExecuteCommandReturnRawByteValues(command);
            }
        }

        public void SetProfileXDirectionXType(int profile, CalibrationDirections direction, int typeKey)
        {
            SetProfileXDirectionXType command = new SetProfileXDirectionXType();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            // The type key is an int payload per profile and direction.
            command.SetPayloadValue(typeKey);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        public int GetProfileXDirectionXType(int profile, CalibrationDirections direction)
        {
            GetProfileXDirectionXType command = new GetProfileXDirectionXType();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Returned as the int key. SetProfileXDirectionXType writes the same key.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public int GetProfileXEncoderSamplingRate(int profile)
        {
            GetProfileXEncoderSamplingRate command = new GetProfileXEncoderSamplingRate();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Read as an int. SetProfileXEncoderSamplingRate writes it back as an int payload.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        /// <summary>
        /// A direct cast, so a response that is not a byte array throws.
        /// </summary>
        public byte[] GetChannelXEncoderReading(int channel)
        {
            GetEncoderReading cmd = new GetEncoderReading();
            cmd.Channel = (byte)channel;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(cmd, out output);
            return (byte[])output;
        }

        public uint GetProfileXEncoderPPR(int profile)
        {
            GetProfileXEncoderPPR cmd = new GetProfileXEncoderPPR();
            cmd.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(cmd, out output);
            // Read as a uint, while GetProfileXPPR reads the same command narrowed to short.
            return ConversionUtility.SafeConvertLocalized<uint>(output.ToString());
        }

        public void SetProfileXEncoderPPR(int profile, uint value)
        {
            SetProfileXEncoderPPR cmd = new SetProfileXEncoderPPR();
            cmd.Profile = (byte)profile;
            cmd.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // Written with a 50 ms limit as a uint, the width the ushort overload also sends.
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 50);
        }

        public void SetProfileXEncoderSamplingRate(int profile, int value)
        {
            SsetProfileXEncoderSamplingRate cmd = new SsetProfileXEncoderSamplingRate();
            cmd.Profile = (byte)profile;
            // The rate is an int payload, and its status is dropped.
            cmd.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 50);
        }

        public int GetProfileXCalibrationTechnician(int profile)
        {
            GetProfileXCalibrationTechnician cmd = new GetProfileXCalibrationTechnician();
            cmd.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(cmd, out output);
            // The technician is exchanged as an int key, not a name.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXCalibrationTechnician(int profile, int calibrationTechnicianKey)
        {
            SetProfileXCalibrationTechnician cmd = new SetProfileXCalibrationTechnician();
            cmd.Profile = (byte)profile;
            cmd.SetPayloadValue(calibrationTechnicianKey);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 50);
        }

        public void SetEEPROMAddress(int offset, byte value)
        {
            SetEEPROMAddress cmd = new SetEEPROMAddress();
            cmd.MemoryAddress = offset;
            // value is a byte, so the payload type inferred is byte and a single byte is written
            // at the offset.
            cmd.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 50);
        }

        /// <summary>
        /// Only addressLow is sent, as the page number. addressHigh does not affect the request.
        /// </summary>
        public byte[] GetTedsData(byte addressHigh, byte addressLow)
        {
            GetDeviceTedsData cmd = new GetDeviceTedsData();
            cmd.PageNumber = addressLow;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            // Uses a 50 ms limit, with false passed for the flag GetDataLoggingPreamble names
            // canFail, as in the other TEDS exchanges here.
            commandExecutionService.ExecuteCommandWithTimeout(cmd, out output, timeout: 50, false);
            return (byte[])output;
        }

        /// <summary>
        /// A TEDS check can take long, so it is given 1200 ms. Only a reply of exactly 1 counts as
        /// connected.
        /// </summary>
        public bool TedsIsConnected()
        {
            GetDeviceTedsConnectionStatus cmd = new GetDeviceTedsConnectionStatus();
            object isConnected = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, out isConnected, timeout: 1200, false);
            // Any other reply, such as 0 or 255, gives false.
            return ConversionUtility.SafeConvertLocalized<int>(isConnected.ToString()) == 1;
        }

        /// <summary>
        /// The high byte selects the page and the low byte the block within it.
        /// </summary>
        public void SetTedsData(byte addressHigh, byte addressLow, byte[] data)
        {
            SetDeviceTedsData cmd = new SetDeviceTedsData();
            cmd.PageNumber = addressHigh;
            cmd.BlockNumber = addressLow;
            cmd.SetPayloadValue(data);
            commandExecutionService.OpenPort(_systemIndex);
            // Given 100 ms, twice the usual limit, with the same false flag as the TEDS read.
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 100, false);
        }

        /// <summary>
        /// Writing the whole TEDS image is given 1500 ms.
        /// </summary>
        public void SetAllTedsData()
        {
            SetAllTedsData cmd = new SetAllTedsData();
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 1500, false);
        }

        /// <summary>
        /// The device returns 255 when auto TEDS was never set. That is reported as 1.
        /// </summary>
        public int GetAutoTeds()
        {
            GetDeviceAutoTeds cmd = new GetDeviceAutoTeds();
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
            // Sent with the false flag, as the other TEDS exchanges here are.
            commandExecutionService.ExecuteCommand(cmd, out value, false);
            var autoTedsResult = ConversionUtility.SafeConvertLocalized<int>(value.ToString());
            // So 0 stays 0, 1 stays 1, and 255 becomes 1.
            if (autoTedsResult == 255)
                autoTedsResult = 1;

            return autoTedsResult;
        }

        /// <summary>
        /// Same 255 to 1 mapping as GetAutoTeds, for the V1 command.
        /// </summary>
        public int GetAutoTedsV1()
        {
            GetDeviceAutoTedsV1 cmd = new GetDeviceAutoTedsV1();
            object value = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(cmd, out value, false);
            var autoTedsResult = ConversionUtility.SafeConvertLocalized<int>(value.ToString());
            if (autoTedsResult == 255)
                autoTedsResult = 1;
            return autoTedsResult;
        }

        public void SetAutoTeds(int isSet)
        {
            SetDeviceAutoTeds cmd = new SetDeviceAutoTeds();
            // The flag is sent as an int payload with a 100 ms limit.
            cmd.SetPayloadValue(isSet);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 100, false);
        }

        public void SetAutoTedsV1(int isSet)
        {
            SetDeviceAutoTedsV1 cmd = new SetDeviceAutoTedsV1();
            // Same as SetAutoTeds, through the V1 command.
            cmd.SetPayloadValue(isSet);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommandWithTimeout(cmd, timeout: 100, false);
        }

        /// <summary>
        /// Only the first byte of the laser block is returned. An empty response throws.
        /// </summary>
        public int GetTedsTemplate()
        {
            GetTEDSLaser cmd = new GetTEDSLaser();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            // Unlike GetTEDSLaser, this read opens the port first and does not lower the retry
            // count.
            commandExecutionService.ExecuteCommand(cmd, out output, false);
            var value = (byte[])output;
            return value[0];
        }

        /// <summary>
        /// Reinterprets the bit pattern as an IEEE single-precision float, not a numeric
        /// conversion. The clamps in BitsToUInteger therefore decide which float patterns can come
        /// out.
        /// </summary>
        public float BitsToSingle(BitArray BitArrayName, int StartIndex, int Length)
        {
            byte[] byteArray = new byte[4];
            // For Length 32 the assembled bits are the raw float pattern. A pattern in one of the
            // clamped ranges comes out as the clamp value's pattern instead.
            uint integerValue =BitsToUInteger(BitArrayName, StartIndex, Length);
            // BitConverter uses the machine byte order, which on the .NET Framework on Windows is
            // little endian. This matches the least-significant-first bit order above.
            byteArray = BitConverter.GetBytes(integerValue);
            return BitConverter.ToSingle(byteArray, 0);
        }

        public void SetProfileXCalibrationDate(int profile, DateTime date)
        {
            SetProfileXCalibrationDateAndTime setCalDateTime = new SetProfileXCalibrationDateAndTime();
            setCalDateTime.Profile = (byte)profile;
            // DateString is given the DateTime itself, and the command turns it into what is sent.
            setCalDateTime.DateString = date;
            commandExecutionService.OpenPort(_systemIndex);
            // Sent without the false flag, unlike SetProfileXCalibrationDateAndTime, which writes
            // the same command type.
            commandExecutionService.ExecuteCommand(setCalDateTime);
        }

        public float GetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction)
        {
            GetProfileXDirectionXSensitivity getSens = new GetProfileXDirectionXSensitivity();
            getSens.Profile = (byte)profile;
            getSens.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(getSens, out output);
            // The sensitivity is read as a float through the reply's text.
            return ConversionUtility.SafeConvertLocalized<float>(output.ToString());
        }

        public void SetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction, float value)
        {
            SetProfileXDirectionXSensitivity command = new SetProfileXDirectionXSensitivity();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // The float is sent with plain ExecuteCommand and no explicit limit.
            commandExecutionService.ExecuteCommand(command);
        }

        public float GetProfileXExcitationVoltage(int profile)
        {
            GetProfileXExcitationVoltage command = new GetProfileXExcitationVoltage();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The excitation voltage is read as a float through its text.
            return ConversionUtility.SafeConvertLocalized<float>(output.ToString());
        }

        public void SetProfileXExcitationVoltage(int profile, float value)
        {
            SetProfileXExcitationVoltage command = new SetProfileXExcitationVoltage();
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // Written as a float payload, matching the getter's width.
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// Signed counterpart of BitsToUInteger, with the same bit order. Any total above
        /// int.MaxValue is clamped to 2139095039, and a null array yields 0 rather than throwing.
        /// </summary>
        public int BitsToInteger(BitArray BitArrayName, int StartIndex, int Length)
        {
            int integerValue = 0;
            long tempIntegerValue = 0;
            for (int i = 0; i <= Length - 1; i++)
            {
                // The null test sits inside the loop, so a null array leaves the total at 0 after
                // Length passes.
                if ((BitArrayName != null))
                {
                    if (BitArrayName[StartIndex + i])
                    {
                        // Math.Pow returns a double, so the sum is turned back into a long each
                        // step. This is exact for totals up to 2^53. For example, bits true,
                        // false, true give 1 + 4 = 5.
                        tempIntegerValue = (long)(tempIntegerValue + Math.Pow(2, i));
                    }
                }
            }
            // A Length of 0 or less skips the loop and returns 0.
            if (tempIntegerValue > 2147483647)
            {
                integerValue = 2139095039;
            }
            else
            {
                integerValue = (int)tempIntegerValue;
            }
            return integerValue;
        }

        /// <summary>
        /// Assembles an unsigned value from Length bits starting at StartIndex, with bit i weighted
        /// 2^i (least significant first). Results are clamped: above 4286578687 becomes 4286578687,
        /// and the range 2139095040..2147483648 becomes 2139095039. All other values pass through.
        /// </summary>
        public uint BitsToUInteger(BitArray BitArrayName, int StartIndex, int Length)
        {
            uint integerValue = 0;
            long tempIntegerValue = 0;
            // Length above 32 would overflow the uint range before the clamp. Callers pass at most
            // 32 bits.
            for (int i = 0; i <= Length - 1; i++)
            {
                // The weight follows i, not the absolute index. With StartIndex 8, Length 3 and
                // bits 8 and 10 set, the total is 2^0 + 2^2 = 5.
                if (BitArrayName[StartIndex + i])
                {
                    tempIntegerValue = (long)(tempIntegerValue + Math.Pow(2, i));
                }
            }
            // The bounds are compared against the long so that the clamp sees values above uint
            // range.
            if (tempIntegerValue > 4286578687)
            {
                integerValue = 4286578687;
            }
            else if ((tempIntegerValue > 2139095039) & tempIntegerValue <= 2147483648)
            {
                integerValue = 2139095039;
            }

            else
            {
                // Totals up to 2139095039, and from 2147483649 through 4286578687, are cast
                // unchanged.
                integerValue = (uint)tempIntegerValue;
            }
            return integerValue;
        }

        public DateTime GetProfileXCalibrationDateAndTime(int profile)
        {
            GetProfileXCalibrationDateAndTime getCalDateAndTime = new GetProfileXCalibrationDateAndTime();

            getCalDateAndTime.Profile = (byte)profile;
            object dateAndTimeString = null;
            commandExecutionService.OpenPort(_systemIndex);
            // Sent with the false flag, as the TEDS reads are.
            commandExecutionService.ExecuteCommand(getCalDateAndTime, out dateAndTimeString, false);
            // The reply is turned into a string before the "255" test and the parse.
            string converted = ConversionUtility.SafeConvertLocalized<string>(dateAndTimeString.ToString());
            DateTime returnTime = DateTime.MinValue;

            // A field the device has never written reads back containing "255", so any date string
            // with that text is treated as unset and returned as DateTime.MinValue.
            if (!converted.Contains("255"))
            {
                try
                {
                    // The expected text is fixed at two-digit month, day and year with a 24-hour
                    // time. The invariant culture keeps parsing independent of the PC's regional
                    // settings.
                    returnTime = DateTime.ParseExact(converted, "MM/dd/yy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    // A malformed string is reported as MinValue, the same as an unset one, so
                    // callers cannot tell the two apart.
                    returnTime = DateTime.MinValue;
                }
            }
            return returnTime;
        }

        public void SetProfileXCalibrationDateAndTime(int profile, DateTime dateTime)
        {
            SetProfileXCalibrationDateAndTime command = new SetProfileXCalibrationDateAndTime();
            command.Profile = (byte)profile;
            // The DateTime is handed to the command as is.
            command.DateString = dateTime;
            commandExecutionService.OpenPort(_systemIndex);
            // Sent with the false flag, unlike SetProfileXCalibrationDate, which sends the same
            // command type without it.
            commandExecutionService.ExecuteCommand(command, false);
        }

        public int GetProfileXNumber(int profile)
        {
            GetProfileXNumber profileNumberCommand = new GetProfileXNumber();
            profileNumberCommand.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(profileNumberCommand, out output);
            // GetProfileXNumber uses its own command type, distinct from the one behind
            // GetProfileXProfileNumber.
            return ConversionUtility.SafeConvertLocalized<int>(output.ToString());
        }

        public void SetProfileXNumber(int profile, int number)
        {
            SetProfileXNumber profileNumberCommand = new SetProfileXNumber();
            profileNumberCommand.Profile = (byte)profile;
            profileNumberCommand.SetPayloadValue(number);
            commandExecutionService.OpenPort(_systemIndex);
            // Written with plain ExecuteCommand, and nothing is returned.
            commandExecutionService.ExecuteCommand(profileNumberCommand);
        }

        public void SetSystemControlDevice(int key)
        {
            SetSystemControlDevice command = new SetSystemControlDevice();
            command.SetPayloadValue(key);
            commandExecutionService.OpenPort(_systemIndex);
            // A system-wide key, so no profile or channel is set.
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetProfileXLinearizationState(int profile, int state)
        {
            SetProfileXLinearizationState command = new SetProfileXLinearizationState();
            command.Profile = (byte)profile;
            command.SetPayloadValue(state);
            commandExecutionService.OpenPort(_systemIndex);
            // The state is sent as an int payload. StartLinearization passes 1 and
            // StopLinearization passes 0.
            commandExecutionService.ExecuteCommand(command);
        }

        public void StartLinearization(int profile)
        {
            SetProfileXLinearizationState(profile, 1);
        }

        public void StopLinearization(int profile)
        {
            SetProfileXLinearizationState(profile, 0);
        }

        public void SetDeviceTareValue(int channelNumber, uint tareValue)
        {
            SetDeviceTareValue command = new SetDeviceTareValue();
            LoggerDebug("SetDeviceTareValue", command);
            // Channel is set as an int without a byte cast, and the tare goes out as a uint
            // payload.
            command.Channel =  channelNumber;
            command.SetPayloadValue(tareValue);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public float GetDeviceTareValue()
        {
            GetDeviceTareValue command = new GetDeviceTareValue();
            LoggerDebug("GetDeviceTareValue", command);
            object returnValue = null;
            // No channel is set on this read, unlike SetDeviceTareValue, which takes one. The
            // reply is converted to a float from the boxed value directly.
            commandExecutionService.ExecuteCommand(command, out returnValue);
            return ConversionUtility.SafeConvertLocalized<float>(returnValue);
        }

        public uint GetDeviceBatteryReading()
        {
            GetDeviceBatteryReading command = new GetDeviceBatteryReading();
            LoggerDebug("GetDeviceBatterReading", command);
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            // The battery reading is converted from the boxed reply as a uint.
            return ConversionUtility.SafeConvertLocalized<uint>(returnValue);
        }

        /// <summary>
        /// The reply is narrowed to short. Values above 32767 depend on SafeConvertLocalized.
        /// </summary>
        public short GetProfileXPPR(int profileNumber)
        {
            GetProfileXEncoderPPR command = new GetProfileXEncoderPPR();
            command.Profile = (byte)profileNumber;
            LoggerDebug("GPEP", command);
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            return ConversionUtility.SafeConvertLocalized<short>(returnValue);
        }

        /// <summary>
        /// The 16-bit value is widened and sent as a 32-bit payload, the same width as the uint
        /// overload.
        /// </summary>
        public void SetProfileXEncoderPPR(int profileNumber, ushort value)
        {
            SetProfileXEncoderPPR command = new SetProfileXEncoderPPR();
            command.Profile = (byte)profileNumber;
            // The explicit uint type argument widens the ushort, so 65535 is sent as a 32-bit
            // 65535.
            command.SetPayloadValue<uint>(value);
            LoggerDebug("SPEP", command);
            commandExecutionService.OpenPort(_systemIndex);
            // Sent with plain ExecuteCommand, unlike the uint overload, which uses a 50 ms limit.
            commandExecutionService.ExecuteCommand(command);
        }

        public uint GetProfileXEncoderSynchronization(int profileNumber)
        {
            // Synchronization is read through the encoder mode command and returned as a uint.
            GetProfileXEncoderMode command = new GetProfileXEncoderMode();
            command.Profile = (byte)profileNumber;
            object returnValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out returnValue);
            return ConversionUtility.SafeConvertLocalized<uint>(returnValue);
        }

        public void SetProfileXEncoderSynchronization(int profile, int mode)
        {
            SetProfileXEncoderMode command = new SetProfileXEncoderMode();
            command.Profile = (byte)profile;
            // The mode is an int payload, sent through the encoder mode command.
            command.SetPayloadValue(mode);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// Sets the stored peak to the given value. A reset is just a write of the caller's
        /// starting value.
        /// </summary>
        public void ResetDevicePeakValue(float toValue)
        {
            SetDevicePeakValue setPeak= new SetDevicePeakValue();
            // The float is the value the peak starts from after the write.
            setPeak.SetPayloadValue(toValue);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(setPeak);
        }

        /// <summary>
        /// Same as ResetDevicePeakValue, for the valley.
        /// </summary>
        public void ResetDeviceValleyValue(float toValue)
        {
            SetDeviceValleyValue setValue= new SetDeviceValleyValue();
            // The float is the value the valley starts from after the write.
            setValue.SetPayloadValue(toValue);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(setValue);
        }

        public float GetDevicePeakValue()
        {
            GetDevicePeakValue getValue = new GetDevicePeakValue();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(getValue, out output);
            // The peak is converted to a float from the boxed reply directly.
            return ConversionUtility.SafeConvertLocalized<float>(output);
        }

        public float GetDeviceValleyValue()
        {
            GetDeviceValleyValue getValue = new GetDeviceValleyValue();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(getValue, out output);
            // The valley is converted the same way as the peak.
            return ConversionUtility.SafeConvertLocalized<float>(output);
        }

        public int GetProfileXSensorOutputType(int profile)
        {
            GetProfileXSensorOutputType command = new GetProfileXSensorOutputType();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Read as an int key, the counterpart of SetProfileXSensorOutputType.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetProfileXSensorOutputType(int profile, int value)
        {
            SetProfileXSensorOutputType command = new SetProfileXSensorOutputType();
            command.Profile = (byte)profile;
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// With requireTimeout the preamble is first requested with an 8000 ms limit and then
        /// requested again with the default. The bytes returned are always those of the second
        /// exchange.
        /// </summary>
        public byte[] GetDataLoggingPreamble(int logIndex, bool requireTimeout)
        {
            GetDataLoggingPreamble command = new GetDataLoggingPreamble();
            // The log index is narrowed to a byte, so 256 would address log 0.
            command.LogIndex = (byte)logIndex;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            if (requireTimeout)
            {
                commandExecutionService.ExecuteCommandWithTimeout(command, out output, 8000, canFail: true);
            }
            commandExecutionService.ExecuteCommand(command, out output);
            // Cast directly, so a reply that is not a byte array throws InvalidCastException.
            return (byte[])output;
        }

        /// <summary>
        /// Same sequence as GetDataLoggingPreamble, using the SENSLOG Plus variant of the command.
        /// </summary>
        public byte[] GetDataLoggingPreambleSENSLOGPlus(int logIndex, bool requireTimeout)
        {
            GetDataLoggingPreambleSENSLOGPlus command = new GetDataLoggingPreambleSENSLOGPlus();
            // Same narrowing as GetDataLoggingPreamble.
            command.LogIndex = (byte)logIndex;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            if (requireTimeout)
            {
                commandExecutionService.ExecuteCommandWithTimeout(command, out output, 8000, canFail: true);
            }
            commandExecutionService.ExecuteCommand(command, out output);
            return (byte[])output;
        }

        public void SetDeviceChannelEncoderState(int channelNumber, int state)
        {
            SetDeviceChannelEncoderState command = new SetDeviceChannelEncoderState();
            // Channel is an int field here, set without a byte cast.
            command.Channel = channelNumber;
            command.SetPayloadValue(state);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetDeviceChannelEncoderState(int channelNumber)
        {
            GetDeviceChannelEncoderState command = new GetDeviceChannelEncoderState();
            command.Channel = channelNumber;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The encoder state is converted from the boxed reply directly.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public string GetDeviceLogNote(int logNumber)
        {
            GetDeviceLogNote command = new GetDeviceLogNote();
            // The log number goes into the Profile field here, while SetDeviceLogNote uses
            // LogIndex.
            command.Profile = (byte)logNumber;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command,out output);
            return ConversionUtility.SafeConvertLocalized<string>(output);
        }

        public void SetDeviceLogNote(int logIndex, string message)
        {
            SetDeviceLogNote command = new SetDeviceLogNote();
            command.LogIndex = (byte)logIndex;
            // The note is sent as a string payload.
            command.SetPayloadValue(message);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// Downloads a stored log. The first chunk comes back with the command, and further chunks
        /// are read from the buffer until 'length' bytes have arrived or no new data has arrived
        /// for 2000 ms. The 5 leading bytes are removed from what is returned, so with length 1005
        /// a complete download yields 1000 bytes.
        /// </summary>
        public byte[] GetDeviceLogData(int logIndex, uint length)
        {
            // Starts empty, so the first Concat in the loop copies the command's own chunk.
            byte[] logData = new byte[0];

            GetDeviceLogData command = new GetDeviceLogData();
            command.LogNote = (byte)logIndex;
            command.LogLength = length;
            commandExecutionService.OpenPort(_systemIndex);
            // The first chunk is taken raw, with no checksum check and a 1000 ms limit. Its bytes
            // count toward length in the loop.
            byte[] result = commandExecutionService.ExecuteCommandNoChecksumRawByteValuesWithTimeout(command, 1000);
            Stopwatch sw = new Stopwatch();
            sw.Start();
            // The chunk in hand is appended before the next read, so the chunk from the command
            // itself is never lost. Only the last read can still be waiting when the loop ends.
            do
            {
                // The chunk gathered on the previous pass is appended here, so each read is added
                // on the pass after it arrives.
                logData = logData.Concat(result).ToArray();
                // An empty read leaves the stopwatch running, and the 2000 ms limit counts only
                // those quiet reads.
                result = commandExecutionService.ReadBufferData();
                // The 2000 ms limit is measured from the last read that returned data, not from
                // the start. A long log that keeps arriving is therefore never cut off.
                if (result.Length != 0)
                    sw.Restart();
                // Progress is raised once per read, empty reads included, with the bytes gathered
                // so far against the requested length. The first value can already exceed zero.
                LogDownloadUpdate?.Invoke(this, new LogDownloadUpdateEventArgs(logData.Count(), (int)length));
            }
            while (logData.Count() < length && sw.ElapsedMilliseconds < 2000);
            
            // The count checked in the loop includes these 5 bytes, so 'length' must count them
            // too.
            return logData.Skip(5).ToArray();
        }

        /// <summary>
        /// Erases the note of one log. SetDeviceLogErase removes the log itself.
        /// </summary>
        public void SetDeviceLogNoteErase(int logIndex)
        {
            SetDeviceLogNoteErase command = new SetDeviceLogNoteErase();
            command.LogIndex = (byte)logIndex;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// Each argument is cut to a byte, so values above 255 wrap without a warning.
        /// </summary>
        public void SetDeviceLogWrite(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile, int state)
        {
            SetDeviceLogWrite command = new SetDeviceLogWrite();
            command.LogIndex = (byte)logIndex;
            command.LogWordSize = (byte)logWordSize;
            command.DataRate = (byte)dataRate;
            command.Source = (byte)source;
            command.SyncTag = (byte)syncTag;
            command.Profile = (byte)profile;
            command.State = (byte)state;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetDeviceLogSetup(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile)
        {
            // Same fields as SetDeviceLogWrite without State, each narrowed to a byte.
            SetDeviceLogSetup command = new SetDeviceLogSetup();
            command.LogIndex = (byte)logIndex;
            command.LogWordSize = (byte)logWordSize;
            command.DataRate = (byte)dataRate;
            command.Source = (byte)source;
            command.SyncTag = (byte)syncTag;
            command.Profile = (byte)profile;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetDeviceLogStartState(int logIndex, int state)
        {
            SetDeviceLogStartState command = new SetDeviceLogStartState();
            command.LogIndex = (byte)logIndex;
            // The state is narrowed to a byte alongside the log index.
            command.State = (byte)state;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetDeviceChannelDegreeValue(int channelNumber, float degreeValue)
        {
            SetDeviceChannelDegreeValue command = new SetDeviceChannelDegreeValue();
            command.Channel = (byte)channelNumber;
            // DegreeValue is a float on the command, while GetDeviceChannelDegreeValue converts
            // its reply to an int.
            command.DegreeValue = degreeValue;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetDeviceChannelDegreeValue(int channelNumber)
        {
            GetDeviceChannelDegreeValue command = new GetDeviceChannelDegreeValue();
            command.Channel = (byte)channelNumber;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetDeviceLogErase(int logIndex)
        {
            SetDeviceLogErase command = new SetDeviceLogErase();
            // The log index is narrowed to a byte. SetDeviceLogNoteErase clears only the note of
            // the same index.
            command.LogIndex = (byte)logIndex;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetProfileXOutputUnitType(int profile, int value)
        {
            SetProfileXOutputUnitType command = new SetProfileXOutputUnitType();
            command.Profile = (byte)profile;
            // The output unit type is an int payload.
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetProfileXOutputUnitType(int profile)
        {
            GetProfileXOutputUnitType command = new GetProfileXOutputUnitType();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // Read as the int key the setter writes.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        /// <summary>
        /// The number is cast to the enum without a range check, so unknown codes pass through as
        /// undefined members.
        /// </summary>
        public UnitsOfMeasure GetProfileXConversionUnit(int profile)
        {
            GetProfileXConversionUnit command = new GetProfileXConversionUnit();
            command.Profile = (byte)profile;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            return (UnitsOfMeasure)ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetProfileXConversionUnit(int profile, UnitsOfMeasure value)
        {
            SetProfileXConversionUnit command = new SetProfileXConversionUnit();
            command.Profile = (byte)profile;
            // The enum's int value is sent, the reverse of the cast in GetProfileXConversionUnit.
            command.SetPayloadValue((int)value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// Loading TEDS data into a channel is given 1000 ms and returns the device status as an
        /// int.
        /// </summary>
        public int SetDeviceChannelLoadTeds(int channelNumber)
        {
            SetDeviceChannelLoadTeds command = new SetDeviceChannelLoadTeds();
            command.Channel = (byte)channelNumber;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            // The true flag is the one GetDataLoggingPreamble names canFail.
            commandExecutionService.ExecuteCommandWithTimeout(command, out output, 1000, true);
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public int GetProfileXDirectionXSign(int profile, int direction)
        {
            GetProfileXDirectionXSign command = new GetProfileXDirectionXSign();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);

            // The sign is returned as the int the device stores for that profile and direction.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetProfileXDirectionXSign(int profile, int direction, int value)
        {
            SetProfileXDirectionXSign command = new SetProfileXDirectionXSign();
            command.Profile = (byte)profile;
            command.Direction = (byte)direction;
            // The sign is an int payload per profile and direction.
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        /// <summary>
        /// The year is a single byte, so only a two-digit or offset year fits.
        /// </summary>
        public void SetSystemDateSettings(IHH505WeekDayEnum weekDay, byte month, byte day, byte year)
        {
            SetSystemDateSettings command = new SetSystemDateSettings();
            // The weekday enum is sent as its underlying value narrowed to a byte.
            command.Weekday = (byte)weekDay;
            command.Month = month;
            command.Day = day;
            command.Year = year;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public void SetSystemTimeSettings(bool isMilTime, bool isPM, byte hour, byte minute, byte second)
        {
            SetSystemTimeSettings command = new SetSystemTimeSettings();
            // The 24-hour and PM flags go to the device as 1 or 0.
            command.milTime = (byte)(isMilTime ? 1 : 0);
            command.pM = (byte)(isPM ? 1 : 0);
            // Hour, minute and second are sent as given with no range check, so the caller must
            // match the hour form to isMilTime.
            command.Hour = hour;
            command.Minutes = minute;
            command.Second = second;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command);
        }

        public int GetDeviceNumberOfDecimalPoints()
        {
            GetDeviceNumberOfDecimalPoints command = new GetDeviceNumberOfDecimalPoints();
            object output = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out output);
            // The decimal point count is converted from the boxed reply directly.
            return ConversionUtility.SafeConvertLocalized<int>(output);
        }

        public void SetDeviceNumberOfDecimalPoints(int value)
        {
            SetDeviceNumberOfDecimalPoints command = new SetDeviceNumberOfDecimalPoints();
            command.SetPayloadValue(value);
            commandExecutionService.OpenPort(_systemIndex);
            // The count is written with a 50 ms limit, and its status is not returned.
            commandExecutionService.ExecuteCommandWithTimeout(command, timeout: 50);
        }

        /// <summary>
        /// Returns the ADC count together with the raw encoder bytes from one exchange, so the two
        /// are read at the same instant.
        /// </summary>
        public Tuple<uint, byte[]> GetSensorADCAndEncoderReading(int channelNumber)
        {
            GetADCAndEncoderReading command = new GetADCAndEncoderReading();
            command.Channel = (byte)channelNumber;
            object responseValue = null;
            commandExecutionService.OpenPort(_systemIndex);
            commandExecutionService.ExecuteCommand(command, out responseValue);
            // The boxed reply is handed to SafeConvertLocalized as the tuple type directly, with
            // no text step.
            return ConversionUtility.SafeConvertLocalized<Tuple<uint, byte[]>>(responseValue);
        }
    }
}
