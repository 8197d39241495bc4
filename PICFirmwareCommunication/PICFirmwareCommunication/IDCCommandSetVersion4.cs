/*
 * Runs a request/response protocol with a PIC device over an FTDI D2XX handle. Most device
 * operations build a command object, set its Profile (channel), Direction or CalibrationPoint, and
 * pass it to one of two ExecuteCommand overloads. Each overload writes SendSize bytes and reads
 * ReceiveSize bytes back. The driver status, reply length and checksum result are then folded into
 * a single StatusCode, and getters also turn the reply into a typed value through the command's
 * own conversion followed by Convert.ChangeType. The handle comes from OpenDeviceConnection, which
 * also sets the line format and timeouts, and is released with CloseDeviceConnection.
 * StopStreaming and the ReadBuffer-based methods size their reads from what is queued instead of
 * from a fixed reply length.
 */
using System;
using System.IO.Ports;
using System.Threading.Tasks;
using static PICFirmwareCommunication.Checksum.ChecksumOperations;
using static PICFirmwareCommunication.CommonEnums.CommonEnums;
using static PICFirmwareCommunication.Command.CommandBase;
using PICFirmwareCommunication.CommonEnums;
using PICFirmwareCommunication.Checksum;
using PICFirmwareCommunication.Command;
using PICFirmwareCommunication.IDCCommands.GeneralCommands;
using PICFirmwareCommunication.IDCCommands.SetCommands;
using PICFirmwareCommunication.IDCCommands.GetCommands;

namespace PICFirmwareCommunication
{
    /// <summary>
    /// Holds no per-device state: every member except BUFFER_SIZE works only on the handle passed
    /// in, so one instance can serve several open handles.
    /// </summary>
    internal class IDCCommandSetVersion4
    {
        /// <summary>
        /// Round trip for commands that return data. The receive queue is drained first, then the
        /// command is written and read back. The status is built from driver result, byte count and
        /// checksum. param is filled from the reply whatever that status is, so a failed exchange
        /// still goes through the command's conversion.
        /// </summary>
        private StatusCode ExecuteCommand(IntPtr deviceHandle, CommandBase command, out object param)
        {
            // This starting value is replaced by the real checksum result once the reply is in, so
            // it never reaches the status.
            ChecksumResult packetValidity = ChecksumResult.InvalidPacket;
            byte[] readContents = null;
            // Reads up to ReadBuffer.ReceiveSize bytes and drops them, so leftovers from an
            // earlier exchange aren't taken as the start of this reply. Its status is ignored, and
            // with the 100 ms read timeout set at open time it can wait that long when less is
            // queued.
            ClearBuffer(deviceHandle);
            WriteCommand(deviceHandle, command);
            // Reads until command.ReceiveSize bytes arrive or the read timeout expires; bytesRead
            // tells how many actually came, while readContents is always ReceiveSize long.
            var readResult = ReadCommand(deviceHandle, command, out readContents, out int bytesRead);
            // The checksum check sees the whole fixed-size buffer, so a short reply is checked
            // with zero bytes in its unfilled tail.
            packetValidity = EnsurePacketValidity(readContents);
            // Named arguments make the mapping explicit; the precedence of the three inputs is
            // decided inside StatusCodeGenerator.
            var result = StatusCodeGenerator(result: readResult, packetValidity: packetValidity, command: command, bytesRead: bytesRead);
            // Conversion runs even when result is not OK, so the out value is always set from
            // whatever bytes are in the buffer.
            param = command.ConvertReturnValue(readContents);
            return result;
        }
        /// <summary>
        /// Round trip for commands whose reply is just an acknowledgement. Calls that pass only a
        /// handle and a command, such as ResetBoard or StartStreaming, bind here because the other
        /// overload needs an out argument. Unlike that overload, nothing is drained first, so bytes
        /// already queued are read as part of this reply.
        /// </summary>
        private StatusCode ExecuteCommand(IntPtr deviceHandle, CommandBase command, object setDataValue = null)
        {
            // setDataValue is handed to WriteCommand, which builds the outgoing bytes from the
            // command's ToByteArray.
            WriteCommand(deviceHandle, command, setDataValue);
            byte[] readBuffer = null;
            // The reply bytes are used only for their length and checksum; nothing is returned to
            // the caller.
            var readResult = ReadCommand(deviceHandle, command, out readBuffer, out int bytesRead);
            var packetValidity = EnsurePacketValidity(readBuffer);
            return StatusCodeGenerator(readResult, packetValidity, command, bytesRead);
        }

        /// <summary>
        /// Folds the three checks into one code in a fixed order: a driver error wins outright; on
        /// FT_OK an empty reply outranks a bad checksum. Example: FT_OK, 0 bytes and a command
        /// without IZeroReturnAcceptable gives InvalidCommand; FT_OK, 8 bytes and InvalidPacket
        /// gives InvalidPacket; FT_INVALID_HANDLE gives InvalidDeviceHandle whatever the other two
        /// say.
        /// </summary>
        private StatusCode StatusCodeGenerator(FTD2XX.FT_STATUS result, ChecksumResult packetValidity, CommandBase command, int bytesRead)
        {
            // Translates the raw driver status first; only FT_OK lets the reply-level checks below
            // run.
            StatusCode statusCode = StatusCodeGenerator(result);

            if (statusCode == StatusCode.OK)
            {
                // For IZeroReturnAcceptable commands an empty read is not an error by itself and
                // falls through to the checksum test instead.
                if (bytesRead == 0 && !(command is IZeroReturnAcceptable))
                    statusCode = StatusCode.InvalidCommand;
                else if(packetValidity == ChecksumResult.InvalidPacket)
                    statusCode = StatusCode.InvalidPacket;
            }
            // Stays OK only when the driver succeeded, some bytes arrived (or none were needed)
            // and the checksum passed.
            return statusCode;
        }

        /// <summary>
        /// Profile selects which channel's record the write targets; the serial number goes to the
        /// set overload as its data value.
        /// </summary>
        public StatusCode SetChannelXSensorSerialNumber(IntPtr deviceHandle, byte channelNumber, int serialNumberToSet)
        {
            var setProfileXSensorSerialNumberCommand = new SetChannelXSensorSerialNumberCommand();
            setProfileXSensorSerialNumberCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXSensorSerialNumberCommand, serialNumberToSet);
        }

        /// <summary>
        /// Only three driver codes are told apart. Every other FT_STATUS, such as an I/O error,
        /// becomes OtherError, so callers lose the exact driver code.
        /// </summary>
        private StatusCode StatusCodeGenerator(FTD2XX.FT_STATUS result)
        {
            switch (result)
            {
                case FTD2XX.FT_STATUS.FT_OK:
                    return StatusCode.OK;
                case FTD2XX.FT_STATUS.FT_INVALID_HANDLE:
                    return StatusCode.InvalidDeviceHandle;
                case FTD2XX.FT_STATUS.FT_DEVICE_NOT_FOUND:
                    return StatusCode.DeviceNotFound;
                default:
                    return StatusCode.OtherError;
            }
        }

