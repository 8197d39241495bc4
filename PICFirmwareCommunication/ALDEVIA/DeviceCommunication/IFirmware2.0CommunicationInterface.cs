/*
 * Declares the commands a device connection offers, mostly as get/set pairs keyed by a profile
 * number and, where a value varies, also by direction, alarm, threshold or loading-point index.
 * Besides profile settings it covers channel and system state, raw TEDS and EEPROM bytes, and data
 * logs with setup, notes, erase and download. It also covers streaming, whose pre step comes both
 * as a blocking call and as a Task. Two settable properties, the next packet number and the
 * command timeout, carry state between calls, and LogDownloadUpdate is the one event. Three
 * helpers turn a run of bits in a BitArray, given a start index and a length, into an int, uint or
 * float.
 */
using ALDEVIA.EventArgExtensions;
using System;
using System.Collections;
using System.Linq;
using System.Threading.Tasks;
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;

namespace ALDEVIA.DeviceCommunication {
    internal interface IFirmwareVersion2CommunicationInterface  {
        // Added events to support the odd 2.0 LogDownloadUpdate
        event EventHandler<LogDownloadUpdateEventArgs> LogDownloadUpdate;

        /// <summary>
        /// Settable from outside, so a caller can read, reset or seed the packet count an
        /// implementation uses.
        /// </summary>
        int NextPacketNumber { get; set; }
        /// <summary>
        /// One value for the whole connection; only the two logging preamble reads take a per-call
        /// flag about timeouts.
        /// </summary>
        int TimeoutForCommands { get; set; }
        // Device parameters
        int GetProfileXNumberOfLoadingPoints(int profile);
        /// <summary>
        /// TEDS addresses are given as separate high and low bytes, and reads return the raw bytes.
        /// </summary>
        byte[] GetTedsData(byte addressHigh, byte addressLow);
        void SetTedsData(byte addressHigh, byte addressLow, byte[] data);
        /// <summary>
        /// Takes no data, so what it writes has to come from state the implementation already
        /// holds.
        /// </summary>
        void SetAllTedsData();
        void SetProfileXFilterMode(int profile, int value);
        int GetProfileXNumberOfDirections(int profileNumber);
        void SetProfileXNumberOfDirections(int profile, int value);
        int GetProfileXFilterMode(int profile);
        void SetProfileXCurrentInput(int profile, int key);
        void SetSystemControlDevice(int key);
        int GetProfileXCurrentInput(int profile);
        void SetProfileXDirectionXGain(int profile, int v1, uint v2);
        uint GetProfileXDirectionXGain(int profile, int v);
        uint GetProfileXDirectionXGainRev0(int profile, int direction);
        void SetProfileXDirectionXGainRev0(int profile, int direction, uint gain);
        uint GetProfileXEncoderPPR(int profile);
        /// <summary>
        /// Accepts a ushort, so values above 65535 cannot be written, even though the getter
        /// returns uint.
        /// </summary>
        void SetProfileXEncoderPPR(int profile, ushort value);
        void SetDACOutputState(int value);
        int GetDACOutputState();
        void SetProfileXProfileNumber(int channelNumber, int value);
        int GetProfileXDACOutputRange(int profile);
        void SetProfileXAveragingState(int profile, int value);

        // Gen0 vs Gen1.  this is implemented because the versions of these devices both GEN0 and GEN1 have these charactersitics.
        int GetProfileXAveragingState(int profile);
        
        void SetProfileXDACOutputRange(int profile, int key);
        void SetProfileXAveragingWeight(int profile, int value);
        int GetProfileXAveragingWeight(int profile);
        uint NormalDataRequest(int channelNumber);
        int GDDIF(int ioNumber);
        float GetDeviceOutputSwitch();
        void SDDIF(int ioNumber, int keyToSet);
        string GetDeviceHardwareVersion();
        int GetProfileXOffsetOutputRange(int currentProfile);
        void SetProfileXOffsetOutputRange(int currentProfile, int value);
        int GetProfileXAlarmXState(int profile, int alarmNumber);
        int GetSystemPowerSaveState();
        int GetProfileXAlarmXLimit(int profile, int alarmNumber);
        uint GetProfileXAlarmXThreshold(int profile, int alarmNumber, int thresholdNumber);
        void SetProfileXAlarmXState(int profile, int alarmNumber, int state);
        int GetProfileXSpanOutputRange(int currentProfile);
        void SetProfileXSpanOutputRange(int currentProfile, int value);
        void SetProfileXAlarmXLimit(int profile, int alarmNumber, int limit);
        /// <summary>
        /// The uint threshold comes before thresholdNumber here, while the getter puts
        /// thresholdNumber last, so positional arguments must follow each signature.
        /// </summary>
        void SetProfileXAlarmXThreshold(int profile, int alarmNumber, uint threshold, int thresholdNumber);
        /// <summary>
        /// Writes a DateTime, but the matching getter returns a string; the DateTime get/set pair
        /// appears further down.
        /// </summary>
        void SetProfileXCalibrationDate(int profile, DateTime date);