        /// <summary>
        /// Channel-scoped setter: Profile picks the channel, and the int goes to the set overload
        /// with the command.
        /// </summary>
        public StatusCode SetChannelXSensorType(IntPtr deviceHandle, byte channelNumber, int sensorTypeToSet)
        {
            var setProfileXSensorType = new SetChannelXSensorTypeCommand();
            setProfileXSensorType.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXSensorType, sensorTypeToSet);
        }

        /// <summary>
        /// Same channel-scoped pattern as the other setters, but the value is a string.
        /// </summary>
        public StatusCode SetChannelXSensorModelNumber(IntPtr deviceHandle, byte channelNumber, string sensorModelNumberToSet)
        {
            var setProfileXSensorModelNumber = new SetChannelXSensorModelNumberCommand();
            setProfileXSensorModelNumber.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXSensorModelNumber, sensorModelNumberToSet);
        }

        /// <summary>
        /// The string.Empty starting value is discarded because ExecuteCommand always assigns its
        /// out parameter. The int conversion runs even after a failed exchange, so an unconvertible
        /// reply throws here instead of producing a status. Example: a decoded "5012" becomes 5012,
        /// while a null decoded value throws InvalidCastException.
        /// </summary>
        public StatusCode GetDeviceSerialNumber(IntPtr deviceHandle, out int serialNumber)
        {
            var getDeviceSerialNumberCommand = new GetDeviceSerialNumberCommand();
            object serialNumberValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getDeviceSerialNumberCommand, out serialNumberValue);
            serialNumber = ConvertReturnValue<int>(serialNumberValue);
            return result;
        }

        /// <summary>
        /// The only setter typed object; the value is passed to ExecuteCommand unchanged, so its
        /// runtime type is whatever the caller supplies.
        /// </summary>
        public StatusCode SetChannelXSensorItemNumber(IntPtr deviceHandle, byte channelNumber, Object sensorItemNumberToSet)
        {
            var setProfileXSensorItemNumberCommand = new SetChannelXSensorItemNumberCommand();
            setProfileXSensorItemNumberCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXSensorItemNumberCommand, sensorItemNumberToSet);
        }


        /// <summary>
        /// Device-wide read with no Profile. The reply is decoded by the command and then changed
        /// to int, with the same exception behaviour as GetDeviceSerialNumber.
        /// </summary>
        public StatusCode GetDeviceSamplingRate(IntPtr deviceHandle, out int SamplingRate)
        {
            var getSamplingRateCommand = new GetSamplingRateCommand();
            object samplingRateValue = "";
            var result = ExecuteCommand(deviceHandle, getSamplingRateCommand, out samplingRateValue);
            SamplingRate = ConvertReturnValue<int>(samplingRateValue);
            return result;
        }

        public StatusCode SetChannelXCalibrationTechnician(IntPtr deviceHandle, byte channelNumber, int technicianCodeToSet)
        {
            var setProfileXCalibrationTechnician = new SetChannelXCalibrationTechnicianCommand();
            setProfileXCalibrationTechnician.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXCalibrationTechnician, technicianCodeToSet);
        }

        /// <summary>
        /// Converting to string does not throw on null, because ChangeType returns null for a
        /// reference type; modelNumber can therefore come back null.
        /// </summary>
        public StatusCode GetDeviceModelNumber(IntPtr deviceHandle, out string modelNumber)
        {
            var getModelNumberCommand = new GetDeviceModelNumberCommand();
            object modelNumberValue = "";
            var result = ExecuteCommand(deviceHandle, getModelNumberCommand, out modelNumberValue);
            modelNumber = ConvertReturnValue<string>(modelNumberValue);
            return result;
        }

        /// <summary>
        /// Device-wide setting, so no Profile is set on the command.
        /// </summary>
        public StatusCode SetNumberOfChannelsUsed(IntPtr deviceHandle, int numberOfChannelsUsedToSet)
        {
            var setNumberOfChannelsUsedCommand = new SetNumberOfChannelsUsedCommand();
            return ExecuteCommand(deviceHandle, setNumberOfChannelsUsedCommand, numberOfChannelsUsedToSet);
        }

        /// <summary>
        /// Reads one sample through GetNormalDataRequestCommand. Converting to uint throws
        /// OverflowException if the decoded value is negative, e.g. -1.
        /// </summary>
        public StatusCode GetADCValue(IntPtr deviceHandle, out uint adc)
        {
            var getProfileXSensorReading = new GetNormalDataRequestCommand();
            object dataValue = (uint)0;
            var result = ExecuteCommand(deviceHandle, getProfileXSensorReading, out dataValue);
            adc = ConvertReturnValue<uint>(dataValue);
            return result;
        }

        /// <summary>
        /// channelNumber addresses the profile, while channelNumberToSet is the value stored in it;
        /// the two need not match.
        /// </summary>
        public StatusCode SetChannelXChannelNumber(IntPtr deviceHandle, byte channelNumber, int channelNumberToSet)
        {
            var setProfileXChannelNumberCommand = new SetChannelXChannelNumberCommand();
            setProfileXChannelNumberCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXChannelNumberCommand, channelNumberToSet);
        }


        /// <summary>
        /// The channel name is carried as an int here, not as text.
        /// </summary>
        public StatusCode SetChannelXChannelName(IntPtr deviceHandle, byte channelNumber, int channelNameToSet)
        {
            var setProfileXChannelNameCommand = new SetChannelXChannelNameCommand();
            setProfileXChannelNameCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXChannelNameCommand, channelNameToSet);
        }

        /// <summary>
        /// Profile and Direction must be assigned before ExecuteCommand, because the command is
        /// serialized by ToByteArray only when it is written.
        /// </summary>
        public StatusCode GetChannelXDirectionXOffset(IntPtr deviceHandle, byte channelNumber, byte direction, out uint offset)
        {
            var getChannelXDirectionXOffsetCommand = new GetChannelXDirectionXOffsetCommand();
            getChannelXDirectionXOffsetCommand.Profile = channelNumber;
            getChannelXDirectionXOffsetCommand.Direction = direction;
            object offSetValue = 0;
            var result = ExecuteCommand(deviceHandle, getChannelXDirectionXOffsetCommand, out offSetValue);
            offset = ConvertReturnValue<uint>(offSetValue);
            return result;
        }

        /// <summary>
        /// Channel-scoped setter; the excitation value is passed as an int, while the matching
        /// getter converts its reply to uint.
        /// </summary>
        public StatusCode SetChannelXExcitationVoltage(IntPtr deviceHandle, byte channelNumber, int excitationVoltageToSet)
        {
            var setProfileXExcitationVoltageCommand = new SetChannelXExcitationVoltageCommand();
            setProfileXExcitationVoltageCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXExcitationVoltageCommand, excitationVoltageToSet);
        }

        /// <summary>
        /// dateValue needs no initializer since it is an out argument; the date arrives as a
        /// string, null if the decoded reply is null.
        /// </summary>
        public StatusCode GetDeviceFirmwareDate(IntPtr deviceHandle, out string date)
        {
            var getDeviceFirmwareDateCommand = new GetDeviceFirmwareDateCommand();
            object dateValue;
            var result = ExecuteCommand(deviceHandle, getDeviceFirmwareDateCommand, out dateValue);
            date = ConvertReturnValue<string>(dateValue);
            return result;
        }

        /// <summary>
        /// Device-wide read with no Profile; decoded and changed to int.
        /// </summary>
        public StatusCode GetSensorBridgeResistance(IntPtr deviceHandle, out int bridgeResistance)
        {
            var getSensorBridgeResistanceCommand = new GetSensorBridgeResistanceCommand();
            object bridgeResistanceValue;
            var result = ExecuteCommand(deviceHandle, getSensorBridgeResistanceCommand, out bridgeResistanceValue);
            bridgeResistance = ConvertReturnValue<int>(bridgeResistanceValue);
            return result;
        }

        /// <summary>
        /// Stores how many directions the channel uses; the Direction-indexed methods address
        /// individual entries.
        /// </summary>
        public StatusCode SetChannelXNumberOfDirections(IntPtr deviceHandle, byte channelNumber, int numberOfDirectionsToSet)
        {
            var setProfileXNumberOfDirectionsCommand = new SetChannelXNumberOfDirectionsCommand();
            setProfileXNumberOfDirectionsCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXNumberOfDirectionsCommand, numberOfDirectionsToSet);
        }

        /// <summary>
        /// Device-wide setter counterpart to GetSensorBridgeResistance.
        /// </summary>
        public StatusCode SetSensorBridgeResistance(IntPtr deviceHandle, int bridgeResistanceToSet)
        {
            var setSensorBridgeResistanceCommand = new SetSensorBridgeResistanceCommand();
            return ExecuteCommand(deviceHandle, setSensorBridgeResistanceCommand, bridgeResistanceToSet);
        }

        /// <summary>
        /// Channel-scoped setter; the unit is an int code, read back by GetChannelXUnitOfMeasure.
        /// </summary>
        public StatusCode SetChannelXUnitOfMeasure(IntPtr deviceHandle, byte channelNumber, int unitOfMeasureToSet)
        {
            var setProfileXUnitOfMeasureCommand = new SetChannelXUnitOfMeasureCommand();
            setProfileXUnitOfMeasureCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXUnitOfMeasureCommand, unitOfMeasureToSet);
        }

        /// <summary>
        /// Firmware version is returned as an int, while GetDeviceHardwareVersion returns a string.
        /// </summary>
        public StatusCode GetDeviceFirmwareVersion(IntPtr deviceHandle, out int version)
        {
            var getFirmwareVersionCommand = new GetDeviceFirmwareVersionCommand();
            object versionValue = 0;
            var result = ExecuteCommand(deviceHandle, getFirmwareVersionCommand, out versionValue);
            version = ConvertReturnValue<int>(versionValue);
            return result;
        }

        /// <summary>
        /// Direction-indexed setter: both Profile and Direction address the value before it is
        /// written.
        /// </summary>
        public StatusCode SetChannelXDirectionXSensitivity(IntPtr deviceHandle, byte channelNumber, byte direction, uint sensitivityToSet)
        {
            var setProfileXDirectionXSensitivityCommand = new SetChannelXDirectionXSensitivityCommand();
            setProfileXDirectionXSensitivityCommand.Profile = channelNumber;
            setProfileXDirectionXSensitivityCommand.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXSensitivityCommand, sensitivityToSet);
        }

        /// <summary>
        /// Thin wrapper over Convert.ChangeType, so failures surface as exceptions, not status
        /// codes: InvalidCastException for null into a value type or an unsupported type pair,
        /// FormatException for an unparsable string, OverflowException for out-of-range numbers.
        /// Example: ConvertReturnValue&lt;int&gt;("42") returns 42;
        /// ConvertReturnValue&lt;byte&gt;(300) throws OverflowException.
        /// </summary>
        public T ConvertReturnValue<T>(object value)
        {
            return (T)Convert.ChangeType(value, typeof(T));
        }

        /// <summary>
        /// Carries no data, so it binds to the set overload. The returned status is the only
        /// result: OK means a reply arrived with a valid checksum, or an empty reply was accepted.
        /// </summary>
        public StatusCode SlaveActivityInquiry(IntPtr deviceHandle)
        {
            var slaveActivityInquiryCommand = new SlaveActivityInquiryCommand();
            return ExecuteCommand(deviceHandle, slaveActivityInquiryCommand);
        }

        /// <summary>
        /// CalibrationPoint picks which calibration entry of the channel is read; the reply is
        /// converted to uint.
        /// </summary>
        public StatusCode GetChannelXAnalogToDigitalConversionAtPointX(IntPtr deviceHandle, byte channelnumber, byte pointX, out uint digitalPointValue)
        {
            var getProfileXAnalogToDigitalConversionAtPointX = new GetChannelXAnalogToDigitalConversionAtPointXCommand();
            getProfileXAnalogToDigitalConversionAtPointX.Profile = channelnumber;
            getProfileXAnalogToDigitalConversionAtPointX.CalibrationPoint = pointX;
            object analogToDigitalPointValue = 0;
            var result = ExecuteCommand(deviceHandle, getProfileXAnalogToDigitalConversionAtPointX, out analogToDigitalPointValue);
            digitalPointValue = ConvertReturnValue<uint>(analogToDigitalPointValue);
            return result;
        }

        /// <summary>
        /// Goes through the set overload with no data value. If the command is not
        /// IZeroReturnAcceptable and the board sends nothing within the read timeout, the result is
        /// InvalidCommand.
        /// </summary>
        public StatusCode ResetBoard(IntPtr deviceHandle)
        {
            var resetBoardCommand = new ResetBoardCommand();
            return ExecuteCommand(deviceHandle, resetBoardCommand);
        }
        /// <summary>
        /// Status-only command through the set overload; paired with RestoreFromBackup.
        /// </summary>
        public StatusCode CreateBackup(IntPtr deviceHandle)
        {
            var createBackupCommand = new CreateBackupCommand();
            return ExecuteCommand(deviceHandle, createBackupCommand);
        }

        /// <summary>
        /// Direction-indexed setter for the direction's type code.
        /// </summary>
        public StatusCode SetChannelXDirectionXType(IntPtr deviceHandle, byte channelNumber, byte direction, int typeToSet)
        {
            var setProfileXDirectionXType = new SetChannelXDirectionXTypeCommand();
            setProfileXDirectionXType.Profile = channelNumber;
            setProfileXDirectionXType.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXType, typeToSet);
        }
        /// <summary>
        /// Status-only command through the set overload, with no payload either way.
        /// </summary>
        public StatusCode RestoreFromBackup(IntPtr deviceHandle)
        {
            var restoreFromBackupCommand = new RestoreFromBackupCommand();
            return ExecuteCommand(deviceHandle, restoreFromBackupCommand);
        }

        /// <summary>
        /// Direction-indexed setter; GetChannelXDirectionXOffset reads the value back.
        /// </summary>
        public StatusCode SetChannelXDirectionXOffset(IntPtr deviceHandle, byte channelNumber, byte direction, uint offsetToSet)
        {
            var setProfileXDirectionXOffsetCommand = new SetChannelXDirectionXOffsetCommand();
            setProfileXDirectionXOffsetCommand.Profile = channelNumber;
            setProfileXDirectionXOffsetCommand.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXOffsetCommand, offsetToSet);
        }

        /// <summary>
        /// The string.Empty starting value is overwritten by the out assignment; the result may be
        /// null when the decoded reply is null.
        /// </summary>
        public StatusCode GetDeviceHardwareVersion(IntPtr deviceHandle, out string version)
        {
            var getHardwareVersionCommand = new GetDeviceHardwareVersionCommand();
            object versionObject = string.Empty;
            var result = ExecuteCommand(deviceHandle, getHardwareVersionCommand, out versionObject);
            version = ConvertReturnValue<string>(versionObject);
            return result;
        }

        /// <summary>
        /// Channel-scoped read converted to uint; negative decoded values throw OverflowException.
        /// </summary>
        public StatusCode GetChannelXShuntOutput(IntPtr deviceHandle, byte channelNumber, out uint shuntOutput)
        {
            var getProfileXShuntOutputCommand = new GetChannelXShuntOutputCommand();
            getProfileXShuntOutputCommand.Profile = channelNumber;
            object shuntValue = 0;
            var result = ExecuteCommand(deviceHandle, getProfileXShuntOutputCommand, out shuntValue);
            shuntOutput = ConvertReturnValue<uint>(shuntValue);
            return result;
        }

        /// <summary>
        /// Direction-indexed setter for span, read back by GetChannelXDirectionXSpan.
        /// </summary>
        public StatusCode SetChannelXDirectionXSpan(IntPtr deviceHandle, byte channelNumber, byte direction, uint spanToSet)
        {
            var setProfileXDirectionXSpanCommand = new SetChannelXDirectionXSpanCommand();
            setProfileXDirectionXSpanCommand.Profile = channelNumber;
            setProfileXDirectionXSpanCommand.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXSpanCommand, spanToSet);
        }

        /// <summary>
        /// internal, unlike most getters here; same decode-then-convert-to-string path.
        /// </summary>
        internal StatusCode GetDeviceItemNumber(IntPtr deviceHandle, out string itemNumber)
        {
            var getItemNumberCommand = new GetDeviceItemNumberCommand();
            object itemNumberObject = string.Empty;
            var result = ExecuteCommand(deviceHandle, getItemNumberCommand, out itemNumberObject);
            itemNumber = ConvertReturnValue<string>(itemNumberObject);
            return result;
        }


        /// <summary>
        /// Builds a SetProfileXDirectionXGainCommand, addressed by Profile and Direction like the
        /// other direction setters.
        /// </summary>
        public StatusCode SetChannelXDirectionXGain(IntPtr deviceHandle, byte channelNumber, byte direction, uint gainToSet)
        {
            var setProfileXDirectionXGainCommand = new SetProfileXDirectionXGainCommand();
            setProfileXDirectionXGainCommand.Profile = channelNumber;
            setProfileXDirectionXGainCommand.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXGainCommand, gainToSet);
        }

        /// <summary>
        /// Direction-indexed setter for the sign value as an int.
        /// </summary>
        public StatusCode SetChannelXDirectionXSign(IntPtr deviceHandle, byte channelNumber, byte direction, int signToSet)
        {
            var setProfileXDirectionXSignCommand = new SetChannelXDirectionXSignCommand();
            setProfileXDirectionXSignCommand.Profile = channelNumber;
            setProfileXDirectionXSignCommand.Direction = direction;
            return ExecuteCommand(deviceHandle, setProfileXDirectionXSignCommand, signToSet);
        }

        /// <summary>
        /// Goes through the set overload, so nothing is drained before the write. Any getter called
        /// afterwards runs ClearBuffer first, which reads and drops up to ReadBuffer.ReceiveSize
        /// queued bytes.
        /// </summary>
        public StatusCode StartStreaming(IntPtr deviceHandle)
        {
            var startStreamingCommand = new StartStreaming();
            return ExecuteCommand(deviceHandle, startStreamingCommand);
        }
        /// <summary>
        /// Channel-scoped setter for the encoder PPR, read back by GetChannelXEncoderPPR.
        /// </summary>
        public StatusCode SetChannelXEncoderPPR(IntPtr deviceHandle, byte channelNumber, int pprToSet)
        {
            var setChannelXEncoderPPRCommand = new SetChannelXEncoderPPRCommand();
            setChannelXEncoderPPRCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setChannelXEncoderPPRCommand, pprToSet);
        }

        /// <summary>
        /// Converting to byte throws OverflowException if the decoded value is outside 0 to 255,
        /// e.g. 256.
        /// </summary>
        public StatusCode GetEEPROMAddress(IntPtr deviceHandle, out byte addressValue)
        {
            var getEEPROMAddressCommand = new GetEEPROMAddressCommand();
            object dataValue = (byte)0;
            var result = ExecuteCommand(deviceHandle, getEEPROMAddressCommand, out dataValue);
            addressValue = ConvertReturnValue<byte>(dataValue);
            return result;
        }


        /// <summary>
        /// Channel-scoped setter for the shunt resistor value as a uint.
        /// </summary>
        public StatusCode SetChannelXShuntResistorValue(IntPtr deviceHandle, byte channelNumber, uint resistorValueToSet)
        {
            var setProfileXShuntResistorValueCommand = new SetChannelXShuntResistorValueCommand();
            setProfileXShuntResistorValueCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXShuntResistorValueCommand, resistorValueToSet);
        }

        /// <summary>
        /// Channel-scoped setter; the counterpart of GetChannelXShuntOutput.
        /// </summary>
        public StatusCode SetChannelXShuntOutput(IntPtr deviceHandle, byte channelNumber, uint shuntOutputToSet)
        {
            var setProfileXShuntOutputCommand = new SetChannelXShuntOutputCommand();
            setProfileXShuntOutputCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXShuntOutputCommand, shuntOutputToSet);
        }

        /// <summary>
        /// Does not go through ExecuteCommand, because the read is sized to what is queued rather
        /// than to a fixed reply length. remainingData is the command's own conversion of the whole
        /// buffer, queued data included, and the checksum check also runs over that whole buffer.
        /// </summary>
        public StatusCode StopStreaming(IntPtr deviceHandle, out object remainingData)
        {
            var stopStreamingCommand = new StopStreaming();
            int bytesAvailable = 0;
            // The status of this query is not checked; bytesAvailable keeps its 0 unless the
            // driver writes a count.
            FTD2XX.FTGetQueueStatus(deviceHandle, ref bytesAvailable);
            // Example: 300 bytes queued gives ReceiveSize 300 and a 300-byte read. With an empty
            // queue, or a count left at 0, the command's default ReceiveSize stays in use.
            stopStreamingCommand.ReceiveSize = (bytesAvailable > 0) ? bytesAvailable : stopStreamingCommand.ReceiveSize;
            // The queue is not drained before writing, so the buffered data is read back with
            // the reply instead of being discarded.
            WriteCommand(deviceHandle, stopStreamingCommand);
            // Reads ReceiveSize bytes or until the 100 ms timeout, whichever comes first.
            var readResult = ReadCommand(deviceHandle, stopStreamingCommand, out byte[] readContents, out int bytesRead);
            // Same precedence as in ExecuteCommand: driver error, then empty reply, then checksum.
            var result = StatusCodeGenerator(readResult, EnsurePacketValidity(readContents), stopStreamingCommand, bytesRead);
            remainingData = stopStreamingCommand.ConvertReturnValue(readContents);
            return result;
        }

        /// <summary>
        /// Channel-scoped setter for how many loading points the channel has; the PointX-indexed
        /// methods address individual points.
        /// </summary>
        public StatusCode SetChannelXNumberOfLoadingPoints(IntPtr deviceHandle, byte channelNumber, int numberOfLoadingPointsToSet)
        {
            var setProfileXNumberOfLoadingPointsCommand = new SetChannelXNumberOfLoadingPointsCommand();
            setProfileXNumberOfLoadingPointsCommand.Profile = channelNumber;
            return ExecuteCommand(deviceHandle, setProfileXNumberOfLoadingPointsCommand, numberOfLoadingPointsToSet);
        }

        /// <summary>
        /// Device-wide read; the setter counterpart is SetNumberOfChannelsUsed.
        /// </summary>
        public StatusCode GetNumberOfChannelsUsed(IntPtr deviceHandle, out int numberOfChannelsUsed)
        {
            var getNumberOfChannelsUsedCommand = new GetNumberOfChannelsUsedCommand();
            object numberOfChannelValue = 0;
            var result = ExecuteCommand(deviceHandle, getNumberOfChannelsUsedCommand, out numberOfChannelValue);
            numberOfChannelsUsed = ConvertReturnValue<int>(numberOfChannelValue);
            return result;
        }

        /// <summary>
        /// Profile and CalibrationPoint together address one load entry; both must be set before
        /// the write serializes the command.
        /// </summary>
        public StatusCode SetChannelXPhysicallyAppliedLoadAtPointX(IntPtr deviceHandle, byte channelNumber, byte pointX, uint physicallyAppliedLoadToSet)
        {
            var setProfileXPhysicallyAppliedLoadAtPointXCommand = new SetChannelXPhysicallyAppliedLoadAtPointXCommand();
            setProfileXPhysicallyAppliedLoadAtPointXCommand.Profile = channelNumber;
            setProfileXPhysicallyAppliedLoadAtPointXCommand.CalibrationPoint = pointX;
            return ExecuteCommand(deviceHandle, setProfileXPhysicallyAppliedLoadAtPointXCommand, physicallyAppliedLoadToSet);
        }

        /// <summary>
        /// Channel-scoped read of the sensor serial number; the empty-string starting value is
        /// discarded by the out assignment.
        /// </summary>
        public StatusCode GetChannelXSensorSerialNumber(IntPtr deviceHandle, byte channelNumber, out int serialNumber)
        {
            var getSensorSerialNumberCommand = new GetChannelXSensorSerialNumberCommand();
            getSensorSerialNumberCommand.Profile = channelNumber;
            object sensorSerialNumberValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getSensorSerialNumberCommand, out sensorSerialNumberValue);
            serialNumber = ConvertReturnValue<int>(sensorSerialNumberValue);
            return result;
        }

        /// <summary>
        /// Writes the ADC value at one calibration point; read back by
        /// GetChannelXAnalogToDigitalConversionAtPointX.
        /// </summary>
        public StatusCode SetChannelXAnalogToDigitalConversionAtPointX(IntPtr deviceHandle, byte channelNumber, byte pointX, uint analogToDigitalConversionToSet)
        {
            var setProfileXAnalogToDigitalConversionAtPointXCommand = new SetChannelXAnalogToDigitalConversionAtPointXCommand();
            setProfileXAnalogToDigitalConversionAtPointXCommand.Profile = channelNumber;
            setProfileXAnalogToDigitalConversionAtPointXCommand.CalibrationPoint = pointX;
            return ExecuteCommand(deviceHandle, setProfileXAnalogToDigitalConversionAtPointXCommand, analogToDigitalConversionToSet);
        }

        /// <summary>
        /// The sensor type comes back as an int code, matching SetChannelXSensorType.
        /// </summary>
        public StatusCode GetChannelXSensorType(IntPtr deviceHandle, byte channelNumber, out int sensorType)
        {
            var getProfileXSensorTypeCommand = new GetChannelXSensorTypeCommand();
            getProfileXSensorTypeCommand.Profile = channelNumber;
            object sensorTypeValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getProfileXSensorTypeCommand, out sensorTypeValue);
            sensorType = ConvertReturnValue<int>(sensorTypeValue);
            return result;
        }

        /// <summary>
        /// Writes the DAC value at one calibration point, addressed by Profile and
        /// CalibrationPoint.
        /// </summary>
        public StatusCode SetChannelXDigitalToAnalogConversionAtPointX(IntPtr deviceHandle, byte channelNumber, byte pointX, uint digitalToAnalogConversionToSet)
        {
            var setProfileXDigitalToAnalogConversionAtPointX = new SetChannelXDigitalToAnalogConversionAtPointXCommand();
            setProfileXDigitalToAnalogConversionAtPointX.Profile = channelNumber;
            setProfileXDigitalToAnalogConversionAtPointX.CalibrationPoint = pointX;
            return ExecuteCommand(deviceHandle, setProfileXDigitalToAnalogConversionAtPointX, digitalToAnalogConversionToSet);
        }


        /// <summary>
        /// internal getter; decoded and changed to int, with the same exceptions as the other int
        /// getters.
        /// </summary>
        internal StatusCode GetChannelXSensorOutputType(IntPtr deviceHandle, byte channelNumber, out int sensorOutputType)
        {
            var getChannelXSensorOutputTypeCommand = new GetChannelXSensorOutputTypeCommand();
            getChannelXSensorOutputTypeCommand.Profile = channelNumber;
            object snsrTypeValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getChannelXSensorOutputTypeCommand, out snsrTypeValue);
            sensorOutputType= ConvertReturnValue<int>(snsrTypeValue);
            return result;
        }
        /// <summary>
        /// internal getter; the result is a string and may be null.
        /// </summary>
        internal StatusCode GetChannelXSensorModelNumber(IntPtr deviceHandle, byte channelNumber, out string sensorModelNumber)
        {
            var getProfileXSensorModelNumberCommand = new GetChannelXSensorModelNumberCommand();
            getProfileXSensorModelNumberCommand.Profile = channelNumber;
            object sensorModelIDValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getProfileXSensorModelNumberCommand, out sensorModelIDValue);
            sensorModelNumber = ConvertReturnValue<string>(sensorModelIDValue);
            return result;
        }
        /// <summary>
        /// Channel-scoped counterpart to GetDeviceItemNumber, returned as a string.
        /// </summary>
        public StatusCode GetChannelXSensorItemNumber(IntPtr deviceHandle, byte channelNumber, out string itemNumber)
        {
            var getProfileXSensorItemNumberCommand = new GetChannelXSensorItemNumberCommand();
            getProfileXSensorItemNumberCommand.Profile = channelNumber;
            object itemNumberObject = string.Empty;
            var result = ExecuteCommand(deviceHandle, getProfileXSensorItemNumberCommand, out itemNumberObject);
            itemNumber = ConvertReturnValue<string>(itemNumberObject);
            return result;
        }

        /// <summary>
        /// Reads up to ReadBuffer's ReceiveSize bytes and discards them; anything beyond that size
        /// stays queued. ValidPacket is passed because the drained bytes are not checked as a
        /// packet. The status therefore depends only on the driver result and on whether an empty
        /// read is acceptable for ReadBuffer.
        /// </summary>
        public StatusCode ClearBuffer(IntPtr deviceHandle)
        {
            var readBufferCommand = new ReadBuffer();
            var readResult = ReadCommand(deviceHandle, readBufferCommand, out byte[] bufferContents, out int bytesRead);
            return StatusCodeGenerator(result: readResult, packetValidity: ChecksumResult.ValidPacket, command: readBufferCommand, bytesRead: bytesRead);
        }

        /// <summary>
        /// The technician code is an int, matching SetChannelXCalibrationTechnician.
        /// </summary>
        public StatusCode GetChannelXCalibrationTechnician(IntPtr deviceHandle, byte channelNumber, out int calibrationTechnician)
        {
            var getCalibrationTechnician = new GetChannelXCalibrationTechnicianCommand();
            getCalibrationTechnician.Profile = channelNumber;
            object technicianValue = 0;
            var result = ExecuteCommand(deviceHandle, getCalibrationTechnician, out technicianValue);
            calibrationTechnician = ConvertReturnValue<int>(technicianValue);
            return result;
        }

        /// <summary>
        /// Builds a GetProfileXCalibrationDateAndTimeCommand; the value comes back as a string,
        /// null if the decoded reply is null.
        /// </summary>
        public StatusCode GetChannelXCalibrationDateAndTime(IntPtr deviceHandle, byte channelNumber, out string dateAndTime)
        {
            var getCalibrationDateAndTimeCommand = new GetProfileXCalibrationDateAndTimeCommand();
            getCalibrationDateAndTimeCommand.Profile = channelNumber;
            object dateAndTimeValue = string.Empty;
            var result = ExecuteCommand(deviceHandle, getCalibrationDateAndTimeCommand, out dateAndTimeValue);
            dateAndTime = ConvertReturnValue<string>(dateAndTimeValue);
            return result;
        }

        /// <summary>
        /// channelNumberOfCommand addresses the profile; the value returned is the channel number
        /// stored in it.
        /// </summary>
        public StatusCode GetChannelXChannelNumber(IntPtr deviceHandle, byte channelNumberOfCommand, out int channelNumberValue)
        {
            var getChannelXChannelNumber = new GetChannelXChannelNumberCommand();
            getChannelXChannelNumber.Profile = channelNumberOfCommand;
            object chnlNmbr = 0;
            var result = ExecuteCommand(deviceHandle, getChannelXChannelNumber, out chnlNmbr);
            channelNumberValue = ConvertReturnValue<int>(chnlNmbr); ;
            return result;
        }

        /// <summary>
        /// Returns the channel name as an int, matching SetChannelXChannelName.
        /// </summary>
        public StatusCode GetChannelXChannelName(IntPtr deviceHandle, byte channelNumber, out int channelName)
        {
            var getChannelNameCommand = new GetChannelXChannelNameCommand();
            getChannelNameCommand.Profile = channelNumber;
            object chnlName = 0;
            var result = ExecuteCommand(deviceHandle, getChannelNameCommand, out chnlName);
            channelName = ConvertReturnValue<int>(chnlName); 
            return result;
        }

        /// <summary>
        /// Read as uint, although SetChannelXExcitationVoltage takes an int.
        /// </summary>
        public StatusCode GetChannelXExcitationVoltage(IntPtr deviceHandle, byte channelNumber, out uint excitationVoltage)
        {
            var getExcitationVoltageCommand = new GetChannelXExcitationVoltageCommand();
            getExcitationVoltageCommand.Profile = channelNumber;
            object excitVoltage= 0;
            var result = ExecuteCommand(deviceHandle, getExcitationVoltageCommand, out excitVoltage);
            excitationVoltage = ConvertReturnValue<uint>(excitVoltage);
            return result;
        }

        /// <summary>
        /// The count returned bounds the Direction values meaningful for this channel.
        /// </summary>
        public StatusCode GetChannelXNumberOfDirections(IntPtr deviceHandle, byte channelNumber, out int numberOfDirections)
        {
            var getNumberOfDirectionsCommand = new GetChannelXNumberOfDirectionsCommand();
            getNumberOfDirectionsCommand.Profile = channelNumber;
            object noOfDir = 0;
            var result = ExecuteCommand(deviceHandle, getNumberOfDirectionsCommand, out noOfDir);
            numberOfDirections = ConvertReturnValue<int>(noOfDir);
            return result;
        }
        
        /// <summary>
        /// The unit is returned as an int code.
        /// </summary>
        public StatusCode GetChannelXUnitOfMeasure(IntPtr deviceHandle, byte channelNumber, out int unitOfMeasure)
        {
            var getUnitOfMeasureCommand = new GetChannelXUnitOfMeasureCommand();
            getUnitOfMeasureCommand.Profile = channelNumber;
            object unitOfMeasuresValue = 0;
            var result = ExecuteCommand(deviceHandle, getUnitOfMeasureCommand, out unitOfMeasuresValue);
            unitOfMeasure = ConvertReturnValue<int>(unitOfMeasuresValue);
            return result;
        }

        /// <summary>
        /// Direction-indexed read converted to uint.
        /// </summary>
        public StatusCode GetChannelXDirectionXSensitivity(IntPtr deviceHandle, byte channelNumber, byte direction, out uint sensitivity)
        {
            var getDirectionSensitivityCommand = new GetChannelXDirectionXSensitivityCommand();
            getDirectionSensitivityCommand.Profile = channelNumber;
            getDirectionSensitivityCommand.Direction = direction;
            object directionSensitivityValue = 0;
            var result = ExecuteCommand(deviceHandle, getDirectionSensitivityCommand, out directionSensitivityValue);
            sensitivity = ConvertReturnValue<uint>(directionSensitivityValue);
            return result;
        }

        /// <summary>
        /// Direction-indexed read of the type code as an int.
        /// </summary>
        public StatusCode GetChannelXDirectionXType(IntPtr deviceHandle, byte channelNumber, byte direction, out int type)
        {
            var getChannelXDirectionXTypeCommand = new GetChannelXDirectionXTypeCommand();
            getChannelXDirectionXTypeCommand.Profile = channelNumber;
            getChannelXDirectionXTypeCommand.Direction = direction;
            object dirTypeValue= 0;
            var result = ExecuteCommand(deviceHandle, getChannelXDirectionXTypeCommand, out dirTypeValue);
            type = ConvertReturnValue<int>(dirTypeValue);
            return result;
        }

        /// <summary>
        /// Reads whatever is queued, without writing a command. bufferContents holds data when
        /// bytes are waiting, is empty when none are, and is null when the queue query fails. The
        /// FTRead status is not used: the result comes from the queue query, bytesRead and a fixed
        /// ValidPacket, so no checksum is applied. Example: 64 queued bytes give a 64-byte array.
        /// </summary>
        public StatusCode ReadBufferContentsSync(IntPtr deviceHandle, out byte[] bufferContents)
        {
            var readBufferCommand = new ReadBuffer();
            int bytesAvailable = 0;
            int bytesRead = 0;
            var result = FTD2XX.FTGetQueueStatus(deviceHandle, ref bytesAvailable);
            if (result == FTD2XX.FT_STATUS.FT_OK && bytesAvailable > 0)
            {
                readBufferCommand.ReceiveSize = bytesAvailable;
                ReadCommand(deviceHandle, readBufferCommand, out bufferContents, out bytesRead);
            }
            else if (result == FTD2XX.FT_STATUS.FT_OK && bytesAvailable <= 0)
            {
                // On an empty queue bytesRead stays 0, so the status is InvalidCommand unless
                // ReadBuffer implements IZeroReturnAcceptable.
                bufferContents = new byte[0];
            }
            else
            {
                // A failed query yields null here, with the driver error carried into the returned
                // status.
                bufferContents = null;
            }

            return StatusCodeGenerator(result, ChecksumResult.ValidPacket, readBufferCommand, bytesRead);
        }

        /// <summary>
        /// Direction-indexed read of the span as a uint.
        /// </summary>
        public StatusCode GetChannelXDirectionXSpan(IntPtr deviceHandle, byte channelNumber, byte direction, out uint span)
        {
            var getChannelXDirectionXSpanCommand = new GetChannelXDirectionXSpanCommand();
            getChannelXDirectionXSpanCommand.Profile = channelNumber;
            getChannelXDirectionXSpanCommand.Direction = direction;
            object spanValue = 0;
            var result = ExecuteCommand(deviceHandle, getChannelXDirectionXSpanCommand, out spanValue);
            span = ConvertReturnValue<uint>(spanValue);
            return result;
        }

        /// <summary>
        /// Builds a GetProfileXDirectionXGainCommand addressed by Profile and Direction; converted
        /// to uint.
        /// </summary>
        public StatusCode GetChannelXDirectionXGain(IntPtr deviceHandle, byte channelNumber, byte direction, out uint gain)
        {
            var getDirectionGainCommand = new GetProfileXDirectionXGainCommand();
            getDirectionGainCommand.Profile = channelNumber;
            getDirectionGainCommand.Direction = direction;
            object gainValue = 0;
            var result = ExecuteCommand(deviceHandle, getDirectionGainCommand, out gainValue);
            gain = ConvertReturnValue<uint>(gainValue);
            return result;
        }

        /// <summary>
        /// internal direction-indexed read of the sign as an int.
        /// </summary>
        internal StatusCode GetChannelXDirectionXSign(IntPtr deviceHandle, byte channelNumber, byte direction, out int sign)
        {
            var getChannelXDirectionXSignCommand = new GetChannelXDirectionXSignCommand();
            getChannelXDirectionXSignCommand.Profile = channelNumber;
            getChannelXDirectionXSignCommand.Direction = direction;
            object signValue = 0;
            var result = ExecuteCommand(deviceHandle, getChannelXDirectionXSignCommand, out signValue);
            sign = ConvertReturnValue<int>(signValue);
            return result;
        }

        /// <summary>
        /// Channel-scoped read of the encoder PPR as an int.
        /// </summary>
        public StatusCode GetChannelXEncoderPPR(IntPtr deviceHandle, byte channelNumber, out int PPR)
        {
            var getChannelXEncoderPPRCommand = new GetChannelXEncoderPPRCommand();
            getChannelXEncoderPPRCommand.Profile = channelNumber;
            object pprValue = 0;
            var result = ExecuteCommand(deviceHandle, getChannelXEncoderPPRCommand, out pprValue);
            PPR = ConvertReturnValue<int>(pprValue);
            return result;
        }

        /// <summary>
        /// internal channel-scoped read of the shunt resistor value as a uint.
        /// </summary>
        internal StatusCode GetChannelXShuntResistorValue(IntPtr deviceHandle, byte channelNumber, out uint shuntResistorValue)
        {
            var getProfileXShuntResistanceCommand = new GetChannelXShuntResistorValueCommand();
            getProfileXShuntResistanceCommand.Profile = channelNumber;
            object resistorValue = 0;
            var result = ExecuteCommand(deviceHandle, getProfileXShuntResistanceCommand, out resistorValue);
            shuntResistorValue = ConvertReturnValue<uint>(resistorValue);
            return result;
        }

        /// <summary>
        /// The count returned bounds the PointX values used by the calibration-point methods.
        /// </summary>
        public StatusCode GetChannelXNumberOfLoadingPoints(IntPtr deviceHandle, byte channelNumber, out int numberOfLoadingPoints)
        {
            var getNumberOfLoadingPointsCommand = new GetChannelXNumberOfLoadingPointsCommand();
            getNumberOfLoadingPointsCommand.Profile = channelNumber;
            object noOfLoadingPoints = 0;
            var result = ExecuteCommand(deviceHandle, getNumberOfLoadingPointsCommand, out noOfLoadingPoints);
            numberOfLoadingPoints = ConvertReturnValue<int>(noOfLoadingPoints);
            return result;
        }

        /// <summary>
        /// Reads the load stored at one calibration point; Profile and CalibrationPoint must both
        /// be set first.
        /// </summary>
        public StatusCode GetChannelXPhysicallyAppliedLoadAtPointX(IntPtr deviceHandle, byte channelNumber, byte pointX, out uint appliedLoad)
        {
            var getPhysicallyAppliedLoadCommand = new GetChannelXPhysicallyAppliedLoadAtPointXCommand();
            getPhysicallyAppliedLoadCommand.Profile = channelNumber;
            getPhysicallyAppliedLoadCommand.CalibrationPoint = pointX;
            object dataValue = 0;
            var result = ExecuteCommand(deviceHandle, getPhysicallyAppliedLoadCommand, out dataValue);
            appliedLoad = ConvertReturnValue<uint>(dataValue);
            return result;
        }

        /// <summary>
        /// Reads the DAC value at one calibration point, converted to uint.
        /// </summary>
        public StatusCode GetChannelXDigitalToAnalogConversionAtPointX(IntPtr deviceHandle, byte channelNumber, byte pointX, out uint analogValue)
        {
            var getDigitalToAnalogConversionAtxCommand = new GetChannelXDigitalToAnalogConversionAtPointXCommand();
            getDigitalToAnalogConversionAtxCommand.Profile = channelNumber;
            getDigitalToAnalogConversionAtxCommand.CalibrationPoint = pointX;
            object dataValue = 0;
            var result = ExecuteCommand(deviceHandle, getDigitalToAnalogConversionAtxCommand, out dataValue);
            analogValue = ConvertReturnValue<uint>(dataValue);
            return result;
        }

        /// <summary>
        /// Reads through the SerialPort, not the D2XX handle; deviceHandle and the ReadBuffer
        /// instance play no part. The array is sized from BytesToRead at the moment of the call, so
        /// bytes arriving later are left for the next call, and with nothing waiting the array has
        /// length zero.
        /// </summary>
        public async Task<byte[]> ReadBufferContentsAsync(IntPtr deviceHandle, SerialPort serialPort)
        {
            ReadBuffer readBufferCommand = new ReadBuffer();
            int bytes = serialPort.BytesToRead;
            var readContents = new byte[bytes];
            await serialPort.BaseStream.ReadAsync(readContents, 0, bytes);
            return readContents;
        }

        /// <summary>
        /// Shared read primitive used by every exchange in this class.
        /// </summary>
        private FTD2XX.FT_STATUS ReadCommand(IntPtr deviceHandle, CommandBase command, out byte[] buffer, out int bytesRead)
        {
            // A fresh buffer of ReceiveSize bytes each call; any part FTRead doesn't fill stays
            // zero.
            buffer = new byte[command.ReceiveSize];
            bytesRead = 0;
            // FTRead returns when ReceiveSize bytes have arrived or the read timeout set in
            // SetupDataCharacteristics expires.
            return FTD2XX.FTRead(deviceHandle, buffer, command.ReceiveSize, ref bytesRead);
        }

        /// <summary>
        /// Serializes the command with ToByteArray and writes SendSize bytes, so SendSize rather
        /// than the array length decides how much goes out. The written count lands in temp and is
        /// not returned.
        /// </summary>
        private FTD2XX.FT_STATUS WriteCommand(IntPtr deviceHandle, CommandBase src, object setDataValue = null)
        {
            var commandArray = src.ToByteArray();
            int temp = 0;
            return FTD2XX.FTWrite(deviceHandle, src.SendSize, commandArray, ref temp);
        }

        /// <summary>
        /// The status of FTListDeviceCount is not checked; deviceCount starts at 0 and holds
        /// whatever the driver writes.
        /// </summary>
        public int GetDeviceCount()
        {
            int deviceCount = 0;
            FTD2XX.FTListDeviceCount(ref deviceCount);
            return deviceCount;
        }

        /// <summary>
        /// deviceHandle is set to IntPtr.Zero before the call, so it has a defined value if the
        /// open fails. Line settings are applied only on FT_OK, and their own statuses are not
        /// checked, so the returned code reflects only the open.
        /// </summary>
        public StatusCode OpenDeviceConnection(int deviceSystemIndex, out IntPtr deviceHandle)
        {
            deviceHandle = IntPtr.Zero;
            var result = FTD2XX.FT_Open(deviceSystemIndex, ref deviceHandle);

            if (result == FTD2XX.FT_STATUS.FT_OK)
                SetupDataCharacteristics(deviceHandle);

            return StatusCodeGenerator(result);
        }

        /// <summary>
        /// Sets 8 data bits, 1 stop bit, no parity and 115200 baud, plus read and write timeouts of
        /// 100 ms each. The read timeout bounds how long each ReadCommand and ClearBuffer call can
        /// wait.
        /// </summary>
        private void SetupDataCharacteristics(IntPtr deviceHandle)
        {
            FTD2XX.FTSetDataCharacteristics(deviceHandle,
                FTD2XX.FT_BITS.FT_BITS_8,
                FTD2XX.FT_STOP_BITS.FT_STOP_BITS_1,
                FTD2XX.FT_PARITY.FT_PARITY_NONE);
            FTD2XX.FTSetBaudRate(deviceHandle, FTD2XX.FT_BAUD.FT_BAUD_115200);
            FTD2XX.FTSetTimeouts(deviceHandle, 100, 100);
        }

        /// <summary>
        /// Device-wide setter counterpart to GetDeviceSerialNumber; no Profile is set.
        /// </summary>
        public StatusCode SetDeviceSerialNumber(IntPtr deviceHandle, int serialNumberToSet)
        {
            var setSerialNumberCommand = new SetDeviceSerialNumberCommand();
            return ExecuteCommand(deviceHandle, setSerialNumberCommand, serialNumberToSet);
        }

        /// <summary>
        /// Maps the close status through the same three-way translation as the other driver calls.
        /// </summary>
        public StatusCode CloseDeviceConnection(IntPtr deviceHandle)
        {
            return StatusCodeGenerator(FTD2XX.FTClose(deviceHandle));
        }

        /// <summary>
        /// number is preset to 0 and holds whatever the driver writes; the returned status shows
        /// whether the query succeeded.
        /// </summary>
        public StatusCode GetComPortNumber(IntPtr deviceHandle,out int number)
        {
            number = 0;
            return StatusCodeGenerator(FTD2XX.FT_GetComPortNumber(deviceHandle, ref number));
        }

        private int BUFFER_SIZE = 1024;
    }
}