        string GetProfileXCalibrationDate(int profile);
        string GetDeviceFirmwareDate();
        string GetDeviceItemNumber();
        int GetProfileXEncoderSamplingRate(int profile);
        void SetProfileXEncoderSamplingRate(int profile, int value);
        string GetFirmwareVersionWithPatch();
        byte[] GetChannelXEncoderReading(int channel);
        string GetFirmwareVersionWithoutPatch();
        uint GetProfileXDirectionXSpan(int currentProfile, int direction);
        uint GetProfileXDirectionXOffset(int currentProfile, int direction);

        int GetDeviceChannelState(int channelNumber);


        void StopLinearization(int profile);
        void StartLinearization(int profile);
        int GetProfileXLinearizationState(int profile);
        void SetProfileXLinearizationState(int profile, int state);



        uint GetChannelConversionReading(int channelNumber);
        // Setting offset value for QModbus.
        void SetProfileXDigitalToAnalogOffsetValue(int profile, int offset);
        
        
        bool TestSlaveActivityInquiry();
        /// <summary>
        /// Read back as float, while the setter above accepts an int offset.
        /// </summary>
        float GetProfileXDigitalToAnalogOffsetValue(int profile);
        double GetBoardTemperatureReading();
        double GetDeviceChannelExcitationCurrentADC(int channelNumber);
        /// <summary>
        ///   <para> Sets the specified direction with the specified span. </para>
        /// </summary>
        /// <param name="currentProfile">The current profile.</param>
        /// <param name="direction">The direction.</param>
        /// <param name="value">The value.</param>
        void SetProfileXDirectionXSpan(int currentProfile, int direction, uint value);
        /// <summary>
        /// Also takes numberOfLoadingPoints, so the caller needs the profile's point count, for
        /// instance from GetProfileXNumberOfLoadingPoints, before reading a point.
        /// </summary>
        LoadingPoint GetDigitalCalibrationPoint(int profile, int loadingPoint, int direction, int numberOfLoadingPoints);
        /// <summary>
        /// Reads a block given an offset and a length, while the setter below writes one byte per
        /// call.
        /// </summary>
        byte[] ReadEEPROMAddress(int offset, int readLength);
        void SetEEPROMAddress(int offset, byte value);
        void SetDigitalCalibrationPoint(LoadingPoint pointValues, int numberOfLoadingPoints, int profile);
        int GetProfileXProfileNumber(int profile);
        int GetProfileXUnitOfMeasure(int profile);
        /// <summary>
        /// Value comes before profile here, the reverse of the profile-first order most setters
        /// use.
        /// </summary>
        void SetProfileXUnitOfMeasure(int value, int profile);
        /// <summary>
        /// These two updates take direction as a bool isClockwise, where other calibration methods
        /// take an int or CalibrationDirections.
        /// </summary>
        void UpdateDigitalCalibrationPointADCValue(int pointIndex, uint ADCValue, bool isClockwise, int numberOfLoadingPoints, int profile);
        void UpdateDigitalCalibrationLoadValue(int pointIndex, float loadValue, bool isClockwise, int numberOfLoadingPoints, int profile);
        void SetDeviceChannelState(int channelNumber, int state);
        void SetProfileXNumberOfLoadingPoints(int profile, int numberOfLoadingPoints);
        /// <summary>
        /// Gain comes first and profile third, and direction is an int, while the calibration-value
        /// setter below takes CalibrationDirections.
        /// </summary>
        void SetProfileXDigitalToAnalogGainValueAtPointX(float gain, int loadingPoint, int profile, int direction,
            int numberOfLoadingPoints);
        DACCalibrationPoint GetDACCalibrationPoint(int loadingPoint,CalibrationDirections direction, int profile, int numberOfLoadingPoints);
        void SetProfileXDigitalToAnalogCalibrationValueAtPointX(uint bitCount, int loadingPoint, int profile, CalibrationDirections direction, int numberOfLoadingPoints);
        void SetInstrumentSerialNumber(uint value);
        /// <summary>
        /// Direction is typed object, so any value compiles and the implementation decides what it
        /// accepts.
        /// </summary>
        void SetProfileXDirectionXOffset(int profile, object direction, uint value);
        void SetSystemStreamState(int state);
        void SetSystemPowerSaveState(int state);
        void SetDeviceChannelShuntSwitch(int valueToUse);
        int GetDeviceChannelShuntSwitch();
        void SetDACMaxVoltage(int doEnable);
        int GetDACMaxVoltageState();
        /// <summary>
        /// Returns object, as does RunPostStreamingOperations, so callers cast to whatever the
        /// implementation produces.
        /// </summary>
        object ReadBufferData();
        void RunPreStreamingOperations();
        Task RunPreStreamingOperationsAsync();
        int GetProfileXName(int profile);
        object RunPostStreamingOperations();
        void SetProfileXDirectionXType(int profile, CalibrationDirections direction, int typeKey);
        int GetProfileXDirectionXType(int profile, CalibrationDirections direction);
        int GetProfileXCalibrationTechnician(int profile);
        void SetProfileXCalibrationTechnician(int profile, int calibrationTechnicianKey);
        void SetProfileXName(int profile, int v);

        // Staying the same across 2.0 and 1.0
        // Added independent stuff for true/false values, the firmware team liked things to be either 0 or 1.
        bool TedsIsConnected();
        int GetAutoTeds();
        void SetAutoTeds(int isSet);

        // Helper Functions since there was a lot of redundancy in AddDeDoTedTemplate
        int GetTedsTemplate();
        int BitsToInteger(BitArray BitArrayName, int StartIndex, int Length);
        float BitsToSingle(BitArray BitArrayName, int StartIndex, int Length);
        uint BitsToUInteger(BitArray BitArrayName, int StartIndex, int Length);

        /// <summary>
        /// DateTime form of the calibration date, alongside the string getter and DateTime setter
        /// above.
        /// </summary>
        DateTime GetProfileXCalibrationDateAndTime(int profile);
        void SetProfileXCalibrationDateAndTime(int profile, DateTime dateTime);
        int GetProfileXNumber(int profile);
        void SetProfileXNumber(int profile, int number);

        float GetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction);
        void SetProfileXDirectionXSensitivity(int profile, CalibrationDirections direction, float value);
        float GetProfileXExcitationVoltage(int profile);
        void SetProfileXExcitationVoltage(int profile, float value);
        
        void SetDeviceTareValue(int channelNumber, uint tareValue);
        /// <summary>
        /// Takes no channel and returns float, though the setter above is per channel and takes a
        /// uint.
        /// </summary>
        float GetDeviceTareValue();
        uint GetDeviceBatteryReading();
        uint GetProfileXEncoderSynchronization(int profile);
        void SetProfileXEncoderSynchronization(int profile, int mode);      
        float GetDevicePeakValue();
        float GetDeviceValleyValue();
        /// <summary>
        /// Takes the value to reset to, so a reset need not clear to zero.
        /// </summary>
        void ResetDevicePeakValue(float toValue);
        void ResetDeviceValleyValue(float toValue);
        void SetDeviceChannelEncoderState(int channelNumber, int state);
        int GetDeviceChannelEncoderState(int channelNumber);
        int GetProfileXSensorOutputType(int profile);
        void SetProfileXSensorOutputType(int profile, int value);

        /// <summary>
        /// Both preamble reads return raw bytes for a log index; requireTimeout is the only
        /// per-call timeout switch in this interface.
        /// </summary>
        byte[] GetDataLoggingPreamble(int logIndex, bool requireTimeout);
        byte[] GetDataLoggingPreambleSENSLOGPlus(int logIndex, bool requireTimeout);
        string GetDeviceLogNote(int logIndex);
        void SetDeviceLogNote(int logIndex, string message);
        byte[] GetDeviceLogData(int logIndex, uint length);
        void SetDeviceLogNoteErase(int logIndex);
        /// <summary>
        /// Repeats SetDeviceLogSetup's parameters in the same order and adds a trailing state.
        /// </summary>
        void SetDeviceLogWrite(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile, int state);
        void SetDeviceLogSetup(int logIndex, int logWordSize, int dataRate, int source, int syncTag, int profile);
        void SetDeviceLogStartState(int logIndex, int state);
        void SetDeviceChannelDegreeValue(int channelNumber, float degreeValue);
        /// <summary>
        /// Returns int, while the setter above takes a float degree value.
        /// </summary>
        int GetDeviceChannelDegreeValue(int channelNumber);
        void SetDeviceLogErase(int logIndex);
        void SetProfileXOutputUnitType(int profile, int value);

        /// <summary>
        /// <para> It retrieves the unit type for the given Profile number from the connected sensor. </para>
        /// </summary>
        int GetProfileXOutputUnitType(int profile);
        UnitsOfMeasure GetProfileXConversionUnit(int profile);
        void SetProfileXConversionUnit(int profile, UnitsOfMeasure value);
        int GetAutoTedsV1();
        void SetAutoTedsV1(int isSet);
        int SetDeviceChannelLoadTeds(int channelNumber);

        int GetProfileXDirectionXSign(int profile, int direction);
        void SetProfileXDirectionXSign(int profile, int direction, int value);
        /// <summary>
        /// Month, day and year are single bytes, so year spans 0 to 255; the weekday uses
        /// IHH505WeekDayEnum.
        /// </summary>
        void SetSystemDateSettings(IHH505WeekDayEnum weekDay, byte month, byte day, byte year);
        /// <summary>
        /// Hour, minute and second are bytes, with separate flags for 24-hour format and PM.
        /// </summary>
        void SetSystemTimeSettings(bool isMilTime, bool isPM, byte hour, byte minute, byte second);
        int GetDeviceNumberOfDecimalPoints();
        void SetDeviceNumberOfDecimalPoints(int value);
        /// <summary>
        /// Returns the ADC value as Item1 and the encoder bytes as Item2 from one call.
        /// </summary>
        Tuple<uint, byte[]> GetSensorADCAndEncoderReading(int channelNumber);
       

    }
}
